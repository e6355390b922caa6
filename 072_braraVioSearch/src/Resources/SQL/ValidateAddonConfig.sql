-- 'OK' when database {0} holds the add-on settings table (Id, Owner, Addon, xml) that keeps the favourites.
SELECT CASE WHEN OBJECT_ID(N'[{0}].dbo.__Org_AddonSettings', N'U') IS NOT NULL THEN 'OK' ELSE 'MISSING' END
