-- 'OK' when database {0} holds the table of profile shares (ProfilId, User, Group).
SELECT CASE WHEN OBJECT_ID(N'[{0}].dbo.__Org_SearchProfilShares', N'U') IS NOT NULL THEN 'OK' ELSE 'MISSING' END
