-- 'OK' when database {0} holds the relation table of documents and records (DocOID, RecordOID, LinkedTable, LinkedColumn).
SELECT CASE WHEN OBJECT_ID(N'[{0}].dbo.__Org_DocTableRelations', N'U') IS NOT NULL THEN 'OK' ELSE 'MISSING' END
