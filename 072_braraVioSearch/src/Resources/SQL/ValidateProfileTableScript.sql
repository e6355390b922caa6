-- 'OK' when database {0} holds the search profile table (Id, Owner, Profil).
SELECT CASE WHEN OBJECT_ID(N'[{0}].dbo.__Org_SearchProfiles', N'U') IS NOT NULL THEN 'OK' ELSE 'MISSING' END
