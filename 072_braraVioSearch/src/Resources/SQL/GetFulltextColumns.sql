-- The columns that carry a full-text index: table, schema, catalog, column (read as [0] and [3]).
SELECT t.name AS TableName, SCHEMA_NAME(t.schema_id) AS SchemaName, cat.name AS CatalogName, c.name AS ColumnName
FROM sys.fulltext_index_columns fic
JOIN sys.tables t ON t.object_id = fic.object_id
JOIN sys.columns c ON c.object_id = fic.object_id AND c.column_id = fic.column_id
JOIN sys.fulltext_indexes fi ON fi.object_id = fic.object_id
JOIN sys.fulltext_catalogs cat ON cat.fulltext_catalog_id = fi.fulltext_catalog_id
