-- 'OK' when the document table has the trigger that keeps __Org_DocTableRelations up to date.
SELECT CASE WHEN EXISTS (SELECT 1 FROM sys.triggers WHERE parent_id = OBJECT_ID(N'dbo.__Org_Documents')) THEN 'OK' ELSE 'MISSING' END
