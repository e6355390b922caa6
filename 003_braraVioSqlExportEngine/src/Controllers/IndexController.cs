/*
 * Creates or rebuilds the SQL indexes of one target table through the parent SqlExportController.
 * Each index declaration is compared with the one recorded in TableInfo.IndexesDictionary. A
 * unique index is only made unique after a COUNT query shows the column holds no duplicates. Every
 * handled index is tagged with the extended property braraVio_ix. Handled entries are removed from
 * the dictionary as they are processed.
 */
using System;
using System.Collections.Generic;
using ADODB;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.SqlExport.Engine.ComponentModel;
using braraVio.SqlExport.Engine.Model;
using OrgRecordset = ADODB.Recordset;

namespace braraVio.SqlExport.Engine.Controllers
{
    public class IndexController : SqlControllerBase
    {
        #region Methods

        /// <summary>
        /// Creates an index with the given name (if it doesn't exist already)
        /// </summary>
        /// <param name="isUnique">Index is unique</param>
        /// <param name="indexName">Index name</param>
        /// <param name="column">Column name</param>
        /// <param name="valueType">Value Type</param>
        public void CreateIndex(bool isUnique, string indexName, string column, int valueType)
        {
            // Builds a non-unique and a requested-uniqueness declaration up front, because which
            // one is executed depends on the branch and on the data check.
            var tableName = TableInfo.Name;

            var nonUniqueIndexDecl = GetIndexDecl(false, indexName, tableName, column);
            var uniqueIndexDecl = GetIndexDecl(isUnique, indexName, tableName, column);
            var indexCommand = GetIndexCommandFromDecl(uniqueIndexDecl);

            // Missing from the dictionary means the index does not exist yet; otherwise the stored
            // declaration is compared.
            if (!TableInfo.IndexesDictionary.ContainsKey(indexName))
            {
                OnUserMessage("Erzeuge Index " + B(indexName) + ".");
                // With value type 0 the index is created as requested straight away. Otherwise it
                // is first created non-unique, so creation succeeds even when the data has
                // duplicates.
                ParentController.ExecuteCommand(GetIndexCommandFromDecl(valueType == 0 ? uniqueIndexDecl : nonUniqueIndexDecl), OrgSqlExecuteOptionsEnum.Replicate);
                AddExtendedProperty("braraVio_ix", "1", tableName, indexName);

                // Value type 0 needs no uniqueness check (IsIndexUnique treats it as unique), so
                // creation ends here.
                if (valueType == 0)
                    return;

                // Downgrades a requested unique index to non-unique when the data contains
                // duplicates.
                if (isUnique)
                    isUnique = IsIndexUnique(TableInfo, indexName, column, valueType);

                if (!isUnique)
                    return;

                OnUserMessage("Setze Index " + B(indexName) + " auf \"eindeutig\".");
                // DROP_EXISTING rebuilds the non-unique index just created as unique, without a
                // separate drop.
                ParentController.ExecuteCommand(indexCommand + " WITH (DROP_EXISTING = ON) ", OrgSqlExecuteOptionsEnum.Replicate);
            }
            else
            {
                // Normalizing both sides keeps formatting differences from forcing a rebuild.
                if (SqlExportControllerBase.NormalizeSqlQuery(TableInfo.IndexesDictionary[indexName]) != SqlExportControllerBase.NormalizeSqlQuery(uniqueIndexDecl))
                {
                    OnUserMessage("Baue Index " + B(indexName) + " neu auf.");
                    // A rebuild as unique is only attempted if the data passes the check;
                    // otherwise the non-unique declaration is used.
                    if (isUnique && !IsIndexUnique(TableInfo, indexName, column, valueType))
                        indexCommand = GetIndexCommandFromDecl(nonUniqueIndexDecl);
                    ParentController.ExecuteCommand(indexCommand + " WITH (DROP_EXISTING = ON)", OrgSqlExecuteOptionsEnum.Replicate);
                }
                else
                    OnUserMessage("Index " + B(indexName) + " hat sich nicht verändert.");

                // Removing the handled entry leaves in the dictionary only indexes this controller
                // has not processed. AddExtendedProperty runs in this branch too; its IF NOT
                // EXISTS guard keeps it from adding a duplicate.
                TableInfo.IndexesDictionary.Remove(indexName);
                AddExtendedProperty("braraVio_ix", "1", tableName, indexName);
            }
        }

        private void AddExtendedProperty(string propertyName, string propertyValue, string tableName, string indexName)
        {
            // Builds a T-SQL batch that adds the property at SCHEMA dbo / TABLE / INDEX level only
            // when fn_listextendedproperty does not already list it. Every embedded value has its
            // single quotes doubled.
            var sSql = "IF NOT EXISTS (SELECT 1 FROM fn_listextendedproperty('" + EscapeLiteral(propertyName) +
                        "', 'SCHEMA', 'dbo', 'TABLE', '" + EscapeLiteral(tableName) + "', 'INDEX', '" + EscapeLiteral(indexName) +
                        "')) EXEC sys.sp_addextendedproperty @name=N'" + EscapeLiteral(propertyName) + "', @value=N'" + EscapeLiteral(propertyValue) +
                        "' " +
                        ", @level0type=N'SCHEMA',@level0name=N'dbo', " +
                        "@level1type=N'TABLE',@level1name=N'" + EscapeLiteral(tableName) +
                        "', @level2type=N'INDEX',@level2name=N'" + EscapeLiteral(indexName) + "'";
            // A failure is reported as an Error user message instead of being thrown, so index
            // creation continues.
            try
            {
                OnUserMessage("Erstelle Index-Eigenschaft '" + propertyName + "' für Index '" + indexName + "'.");
                ParentController.ExecuteCommand(sSql, OrgSqlExecuteOptionsEnum.Normal);
            }
            catch (Exception ex)
            {
                OnUserMessage(ex.ToString(), UserMessageSeverity.Error);
            }
        }

        private static string EscapeLiteral(string value)
        {
            // Doubles each single quote so a name such as O'Brien stays inside its T-SQL literal;
            // null stays null.
            return value?.Replace("'", "''");
        }

        /// <summary>
        /// Creates special indexes on a target table
        /// </summary>
        public void CreateSpecialIndexes()
        {
            // Both special indexes use value type 0, so they are created directly with the
            // requested uniqueness and never checked against the data.
            CreateIndex(true, "__OrgS_RecordOID", "__Org_RecordOID", 0);
            CreateIndex(false, "__OrgS_RecordNo", "__Org_RecordNo", 0);
        }

        /// <summary>
        /// Creates SQL indexes on a target table
        /// </summary>
        public void CreateSqlIndexes()
        {
            // Processes the regular indexes first and then the redundant-field indexes, each
            // through CreateIndex.
            foreach (var indexInformation in TableInfo.IndexesInformation.Values)
            {
                CreateIndex(indexInformation.IsUnique, indexInformation.Name, indexInformation.FieldName,
                    indexInformation.KeyValueType);
            }
            foreach (var fieldIndexInfo in TableInfo.RedundantFieldIndexesDictionary.Values)
            {
                CreateIndex(fieldIndexInfo.IsUnique, fieldIndexInfo.Name, fieldIndexInfo.FieldName,
                    fieldIndexInfo.KeyValueType);
            }
            // Cleared after use; the second loop above needs the dictionary to be non-null
            // whenever this method runs.
            TableInfo.RedundantFieldIndexesDictionary = null;
        }

        public static string GetIndexDecl(bool isUnique, string indexName, string tableName, string column)
        {
            // E.g. true, "IX", "T", "C" gives "UNIQUE INDEX " + B("IX") + " ON " + B("T") + " (" +
            // B("C"). The closing parenthesis is left off.
            return GetIndexDeclS(isUnique ? "UNIQUE " : "", indexName, tableName, column);
        }

        public static string GetIndexDeclS(string unique, string indexName, string tableName, string column)
        {
            return unique + "INDEX " + B(indexName) + " ON " + B(tableName) + " (" + B(column);
        }

        public static string GetIndexCommandFromDecl(string indexDecl)
        {
            // Adds "CREATE " and the missing ")", turning a declaration into an executable
            // statement.
            return "CREATE " + indexDecl + ")";
        }

        private bool IsIndexUnique(TableInformation tableInfo, string indexName, string column, int valueType)
        {
            var result = false;

            // Value type 0 counts as unique without querying the table.
            if (valueType == 0)
                return true;

            OnUserMessage("Index " + B(indexName) + " wird auf Eindeutigkeit geprüft.");
            // Total rows minus distinct values: e.g. 10 rows with 9 distinct values give 1, so the
            // index is not unique.
            var sSql = "SELECT COUNT(*) - COUNT(DISTINCT " + CoalesceToEmpty(B(column), valueType) + ") FROM " + B(tableInfo.Name);
            OrgRecordset orcRecordsSource = ParentController.ExecuteCommandWithRecordset(sSql, OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
            // Any nonzero difference means duplicates exist; a warning is sent and false is
            // returned.
            if (Convert.ToInt32(orcRecordsSource.Fields[0].Value) != 0)
            {
                OnUserMessage("Index " + B(indexName) + " in Tabelle " + tableInfo.DisplayName + " ist nicht eindeutig und kann nicht auf \"eindeutig\" gesetzt werden.", UserMessageSeverity.Warning);
            }
            else
                result = true;
            // The recordset is closed after its single value has been read.
            orcRecordsSource.Close();
            return result;
        }

        #endregion

        #region Properties

        protected override ILog Logger => _logger;
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(IndexController));

        public SqlExportController ParentController { get; }

        public TableInformation TableInfo { get; }

        #endregion

        #region CTor

        public IndexController(SqlExportController parentController, TableInformation tableInfo, ExportOptionsInternal options) : base(options)
        {
            ParentController = parentController;
            TableInfo = tableInfo;
        }

        #endregion
    }
}
