/*
 * Exports data into a SQL Server database by sending concatenated T-SQL over a shared ADODB (OLE
 * DB) connection, which is opened from a SqlClient-style connection string. It probes the server
 * (version, Azure, merge publications), creates or updates the target database with its internal
 * __Org_ tables and helper functions, and reads the existing dbo tables, fields, indexes and
 * triggers into TableInformation objects. Most statements pass through ExecuteCommand or
 * ExecuteCommandWithRecordset on DataConnection, and progress goes out through OnUserMessage. Many
 * steps act only in in-place exports (ExportInplace), and several branch on IsSqlAzure, which only
 * CheckSqlServerVersion sets, so that check has to run first. Tenant and user-mark methods keep
 * each index table and its link table consistent through shared cookie numbers.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Reflection;
using ADODB;
using Microsoft.Data.SqlClient;
using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.SqlExport.Engine.ComponentModel;
using braraVio.SqlExport.Engine.Model;
using braraVio.SqlExport.Engine.Properties;
using Error = System.Exception;

namespace braraVio.SqlExport.Engine.Controllers
{
    /// <summary>
    ///     Contains business logic for SQL Export
    /// </summary>
    public class SqlExportController : SqlExportControllerBase
    {
        /// <summary>
        ///     Logger
        /// </summary>
        private static readonly log4net.ILog _logger = typeof(SqlExportController).Logger();

        #region Initialization members
        /// <summary>
        ///     Temporary fields counter
        /// </summary>
        static int _countTempFields = 0;

        /// <summary>
        ///     Document controller
        /// </summary>
        SqlDocumentController _documentController;

        /// <summary>
        ///     Disposed status flag
        /// </summary>
        bool _isDisposed = false;

        /// <summary>
        ///     External connection flag
        /// </summary>
        bool _isExternalConnection = false;

        /// <summary>
        ///     Trigger controller
        /// </summary>
        TriggerController _triggerController;

        /// <summary>
        /// Connection-string keyword for the database name; OpenConnection, ReOpenExportConnection
        /// and TestConnection use it to read, set or remove the catalog through
        /// SqlConnectionStringBuilder.
        /// </summary>
        private const string InitialCatalogTag = "initial catalog";

        /// <summary>
        ///     Create a new SqlExportController instance
        /// </summary>
        /// <param name="exportRunner">Export worker</param>
        /// <param name="sqlDbName">SQL Server database name</param>
        public SqlExportController(ExportRunner exportRunner, string sqlDbName)
            : base(exportRunner.Options)
        {
            // The runner is kept because the internal-table creators read
            // Runner.SourceOrgDbController to see whether a table already exists, and the lazily
            // built document controller receives it too.
            Runner = exportRunner;

            // DatabaseName starts as the given name, but OpenConnection and TestConnection
            // overwrite it when the connection string carries a catalog value.
            DatabaseName = sqlDbName;
        }
        #endregion
        /// <summary>
        /// Kept in SqlClient keyword form; OpenConnection converts a copy to an OLE DB string with
        /// GetOleDbConnectionString just before opening the ADODB connection.
        /// </summary>
        public string ConnectionString { get; private set; }
        /// <summary>
        /// These four lists stay null until GetDropCreateStatements fills them, so
        /// ExecuteDropStatements and ExecuteCreateStatements only work after it; a drop entry and
        /// the create entry at the same position come from the same result row.
        /// </summary>
        private List<string> _dropIndexStatements;
        private List<string> _createIndexStatements;
        private List<string> _dropStatisticStatements;
        private List<string> _createStatisticStatements;
        /// <summary>
        ///     Database name
        /// </summary>
        public string DatabaseName { get; private set; }

        /// <summary>
        ///     Access document controller and create if not present
        /// </summary>
        public SqlDocumentController DocumentController
        {
            get
            {
                // Lazy creation: the first read builds the controller and subscribes its
                // UserMessage event, so document messages reach this controller's OnUserMessage;
                // later reads return the same instance.
                if (_documentController != null) return _documentController;
                _documentController = new SqlDocumentController(Runner, this);
                _documentController.UserMessage += DocumentControllerOnUserMessage;
                return _documentController;
            }
            set
            {
                // A replaced controller is unsubscribed and disposed before the new value is
                // stored; assigning null tears down the current one, and the next getter read
                // builds a fresh controller.
                if (_documentController != null)
                {
                    _documentController.UserMessage -= DocumentControllerOnUserMessage;
                    _documentController.Dispose();
                }
                _documentController = value;
            }
        }

        /// <summary>
        ///     Access list of last error messages.
        /// </summary>
        public IEnumerable<string> ErrorDescriptions
        {
            get
            {
                // Without a data connection there is nothing to report, so an empty array is
                // returned instead of touching ADODB.
                if (DataConnection == null)
                    return new string[0];

                // Casts the COM object to the ADODB _Connection interface to reach its Errors
                // collection and copies every error's Description into a new list.
                return ((_Connection)DataConnection).Errors.Cast<ADODB.Error>().Select(s => s.Description).ToList();
            }
        }

        /// <summary>
        ///     Database supports replication flag
        /// </summary>
        public bool IsReplication { get; private set; }

        /// <summary>
        ///     Database is an Azure server flag
        /// </summary>
        public bool IsSqlAzure { get; private set; }

        /// <summary>
        ///     Access internal HasError flag
        /// </summary>
        public bool HasErrors => ((_Connection)DataConnection)?.Errors.Count > 0;

        /// <summary>
        /// Hands the static logger of this type to the base class through the override.
        /// </summary>
        protected override log4net.ILog Logger => _logger;

        /// <inheritdoc />
        /// <summary>
        ///     Access export runner
        /// </summary>
        public ExportRunner Runner { get; }

        /// <summary>
        ///     Access SQL server major version
        /// </summary>
        public SqlServerVersion SqlMajorVersion { get; private set; }

        /// <summary>
        ///     Access trigger controller and create if not present
        /// </summary>
        public TriggerController TriggerController
        {
            get
            {
                // Built on first access with this controller and the shared Options; the lambda
                // forwards each trigger message with its severity to OnUserMessage, so subscribers
                // of this controller receive them as well.
                if (_triggerController != null) return _triggerController;
                _triggerController = new TriggerController(this, Options);
                _triggerController.UserMessage += (sender, args) => OnUserMessage(args.Message, args.Severity);
                return _triggerController;
            }
        }

        /// <summary>
        ///     Set ORG_NewTenants for records which are to get new tenants assigned
        /// </summary>
        /// <param name="tableInfo">The <see cref="TableInformation" /> instance</param>
        /// <param name="newTenantOidList">List of new Tenant IDs</param>
        public void AddNewTenantsToRecordsWhereIncludeNewIsSet(TableInformation tableInfo, string newTenantOidList)
        {
            // GetNewTenantOidList returns an empty string when no tenant is new for the table, and
            // then nothing is inserted here.
            if (newTenantOidList == "") return;

            OnUserMessage("Füge Mandantenzugehörigkeit für Datensätze hinzu, die neuen Mandanten zugeordnet werden sollen", UserMessageSeverity.Info);

            // Builds an INSERT ... SELECT over a cross join: T1 holds the index cookies of the new
            // tenants for this table, and T2 the record numbers of this table linked through
            // __Org_Tenants to the index entry whose TenantOid is the fixed all-F value. Every
            // pairing becomes a row, so 2 new cookies and 3 such records insert 6 rows.
            string joinTablesStmt = B("__Org_Tenants") + @"
(" + B("Cookie") + ", " + B("RecordNo") + @")
SELECT * FROM (
	SELECT " + B("Cookie") + @"
	FROM " + B("__Org_TenantIndex") + @"
	WHERE " + B("TenantOid") + " IN (" + newTenantOidList + @")
	AND " + B("TableOid") + " = '" + EscapeLiteral(tableInfo.Oid) + @"'
) T1, (
	SELECT " + B("__Org_RecordNo") + @"
	FROM " + B(tableInfo.Name) + @"
	JOIN " + B("__Org_Tenants") + " ON (" + B("__Org_RecordNo") + " = " + F("__Org_Tenants", "RecordNo") + @")
	JOIN " + B("__Org_TenantIndex") + " ON (" + F("__Org_Tenants", "Cookie") + " = " + F("__Org_TenantIndex", "Cookie") + @")
	WHERE " + F("__Org_TenantIndex", "TenantOid") + " = '{FFFFFFFF-FFFF-FFFF-FFFF-FFFFFFFFFFFF}'" + @"
	AND " + B("TableOid") + " = '" + EscapeLiteral(tableInfo.Oid) + @"'
) T2";

            // newTenantOidList lands inside IN (...), so it must be a SELECT or value list such as
            // the UNION text from GetNewTenantOidList. T1 reads the cookies from
            // __Org_TenantIndex, so InsertNewTenantIndexEntries has to run first; otherwise T1 is
            // empty and no row is inserted.
            ExecuteCommand(@"INSERT INTO " + joinTablesStmt, OrgSqlExecuteOptionsEnum.Normal);
        }

        /// <summary>
        ///     Add missing fields with SQL defaults to created or re-created tables
        /// </summary>
        /// <param name="tableInfo">The <see cref="TableInformation" /> instance</param>
        public void AddSqlDefaults(TableInformation tableInfo)
        {
            // ExistingFieldDefaultsDictionary maps a field name to the default text that is
            // written before FOR; with no entries no ALTER TABLE is sent.
            IDictionary<string, string> fieldDefaultsDictionary = tableInfo.ExistingFieldDefaultsDictionary;
            if (fieldDefaultsDictionary.Count == 0) return;

            OnUserMessage("Füge Standardwerte für Felder zur Tabelle " + tableInfo.DisplayName + " hinzu.", UserMessageSeverity.Info);
            // Worked example: entries Qty → DEFAULT (0) and Flag → DEFAULT (1) build 'DEFAULT (0)
            // FOR <Qty through B>, DEFAULT (1) FOR <Flag through B>', so a single ALTER TABLE ...
            // ADD creates every default constraint at once.
            var fieldDefaultsList = "";
            foreach (string fieldName in fieldDefaultsDictionary.Keys)
            {
                if (fieldDefaultsList.Length > 0) fieldDefaultsList += ", ";
                fieldDefaultsList += fieldDefaultsDictionary[fieldName] + " FOR " + B(fieldName);
            }

            // Runs with the Replicate option, as the constraint and trigger changes in
            // DropConstraints and DropOrgTriggers do.
            ExecuteCommand(@"ALTER TABLE dbo." + B(tableInfo.Name) + @" ADD " + fieldDefaultsList, OrgSqlExecuteOptionsEnum.Replicate);
        }

        /// <summary>
        ///     Test whether SQL Server publications are present and set replication flag
        /// </summary>
        public void CheckPublication()
        {
            // Only in-place exports on non-Azure servers are probed; otherwise IsReplication keeps
            // its current value, which stays false unless an earlier call set it.
            if (IsOptionNotSet(ExportOptionsInternal.ExportInplace)) return;
            if (IsSqlAzure) return;

            OnUserMessage("Prüfe Merge-Publikationen.", UserMessageSeverity.Info);
            // sp_helpmergepublication returns one row per merge publication, so any row sets
            // IsReplication; DropSqlFields later reads the flag to choose how columns are removed.
            Recordset recordSet = ExecuteCommandWithRecordset("sp_helpmergepublication",
                OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
            IsReplication = IsOpenAndNotEof(recordSet);

            OnUserMessage(
                IsReplication ? "Es ist mindestens eine Merge-Publikation vorhanden." : "Es sind keine Merge-Publikationen vorhanden.",
                UserMessageSeverity.Info);

            SafeClose(recordSet);
        }

        /// <summary>
        ///     Create or drop the DocExtension field, so it complies with the setting of the UseFullTextForDocExt-Property
        /// </summary>
        /// <param name="hasFulltextLicense">Whether the necessary license is present at license server</param>
        public void CheckUpdateDocExtensionField(bool hasFulltextLicense)
        {
            OnUserMessage("Suche DocExtension-Trigger für interne Tabelle __Org_Documents", UserMessageSeverity.Info);
            Recordset rs = ExecuteCommandWithRecordset(
                "sp_helptrigger '__Org_Documents'",
                OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
            // Matching DROP TRIGGER statements are collected on separate lines and sent as one
            // batch after the recordset is closed.
            var sCommand = "";
            if (IsOpenAndNotEof(rs))
            {
                // A do...while fits because IsOpenAndNotEof already guaranteed a current row;
                // MoveNext advances until EOF ends the loop.
                do
                {
                    object objTmp = rs.Fields["trigger_name"].Value;
                    var sTrigName = objTmp.ToString();
                    // Only the trigger named __Org_DocExtension is dropped; other triggers on
                    // __Org_Documents are left in place.
                    if (sTrigName == "__Org_DocExtension")
                    {
                        sCommand += "DROP TRIGGER " + sTrigName + "\r\n";
                    }

                    rs.MoveNext();
                } while (!rs.EOF);
            }
            SafeClose(rs);

            if (sCommand.Length > 0)
            {
                OnUserMessage("Lösche DocExtension-Trigger für interne Tabelle __Org_Documents", UserMessageSeverity.Info);
                ExecuteCommand(sCommand);
            }

            // With the trigger gone, the DocExtension column is added with length
            // Definitions.DOCUMENT_EXTENSION_FIELD_LENGTH when hasFulltextLicense is true and the
            // column does not exist yet.
            CreateOrDropDocumentColumn("DocExtension", String.Format("nvarchar({0})", Definitions.DOCUMENT_EXTENSION_FIELD_LENGTH), hasFulltextLicense);
        }

        /// <summary>
        ///     Create or drop the DocText and DocTextModificationTime field, so it complies with the setting of the UseFullTextForDocExt-Property
        /// </summary>
        /// <param name="hasFulltextLicense">Whether the necessary license is present at license server</param>
        public void CheckUpdateDocTextField(bool hasFulltextLicense)
        {
            // Both columns follow the same license flag, and each call checks its own column, so
            // one can be added while the other already exists.
            CreateOrDropDocumentColumn("DocText", "nvarchar(max)", hasFulltextLicense);
            CreateOrDropDocumentColumn("DocTextModificationTime", "datetime", hasFulltextLicense);
        }

        /// <summary>
        ///     Check whether the status of the document table needs an update
        /// </summary>
        public void CheckUpdateDocHeaderFormat()
        {
            // Check whether update of document table is necessary
            Recordset rs = ExecuteCommandWithRecordset(
                "sp_columns '__Org_Documents', @column_name = 'DocHeader'",
                OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
            // sp_columns returns a row only while DocHeader still exists; no row means the table
            // already has the split-out columns and nothing is converted.
            if (rs.EOF) return;
            rs.Close();

            // Perform update
            OnUserMessage("Aktualisiere interne Tabelle __Org_Documents", UserMessageSeverity.Info);
            // Order matters: the new columns must exist before the UPDATE fills them, and
            // DocHeader can only be dropped after the UPDATE has read it.
            ExecuteCommand(@"ALTER TABLE __Org_Documents ADD DocSessionOid uniqueidentifier, DocCreationTime datetime, DocModificationTime datetime, DocUserClsID uniqueidentifier, DocType tinyint, DocOwner uniqueidentifier, DocReadPermission uniqueidentifier, DocWritePermission uniqueidentifier");
            OnUserMessage("Konvertiere interne Tabelle __Org_Documents", UserMessageSeverity.Info);
            // Each column is cut from the DocHeader binary with 1-based SUBSTRING: 16 bytes from
            // position 3 become DocSessionOid, 8 bytes from 19 and from 27 are byte-reversed, read
            // as bigint and passed to dbo.__Org_FileTimeToSqlTime, one byte at 51 becomes DocType,
            // and 16-byte blocks at 35, 53, 69 and 85 fill the remaining uniqueidentifier columns.
            ExecuteCommand("UPDATE __Org_Documents SET" +
                " DocSessionOid = CONVERT(uniqueidentifier, SUBSTRING(DocHeader, 3, 16))," +
                " DocCreationTime = dbo.__Org_FileTimeToSqlTime(CONVERT(bigint, CONVERT(varbinary, REVERSE(SUBSTRING(DocHeader, 19, 8)))))," +
                " DocModificationTime = dbo.__Org_FileTimeToSqlTime(CONVERT(bigint, CONVERT(varbinary, REVERSE(SUBSTRING(DocHeader, 27, 8)))))," +
                " DocUserClsID = CONVERT(uniqueidentifier, SUBSTRING(DocHeader, 35, 16))," +
                " DocType = CONVERT(tinyint, SUBSTRING(DocHeader, 51, 1))," +
                " DocOwner = CONVERT(uniqueidentifier, SUBSTRING(DocHeader, 53, 16))," +
                " DocReadPermission = CONVERT(uniqueidentifier, SUBSTRING(DocHeader, 69, 16))," +
                " DocWritePermission = CONVERT(uniqueidentifier, SUBSTRING(DocHeader, 85, 16))");
            OnUserMessage("Entferne veraltetes Feld aus interner Tabelle __Org_Documents", UserMessageSeverity.Info);
            // Runs last, because the UPDATE above reads every value from this column.
            ExecuteCommand(@"ALTER TABLE __Org_Documents DROP COLUMN DocHeader");
        }

        /// <summary>
        ///     Create index controller
        /// </summary>
        public IndexController CreateIndexController(TableInformation tableInfo)
        {
            // Passes this controller and the shared Options to a new IndexController for the
            // table; each call returns a new instance.
            return new IndexController(this, tableInfo, Options);
        }

        /// <summary>
        ///     Create SQL save check constraint
        /// </summary>
        /// <param name="tableInfo">The <see cref="TableInformation" /> instance</param>
        /// <param name="fieldName">Field name</param>
        /// <param name="saveCheckExpression">The SaveCheck expression</param>
        public void CreateSqlSaveCheckConstraint(TableInformation tableInfo, string fieldName, string saveCheckExpression)
        {
            OnUserMessage("SaveCheck-Prüfung für Feld " + fieldName + " in Tabelle " + tableInfo.DisplayName + " wird erzeugt.",
                UserMessageSeverity.Info);
            // The constraint name is __OrgC_ + table name + _ + field name passed through B, so a
            // second call for the same field reuses a name SQL Server already holds. WITH NOCHECK
            // adds the CHECK without validating rows already present, and NotForReplicationString
            // inserts NOT FOR REPLICATION except on Azure.
            ExecuteCommand(@"ALTER TABLE " + B(tableInfo.Name) + @" WITH NOCHECK ADD CONSTRAINT " + B("__OrgC_" + tableInfo.Name + "_" + fieldName) + " CHECK " + NotForReplicationString() + @"(" + saveCheckExpression + @")",
                OrgSqlExecuteOptionsEnum.Replicate);
        }

        /// <summary>
        ///     Check whether the SQL server version is compatible to braraVio SQL.
        /// </summary>
        public void CheckSqlServerVersion()
        {
            OnUserMessage("SQL-Server-Version:", UserMessageSeverity.Info);

            // @@VERSION arrives as one clipped string; newlines become Environment.NewLine for the
            // message, and tabs are removed before the Azure test below.
            string result = ExecuteCommandWithRecordset("SELECT @@VERSION", OrgSqlExecuteOptionsEnum.CantIgnoreErrors).GetString(StringFormatEnum.adClipString)
                .Replace("\n", Environment.NewLine).Replace("\t", "");

            OnUserMessage(result, UserMessageSeverity.Info);

            // Azure is recognised only by the version text ending in 'azure', compared
            // case-insensitively. IsSqlAzure then steers CheckPublication, CloseConnection,
            // CreateSqlDb, GetDbCreateOptions, RowGuidCol and NotForReplicationString, so this
            // method has to run before them.
            IsSqlAzure = result.EndsWith("azure", StringComparison.OrdinalIgnoreCase);
            if (IsSqlAzure) OnUserMessage("Azure erkannt.", UserMessageSeverity.Info);

            OnUserMessage("Prüfe SQL-Server-Version.", UserMessageSeverity.Info);
            Recordset sqlResult = ExecuteCommandWithRecordset("SELECT SERVERPROPERTY('ProductVersion')",
                OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
            // SERVERPROPERTY('ProductVersion') yields dotted text of the form
            // major.minor.build.revision; only the part before the first dot is parsed and cast to
            // SqlServerVersion, so a non-numeric first part makes int.Parse throw.
            object objTmp = sqlResult.Fields[0].Value;
            var sSqlVers = objTmp.ToString();
            sqlResult.Close();
            SqlMajorVersion = (SqlServerVersion) int.Parse(sSqlVers.Split('.')[0]);
            // A server older than Version2K5 stops the export: the user gets a message and
            // OperationCanceledException is thrown.
            if (CompareSqlServerVersion(SqlMajorVersion, SqlServerVersion.Version2K5) < 0)
            {
                OnUserMessage("braraVio SQL benötigt SQL Server 2005 oder höher.", UserMessageSeverity.Info);
                throw new OperationCanceledException();
            }
        }

        /// <summary>
        /// Orders two SqlServerVersion values by their underlying integers and returns -1, 0 or 1
        /// like a comparer, so callers test the sign, as in CompareSqlServerVersion(v, Version2K5)
        /// &lt; 0 for anything older.
        /// </summary>
        public static int CompareSqlServerVersion(SqlServerVersion a, SqlServerVersion b)
        {
            if (Convert.ToInt32(a) < Convert.ToInt32(b)) return -1;
            if (Convert.ToInt32(a) > Convert.ToInt32(b)) return 1;
            return 0;
        }

        public void CloseConnection()
        {
            // With no connection there is nothing to close. Errors from the tempdb switch or from
            // Close are swallowed, so an owned connection always reaches the COM release and the
            // reset to null.
            if (DataConnection == null) return;

            // Closing external connections is not our responsibility
            if (_isExternalConnection)
            {
                // For an adopted connection only the flag is cleared and DataConnection is kept; a
                // later call would then treat the same connection as owned and close it.
                _isExternalConnection = false;
                return;
            }

            // On a non-Azure server the session is switched to tempdb before closing, but only
            // while the adStateOpen bit is set in State; any failure is ignored.
            if (!IsSqlAzure)
            {
                var n = default(object);
                try
                {
                    if ((((_Connection) DataConnection).State & (int) ADODB.ObjectStateEnum.adStateOpen) != 0)
                    {
                        ((_Connection) DataConnection).Execute("USE tempdb", out n, (int) ADODB.ExecuteOptionEnum.adExecuteNoRecords);
                    }
                }
                catch (Error)
                {
                }
            }

            // The same open-state test guards Close, because ADODB raises an error when closing a
            // connection that is not open.
            try
            {
                if ((((_Connection) DataConnection).State & (int) ADODB.ObjectStateEnum.adStateOpen) != 0)
                {
                    ((_Connection) DataConnection).Close();
                }
            }
            catch (Error)
            {
            }

            // The COM reference is released and the field cleared, so a following OpenConnection
            // or InitializeFrom starts without a connection.
            DataConnection.ReleaseIfComObject();
            DataConnection = null;
        }

        /// <summary>
        ///     Update document table and destroy document controller instance
        /// </summary>
        public void CloseDocumentTable()
        {
            // Does nothing when no document controller exists or it holds no recordset; otherwise
            // pending batch changes for all records are written with UpdateBatch before the
            // controller is disposed and dropped, so the next DocumentController read builds a new
            // one.
            Recordset docTable = _documentController?.Recordset;
            if (docTable == null) return;
            OnUserMessage("Dokument-Tabelle wird geschlossen.", UserMessageSeverity.Info);
            docTable.UpdateBatch(AffectEnum.adAffectAll);
            _documentController.Dispose();
            _documentController = null;
        }

        /// <summary>
        ///     Create an empty SQL database
        /// </summary>
        /// <param name="sourceOrgDbPath">File path to source braraVio database</param>
        /// <param name="orgDbServerVersion">The braraVio server version</param>
        /// <param name="replicaId">The database replica ID</param> 
        public void CreateSqlDb(string sourceOrgDbPath, string orgDbServerVersion, string replicaId)
        {
            // Only a fresh export creates the database; an in-place export keeps the current
            // connection and goes straight to checking the internal tables.
            if (IsOptionNotSet(ExportOptionsInternal.ExportInplace))
            {
                string sDBOptions = GetDbCreateOptions(sourceOrgDbPath);
                OnUserMessage("Erzeuge SQL-Datenbank " + DatabaseName + "  mit den Optionen " + sDBOptions + ".", UserMessageSeverity.Info);
                // CREATE DATABASE runs on the current connection; the text from GetDbCreateOptions
                // adds the collation and, on Azure, a MAXSIZE clause.
                ExecuteCommand("CREATE DATABASE " + B(DatabaseName) + " " + sDBOptions, OrgSqlExecuteOptionsEnum.Normal);

                if (!IsSqlAzure)
                {
                    // On a non-Azure server the recovery model becomes SIMPLE and both files are
                    // resized: the data file to 512000 KB with the same growth step, the log file
                    // to 102400 KB with the same growth step. The statements address the logical
                    // files as DatabaseName and DatabaseName_log.
                    ExecuteCommand("ALTER DATABASE " + B(DatabaseName) + " SET RECOVERY SIMPLE WITH NO_WAIT", OrgSqlExecuteOptionsEnum.Normal);
                    ExecuteCommand(@"ALTER DATABASE " + B(DatabaseName) + " MODIFY FILE (NAME = N'" + EscapeLiteral(DatabaseName) + @"', SIZE = 512000KB, FILEGROWTH = 512000KB)",
                        OrgSqlExecuteOptionsEnum.Normal);
                    ExecuteCommand(@"ALTER DATABASE " + B(DatabaseName) + " MODIFY FILE (NAME = N'" + EscapeLiteral(DatabaseName) + @"_log', SIZE = 102400KB, FILEGROWTH = 102400KB)",
                        OrgSqlExecuteOptionsEnum.Normal);
                }

                // Reopen export connection to current database
                ReOpenExportConnection();
                // The sessions table is created only for a fresh database, and after the
                // reconnect, so it lands in the new database rather than the one the connection
                // started in.
                CreateSessionsTable();
            }
            // These steps run for fresh and in-place exports alike; in in-place mode each creator
            // first asks Runner.SourceOrgDbController whether its table already exists, and
            // CreateTenantsTable also requires LinkedTableTenantsStorage.
            CreateDocumentsTable();
            CreateCoreHelperFunctions();
            CreateUserMarksTable();
            CreateDbPropsTable(orgDbServerVersion, replicaId);
            CreateTenantsTable();
        }

        /// <summary>
        ///     Create SQL table
        /// </summary>
        /// <param name="tableInfo">Table</param>
        public void CreateSqlTable(TableInformation tableInfo)
        {
            OnUserMessage("Erzeuge Tabelle " + tableInfo.DisplayName + ".", UserMessageSeverity.Info);
            // The column list comes from JoinFieldDefinitionStringFromDictFieldTypes for the whole
            // table, and the table is created in the dbo schema.
            string sFieldDefinition = JoinFieldDefinitionStringFromDictFieldTypes(tableInfo);
            ExecuteCommand(@"CREATE TABLE dbo." + B(tableInfo.Name) + @" ( " + sFieldDefinition + ")");
        }

        /// <summary>
        ///     Delete Org_TenantIndex table entries for braraVio tables with invalid TableOid
        ///     Additionally, delete Org_Tenants table entries which do not have a correponding
        ///     entry in Org_TenantIndex anymore
        /// </summary>
        /// <param name="tableOidList">List of valid tableOids</param>
        /// <param name="tenantOidList">List of valid tenantOids</param>
        public void DeleteInvalidTablesAndTenants(string tableOidList, string tenantOidList)
        {
            // Fresh exports return immediately; only in-place exports are cleaned here.
            if (IsOptionNotSet(ExportOptionsInternal.ExportInplace))
                return;

            OnUserMessage("Lösche Mandanteneinträge zu gelöschten Tabellen", UserMessageSeverity.Info);

            // tableOidList is pasted verbatim into NOT IN (...), so it must already be a
            // comma-separated list of quoted OIDs. Link rows are removed before index rows because
            // they are found through the index cookies; deleting the index rows first would leave
            // their __Org_Tenants rows unmatched.
            string subQuery = B("__Org_Tenants") + @"
WHERE " + B("Cookie") + @" IN (
	SELECT " + B("Cookie") + @"
	FROM " + B("__Org_TenantIndex") + @"
	WHERE " + B("TableOid") + " NOT IN (" + tableOidList + @")
)
";

            ExecuteCommand(@"DELETE FROM " + subQuery);

            string deleteStmt = B("__Org_TenantIndex") + @"
WHERE " + B("TableOid") + " NOT IN (" + tableOidList + @")
";

            ExecuteCommand(@"DELETE FROM " + deleteStmt);

            OnUserMessage("Lösche Mandanteneinträge zu gelöschten Mandanten", UserMessageSeverity.Info);

            // The same two-step order repeats for tenants: first the link rows whose cookie
            // belongs to a tenant missing from tenantOidList, then the index entries of those
            // tenants.
            subQuery = B("__Org_Tenants") + @"
WHERE " + B("Cookie") + @" IN (
	SELECT " + B("Cookie") + @"
	FROM " + B("__Org_TenantIndex") + @"
	WHERE " + B("TenantOid") + " NOT IN (" + tenantOidList + @")
)
";

            ExecuteCommand(@"DELETE FROM " + subQuery);

            deleteStmt = B("__Org_TenantIndex") + @"
WHERE " + B("TenantOid") + " NOT IN (" + tenantOidList + @")
";

            ExecuteCommand(@"DELETE FROM " + deleteStmt);
        }

        /// <summary>
        ///     Delete invalid entries from UserMarks index
        /// </summary>
        /// <param name="tableOidList">Comma-separated list of valid table oids</param>
        public void DeleteInvalidTables(string tableOidList)
        {
            if (IsOptionNotSet(ExportOptionsInternal.ExportInplace))
                return;

            OnUserMessage("Lösche Markierungseinträge zu gelöschten Tabellen", UserMessageSeverity.Info);
            // Removes index entries of tables missing from tableOidList; the __Org_UserMarks2 rows
            // under those cookies stay until DeleteInvalidUsers removes marks whose cookie has no
            // index entry.
            string deleteStmt = B("__Org_UserMarkIndex") + @"
WHERE " + B("TableOid") + " NOT IN (" + tableOidList + @")
";

            ExecuteCommand(@"DELETE FROM " + deleteStmt);
        }

        /// <summary>
        ///     Delete invalid entries from UserMarks index
        /// </summary>
        /// <param name="userOidList">Comma-separated list of valid user oids</param>
        public void DeleteInvalidUsers(string userOidList)
        {
            if (IsOptionNotSet(ExportOptionsInternal.ExportInplace))
                return;

            OnUserMessage("Lösche Markierungseinträge zu gelöschten Benutzern", UserMessageSeverity.Info);
            // Here the index is cleaned first, the reverse of the tenant deletes, because the
            // second statement finds orphaned marks by their cookie no longer appearing in
            // __Org_UserMarkIndex.
            string sDeleteStmt = B("__Org_UserMarkIndex") + @" WHERE " + B("UserOid") + " NOT IN (" + userOidList + @")
";

            ExecuteCommand(@"DELETE FROM " + sDeleteStmt);

            OnUserMessage("Lösche nicht verknüpfte Markierungen", UserMessageSeverity.Info);
            sDeleteStmt = B("__Org_UserMarks2") + @" WHERE " + B("Cookie") + " NOT IN (SELECT " + B("Cookie") + " FROM " +
                          B("__Org_UserMarkIndex") + @")
";

            ExecuteCommand(@"DELETE FROM " + sDeleteStmt);
        }

        /// <summary>
        ///     Drop SQL constraints
        /// </summary>
        /// <param name="tableInfo">The <see cref="TableInformation" /> instance</param>
        public void DropConstraints(TableInformation tableInfo)
        {
            // Applies only to in-place exports of tables that already exist in the target
            // database.
            if (IsOptionNotSet(ExportOptionsInternal.ExportInplace) || !tableInfo.ImportTableExists) return;

            OnUserMessage("Lösche Constraints für Tabelle " + tableInfo.DisplayName + ".", UserMessageSeverity.Info);

            // sp_helpconstraint with 'nomsg' returns the constraint list; the table name is
            // escaped for the quoted literal.
            Recordset rs = ExecuteCommandWithRecordset(@"sp_helpconstraint '" + EscapeLiteral(tableInfo.Name) + @"', 'nomsg'",
                OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
            if (IsOpenAndNotEof(rs))
            {
                string sCommand = "";
                do
                {
                    // Primary keys are kept, as are constraints whose names start with
                    // repl_identity_range_; every other constraint gets an ALTER TABLE ... DROP
                    // CONSTRAINT line.
                    if (!rs.Fields["constraint_type"].Value.ToString().StartsWith("PRIMARY KEY ", StringComparison.OrdinalIgnoreCase))
                    {
                        object objTmp = rs.Fields["constraint_name"].Value;
                        var sConstraintName = objTmp.ToString();
                        if (!sConstraintName.StartsWith("repl_identity_range_", StringComparison.OrdinalIgnoreCase))
                        {
                            sCommand += "ALTER TABLE " + B(tableInfo.Name) + @" DROP CONSTRAINT " + sConstraintName + Environment.NewLine;
                        }
                    }
                    rs.MoveNext();
                } while (!rs.EOF);
                // rs is closed and set to null inside the branch, so the final SafeClose call
                // receives null instead of the recordset closed here.
                rs.Close();
                rs = null;
                if (sCommand.Length > 0)
                {
                    // All collected drops run as one batch with Replicate; with no droppable
                    // constraints nothing is sent.
                    ExecuteCommand(sCommand, OrgSqlExecuteOptionsEnum.Replicate);
                }
            }
            SafeClose(rs);
        }

        /// <summary>
        ///     Drop SQL triggers
        /// </summary>
        /// <param name="currentTableInfo">The <see cref="TableInformation" /> instance</param>
        public void DropOrgTriggers(TableInformation currentTableInfo)
        {
            // Same precondition as DropConstraints: an in-place export and a table that exists in
            // the target; TriggersDictionary was filled by LoadImportTriggers.
            if (IsOptionNotSet(ExportOptionsInternal.ExportInplace) || !currentTableInfo.ImportTableExists) return;

            foreach (string sTriggerName in currentTableInfo.TriggersDictionary.Keys)
            {
                // Only triggers that OrgDbController.IsOrgTrigger accepts are dropped, one
                // statement each; other triggers stay.
                if (OrgDbController.IsOrgTrigger(sTriggerName))
                {
                    OnUserMessage("Lösche Trigger " + sTriggerName, UserMessageSeverity.Info);
                    ExecuteCommand("DROP TRIGGER " + B(sTriggerName), OrgSqlExecuteOptionsEnum.Replicate);
                }
            }
        }

        /// <summary>
        ///     Drop existing SQL database, if requested
        /// </summary>
        public void DropSqlDb()
        {
            // An existing database is dropped only when the SwitchesBase option is set; otherwise
            // it is kept and only reported.
            if (DatabaseExists())
            {
                if (IsOptionSet(ExportOptionsInternal.SwitchesBase))
                {
                    OnUserMessage("Lösche bereits vorhandene SQL-Datenbank.", UserMessageSeverity.Info);
                    ExecuteCommand("DROP DATABASE " + B(DatabaseName));
                }
                else
                {
                    OnUserMessage("SQL-Datenbank existiert bereits.", UserMessageSeverity.Info);
                }
            }
            else
            {
                OnUserMessage("SQL-Datenbank existiert noch nicht.", UserMessageSeverity.Info);
            }
        }

        /// <summary>
        ///     Check whether the SQL database already exists
        /// </summary>
        /// <returns><code>true</code> if database exists, <code>false</code> otherwise</returns>
        public bool DatabaseExists()
        {
            // Reads the catalog list from the adSchemaCatalogs schema rowset of the current
            // connection.
            Recordset rs = DataConnection.OpenSchema(SchemaEnum.adSchemaCatalogs);
// ReSharper disable once PossibleNullReferenceException
            string sDBList = "[[" + rs.GetString(StringFormatEnum.adClipString, -1, "[", "[") + "";
            rs.Close();
            // GetString separates both columns and rows with '[', and the text is prefixed with
            // '[['; the match needs '[[' right before and after DatabaseName, so a name that is
            // only a prefix of another catalog name does not match. IndexOf + 1 != 0 is the same
            // test as IndexOf >= 0.
            return sDBList.IndexOf("[[" + DatabaseName + "[[", StringComparison.Ordinal) + 1 != 0;
        }

        public void EnableTriggers()
        {
        }

        /// <summary>
        ///     Ensure that each of the current records is assigned to at least one tenant
        /// </summary>
        /// <param name="tableInfo">The <see cref="TableInformation" /> instance</param>
        /// <param name="tenantName"></param>
        /// <param name="tenantOid"></param>
        public void EnsureTenantForEachRecord(TableInformation tableInfo, string tenantName, string tenantOid)
        {
            // The cookie names the (table, tenant) index entry that every inserted link row will
            // point to.
            var cookie = GetCookieForTenant(tableInfo.Oid, tenantName, tenantOid);
            OnUserMessage("Stelle sicher, dass jeder Datensatz mindestens einem Mandanten zugeordnet ist", UserMessageSeverity.Info);
            // Inserts (cookie, record number) for each record of the table that has no link to any
            // tenant of this table other than the fixed all-F TenantOid; records that already have
            // such a link are skipped, so a repeated call adds nothing.
            ExecuteCommand(
                @"INSERT INTO " + B("__Org_Tenants") + @"
(" + B("Cookie") + ", " + B("RecordNo") + @")
" + $"SELECT {cookie}, {B("__Org_RecordNo")}{Environment.NewLine}" + @"FROM " + B(tableInfo.Name) + @"
WHERE " + B("__Org_RecordNo") + " NOT IN (" + Environment.NewLine + "\t" + @"SELECT " + B("RecordNo") + @"
	FROM " + B("__Org_Tenants") + @"
	JOIN " + B("__Org_TenantIndex") + " ON " + F("__Org_Tenants", "Cookie") + " = " + F("__Org_TenantIndex", "Cookie") + @"
	WHERE " + B("TenantOid") + " <> '{FFFFFFFF-FFFF-FFFF-FFFF-FFFFFFFFFFFF}'" + @"
	AND " + B("TableOid") + " = '" + EscapeLiteral(tableInfo.Oid) + @"'
)
");
        }

        /// <summary>
        ///     Execute a command on SQL connection
        /// </summary>
        public void ExecuteCommand(string command, OrgSqlExecuteOptionsEnum options = OrgSqlExecuteOptionsEnum.Normal)
        {
            // NoRecords is always added and CantIgnoreErrors always cleared, whatever the caller
            // passed, before delegating: Replicate becomes Replicate | NoRecords, and
            // CantIgnoreErrors | Replicate also becomes Replicate | NoRecords.
            ExecuteCommandWithRecordset(command, (options | OrgSqlExecuteOptionsEnum.NoRecords) & ~OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
        }

        /// <summary>
        ///     Execute a command on SQL connection
        /// </summary>
        public Recordset ExecuteCommandWithRecordset(string command, OrgSqlExecuteOptionsEnum options = OrgSqlExecuteOptionsEnum.CantIgnoreErrors)
        {
            // Runs on this controller's DataConnection; unlike ExecuteCommand the default here is
            // CantIgnoreErrors, and the returned recordset is left open for the caller to close.
            return ExecuteCommandWithRecordset(DataConnection, command, options);
        }

        /// <summary>
        ///     Execute create statements for indexes and created statistics on SQLconnection
        /// </summary>
        public void ExecuteCreateStatements()
        {
            // Statistics are recreated before indexes; each command runs in its own try block, so
            // a failing statement becomes an error message and the rest still run.
            OnUserMessage(Resources.Text_CreateStatementsForStatisticsExecuted, UserMessageSeverity.Info);
            // Requires GetDropCreateStatements to have run; before that the list is null and the
            // foreach throws.
            foreach (string command in _createStatisticStatements)
            {
                try
                {
                    ExecuteCommand(command);
                }
                catch (Error ex)
                {
                    OnUserMessage(Resources.Text_Error + ": " + ex.Message, UserMessageSeverity.Error);
                }
            }

            OnUserMessage(Resources.Text_CreateStatementsForIndexesExecuted, UserMessageSeverity.Info);
            foreach (string command in _createIndexStatements)
            {
                try
                {
                    ExecuteCommand(command);
                }
                catch (Error ex)
                {
                    OnUserMessage(Resources.Text_Error + ": " + ex.Message, UserMessageSeverity.Error);
                }
            }
        }

        /// <summary>
        ///     Execute drop statements for created indexes and statistics on SQLconnection
        /// </summary>
        public void ExecuteDropStatements()
        {
            // Mirrors ExecuteCreateStatements: statistics are dropped before indexes, and each
            // failure is reported without stopping the loop.
            OnUserMessage(Resources.Text_DropStatementsForStatisticsExecuted, UserMessageSeverity.Info);
            foreach (string command in _dropStatisticStatements)
            {
                try
                {
                    ExecuteCommand(command);
                }
                catch (Error ex)
                {
                    OnUserMessage(Resources.Text_Error + ": " + ex.Message, UserMessageSeverity.Error);
                }
            }
            OnUserMessage(Resources.Text_DropStatementsForIndexesExecuted, UserMessageSeverity.Info);
            foreach (string command in _dropIndexStatements)
            {
                try
                {
                    ExecuteCommand(command);
                }
                catch (Error ex)
                {
                    OnUserMessage(Resources.Text_Error + ": " + ex.Message, UserMessageSeverity.Error);
                }
            }
        }
        /// <summary>
        ///     Return WITH...-part of CREATE DATABASE statement
        /// </summary>
        /// <returns></returns>
        public string GetDbCreateOptions(string sourceOrgDbPath)
        {
            // The collation is always set; on Azure the MAXSIZE clause is appended, giving
            // 'COLLATE Latin1_General_CI_AS (MAXSIZE=5 GB)' for a 3.5 GB source file.
            string sDbCreationOptions = "COLLATE Latin1_General_CI_AS";

            // IsSqlAzure is only true after CheckSqlServerVersion, so an earlier call never adds
            // MAXSIZE.
            if (IsSqlAzure)
                sDbCreationOptions += string.Format(" (MAXSIZE={0} GB)", GetAzureMaxSize(sourceOrgDbPath));

            return sDbCreationOptions;
        }

        /// <summary>
        /// Reads the current drop and create statements for indexes and statistics from the
        /// database, so ExecuteDropStatements can remove them and ExecuteCreateStatements can
        /// rebuild them later.
        /// </summary>
        public void GetDropCreateStatements()
        {
            // Fresh lists on every call, so a second call replaces the earlier statements instead
            // of appending to them.
            _dropIndexStatements = new List<string>();
            _createIndexStatements = new List<string>();
            _dropStatisticStatements = new List<string>();
            _createStatisticStatements = new List<string>();

            // Each name is a SQL function queried as SELECT * FROM name (); column 0 of each row
            // is the drop statement and column 1 the matching create statement.
            const string ufnDropCreateStatements_Indexes = "ufnDropCreateStatements_Indexes";
            const string ufnDropCreateStatements_Statistics = "ufnDropCreateStatements_Statistics";

            SetDropCreateStatements(ufnDropCreateStatements_Indexes, _dropIndexStatements, _createIndexStatements);
            SetDropCreateStatements(ufnDropCreateStatements_Statistics, _dropStatisticStatements, _createStatisticStatements);
        }

        /// <summary>
        ///     Get list of new tenants
        /// </summary>
        /// <param name="tableInfo">The <see cref="TableInformation" /> instance</param>
        /// <param name="sTenantOidList">List of tenants, separated by union selects.</param>
        /// <returns>String with new <code>sTenantOidList</code> or empty string</returns>
        public string GetNewTenantOidList(TableInformation tableInfo, string sTenantOidList)
        {
            // Returns SQL text, not a list of values: each new tenant becomes SELECT '<oid>' AS
            // <TenantOid through B>, joined with UNION, or an empty string when every tenant
            // already has an index entry for the table.
            string result = "";
            OnUserMessage("Ermittle neue Mandanten", UserMessageSeverity.Info);

            // sTenantOidList becomes the derived table T, so it must already be a SELECT yielding
            // a TenantOid column; tenants that already have an index entry for this table are
            // filtered out.
            string subQuery = @"SELECT * FROM (" + sTenantOidList + ") T" + @"
WHERE " + B("TenantOid") + " NOT IN (" + Environment.NewLine + "\t" + @"SELECT " + B("TenantOid") + @"
	FROM " + B("__Org_TenantIndex") + @"
	WHERE " + B("TableOid") + " = '" + EscapeLiteral(tableInfo.Oid) + @"'
)";

            Recordset rsTenantListTmp = ExecuteCommandWithRecordset(subQuery);
            if (IsOpenAndNotEof(rsTenantListTmp))
            {
                // Worked example: if GetString yields 'a\rb\r', the split gives a, b and a
                // trailing empty piece; joining with '>|<' and prefixing '<' gives '<a>|<b>|<',
                // and cutting the last two characters leaves '<a>|<b>'. The replacements turn it
                // into SELECT 'a' AS <TenantOid through B> UNION SELECT 'b' AS <TenantOid through
                // B>.
                result = rsTenantListTmp.GetString(StringFormatEnum.adClipString, -1, "", "", "");
                result = string.Join(">|<", result.Split('\r'));
                result = "<" + result.Substring(0, result.Length - 2);
                result = result.Replace("<", "SELECT '");
                result = result.Replace(">", "' AS " + B("TenantOid"));
                result = result.Replace("|", " UNION ");
            }
            SafeClose(rsTenantListTmp);
            return result;
        }

        /// <summary>
        ///     Convert SQL-Native connection string to SQL-OLE-DB connection string
        /// </summary>
        /// <param name="connectionString">The connection string.</param>
        /// <returns>OLE-DB connection string</returns>
        /// <remarks>If no connection string is provided the context connection string will be used.</remarks>
        public string GetOleDbConnectionString(string connectionString = default)
        {
            // A null or empty argument falls back to ConnectionString, so OpenConnection can pass
            // its edited builder text while other callers use the stored string.
            if (string.IsNullOrEmpty(connectionString))
            {
                connectionString = ConnectionString;
            }
            var builder = new SqlConnectionStringBuilder(connectionString);
            var oleDbCs = builder.ToString();
            // The built text is searched as well, so the rewrite happens only when integrated
            // security actually appears in it: 'Data Source=srv;Integrated Security=True' loses
            // the keyword and becomes 'Data Source=srv;Integrated Security=SSPI'.
            if (builder.ContainsKey("integrated security") && oleDbCs.IndexOf("integrated security", StringComparison.InvariantCultureIgnoreCase) > -1)
            {
                builder.Remove("integrated security");
                oleDbCs = builder.ToString() + ";Integrated Security=SSPI";
            }

            // A provider is appended only when none is present, so the example ends as 'Data
            // Source=srv;Integrated Security=SSPI;Provider=SQLOLEDB', the form the ADODB
            // connection opens.
            if (oleDbCs.IndexOf("provider", StringComparison.InvariantCultureIgnoreCase) == -1)
            {
                oleDbCs += ";Provider=SQLOLEDB";
            }

            return oleDbCs;
        }

        /// <summary>
        ///     Compose a unique temporary field name
        /// </summary>
        /// <returns>Temporary field name</returns>
        public static string GetTempFieldName()
        {
            // The counter is static, so every instance shares it and names keep rising across
            // tables: __OrgU_1, __OrgU_2 and so on, until OpenConnection resets it to 0.
            _countTempFields++;
            return "__OrgU_" + _countTempFields;
        }

        /// <summary>
        ///     Initialize with external SQL connection
        /// </summary>
        /// <param name="connection">The open ADO OLE-DB <see cref="ADODB.Connection" /> instance</param>
        public void InitializeFrom(Connection connection)
        {
            // Any connection already held is closed and released first, even one adopted earlier;
            // then the new one is stored.
            if (DataConnection != null)
            {
                DataConnection.Close();
                DataConnection.ReleaseIfComObject();
            }

            DataConnection = connection;
            // The flag makes the next CloseConnection leave this connection open.
            _isExternalConnection = true;
        }

        /// <summary>
        ///     Insert new Tenant Index entries for braraVio tables:
        /// </summary>
        /// <param name="tableOid">braraVio table OID</param>
        /// <param name="newTenantOidList">List of new tenantOids</param>
        public void InsertNewTenantIndexEntries(string tableOid, string newTenantOidList)
        {
            OnUserMessage("Füge Einträge für neue Mandanten hinzu", UserMessageSeverity.Info);

            // Inserts one index row per tenant in newTenantOidList, which must be a SELECT with a
            // TenantOid column as GetNewTenantOidList returns; Cookie is not supplied because
            // CreateTenantsTable defines it as IDENTITY, so the server numbers the new entries.
            string insertStmt = B("__Org_TenantIndex") + @"
(" + B("TableOid") + ", " + B("TenantOid") + @")
SELECT '" + EscapeLiteral(tableOid) + "', " + B("TenantOid") + @"
FROM (" + newTenantOidList + @") T
";

            ExecuteCommand(@"INSERT INTO " + insertStmt);
        }

        /// <summary>
        ///     Load SQL tables schema from source database providing native support
        /// </summary>
        /// <returns>Hashtable with table names as key and TableInformation as value</returns>
        public IDictionary<string, TableInformation> LoadImportSchema()
        {
            // Needs a connection; calling before OpenConnection or InitializeFrom throws
            // InvalidOperationException.
            if (DataConnection == null) throw new InvalidOperationException();

            OnUserMessage("Frage Tabellennamen in der Import-Verbindung ab", UserMessageSeverity.Info);
            Recordset rs = null;
            try
            {
                // The restriction array limits the schema rowset to the dbo schema; the null
                // entries leave catalog, table name and table type unrestricted.
                rs = DataConnection.OpenSchema(SchemaEnum.adSchemaTables, new object[] { null, "dbo", null, null });
                var dictImportSchema = new Dictionary<string, TableInformation>();
                // A dbo schema without tables or views is treated as an error rather than as an
                // empty result.
                if (!IsOpenAndNotEof(rs)) throw new InvalidOperationException();
                // GetRows puts fields in the first dimension and rows in the second, in the
                // requested order, so [0, i] is TABLE_TYPE and [1, i] is TABLE_NAME for row i.
                object[,] aryImportTables = GetAllRows(rs, new[] {"TABLE_TYPE", "TABLE_NAME"});
                rs.Close();
                rs = null;

                int x = aryImportTables.GetLowerBound(1);
                int x2 = aryImportTables.GetUpperBound(1);
                for (int i = x; i <= x2; i++)
                {
                    var tableName = aryImportTables[1, i].ToString();
                    var sTableType = aryImportTables[0, i].ToString();
                    // LoadImportTable returns null for system tables, which are left out of the
                    // dictionary.
                    TableInformation tableInfo = LoadImportTable(tableName, sTableType);
                    if (tableInfo != null)
                    {
                        // Replace existing table info, because it may have been placed by __Org_Documents"
                        if (dictImportSchema.ContainsKey(tableName))
                        {
                            dictImportSchema[tableName] = tableInfo;
                        }
                        else
                        {
                            dictImportSchema.Add(tableName, tableInfo);
                        }
                    }
                }
                return dictImportSchema;
            }
            finally
            {
                SafeClose(rs);
            }
        }

        /// <summary>
        ///     Return NOT FOR REPLICATION only when appropriate
        /// </summary>
        /// <returns></returns>
        public string NotForReplicationString()
        {
            // Azure gets an empty string, so callers can insert the result into CHECK text
            // unconditionally.
            if (!IsSqlAzure) return "NOT FOR REPLICATION";
            return "";
        }

        /// <summary>
        ///     Open export connection from connection string
        /// </summary>
        public void OpenConnection(string connectionString = null, bool ignoreDatabaseName = false)
        {
            // A non-empty argument replaces the stored ConnectionString; otherwise the string from
            // an earlier call or from ReOpenExportConnection is reused.
            if (!string.IsNullOrEmpty(connectionString))
            {
                ConnectionString = connectionString;
            }
            var builder = new SqlConnectionStringBuilder(ConnectionString);
            // When the catalog entry yields a value, DatabaseName takes it; otherwise the current
            // DatabaseName is written into the builder.
            if (builder.ContainsKey(InitialCatalogTag))
            {
                if (builder[InitialCatalogTag] != null)
                {
                    DatabaseName = builder[InitialCatalogTag].ToString();
                }
                else
                {
                    builder[InitialCatalogTag] = this.DatabaseName;
                }
            }
            // ConnectionString is saved before the catalog may be removed below, so it keeps the
            // database name for later ReOpenExportConnection calls even when this connection opens
            // without it.
            ConnectionString = builder.ConnectionString;

            if (ignoreDatabaseName && builder.ContainsKey(InitialCatalogTag))
            {
                builder.Remove(InitialCatalogTag);
            }
            var connectionString2 = GetOleDbConnectionString(builder.ToString());
            // Temporary field numbering restarts with each newly opened connection.
            _countTempFields = 0;

            // CommandTimeout 0 removes the ADO time limit for every command sent on this
            // connection.
            DataConnection = new ADODB.Connection();
            DataConnection.Open(connectionString2);
            DataConnection.CommandTimeout = 0;
        }

        /// <summary>
        ///     Open document table
        /// </summary>
        public void OpenDocumentTable()
        {
            // The DocumentController getter builds the controller on first use, so opening the
            // table also wires up its messages.
            _logger.Debug("Dokument-Tabelle wird geöffnet.");
            DocumentController.OpenDocumentTable();
        }
        /// <summary>
        ///     Entferne Markierungsinformationen für Datensätze, die nicht mehr existieren.
        /// </summary>
        public void RemoveDeletedRecordsFromUserMarks(TableInformation tableInfo)
        {
            OnUserMessage("Entferne Markierungsinformation für gelöschte Datensätze", UserMessageSeverity.Info);
            // Deletes marks under this table's cookies whose RecordNo no longer appears as
            // __Org_RecordNo in the table; marks of other tables are not touched.
            string deleteStmt = B("__Org_UserMarks2") + @"
WHERE " + B("Cookie") + @" IN (
SELECT " + B("Cookie") + @"
FROM " + B("__Org_UserMarkIndex") + @"
WHERE " + B("TableOid") + " = '" + EscapeLiteral(tableInfo.Oid) + @"'
)
AND " + B("RecordNo") + @" NOT IN (
SELECT " + B("__Org_RecordNo") + @"
FROM " + B(tableInfo.Name) + @"
)
";

            ExecuteCommand(@"DELETE " + deleteStmt);
        }

        /// <summary>
        ///     Remove references to non existing tenants from field tenants storage of the specified table
        /// </summary>
        /// <param name="tableInfo">Information about the table whose tenant assignments are to be corrected</param>
        /// <param name="cookieMask">The cookie mask for the braraVio tenants</param>
        /// <param name="tenantMask">The braraVio tenant mask for the braraVio tenants</param>
        public void RemoveDroppedTenantsForTableFieldTenantsStorage(TableInformation tableInfo, int cookieMask, int tenantMask)
        {
            OnUserMessage("Lösche Zuordnungen zu nicht mehr existierenden Mandanten", UserMessageSeverity.Info);

            // tenantCol is the table's own __Org_Tenants column, read and written with bitwise
            // arithmetic.
            string tenantCol = F(tableInfo.Name, "__Org_Tenants");
            // Worked example with cookieMask 6 and tenantMask 1: a value 13 gives 13 & 6 = 4 and
            // is updated to 4; a value 9 gives 9 & 6 = 0 and falls back to 1; a value 4 stays 4,
            // so the WHERE clause skips that row and only changed rows are written.
            string updateLeftExpStr = "(" + tenantCol + $" & {cookieMask})";
            string updateRightExpStr = $"CASE WHEN {updateLeftExpStr} = 0 THEN {tenantMask} ELSE {updateLeftExpStr} END";

            string updateQueryStr = B(tableInfo.Name) + @"
SET " + tenantCol + " = " + updateRightExpStr + @"
WHERE " + tenantCol + @" <> " + updateRightExpStr + @"
";

            ExecuteCommand(@"UPDATE " + updateQueryStr, OrgSqlExecuteOptionsEnum.Normal);
        }

        /// <summary>
        ///     Entfernt Mandanteninformationen in der internen Mandanten-Verlinkungs-Tabelle für Datensätze, die nicht mehr existieren.
        /// </summary>
        public void RemoveTenantLinkForDeletedRecords(TableInformation tableInfo)
        {
            OnUserMessage("Entferne Mandanteninformation für gelöschte Datensätze", UserMessageSeverity.Info);
            // Same pattern as RemoveDeletedRecordsFromUserMarks, applied to tenant links: rows
            // under this table's cookies whose RecordNo no longer exists in the table are removed.
            string deleteStmt = B("__Org_Tenants") + @"
WHERE " + B("Cookie") + @" IN (
SELECT " + B("Cookie") + @"
FROM " + B("__Org_TenantIndex") + @"
WHERE " + B("TableOid") + " = '" + EscapeLiteral(tableInfo.Oid) + @"'
)
AND " + B("RecordNo") + @" NOT IN (
SELECT " + B("__Org_RecordNo") + @"
FROM " + B(tableInfo.Name) + @"
)
";
            ExecuteCommand(@"DELETE " + deleteStmt);
        }

        /// <summary>
        ///     Rename a table in the import connection to not overwrite it on import
        /// </summary>
        /// <param name="tableInfoDictionary">Dictionary of existing tables</param>
        /// <param name="tableInfo">Retrieved import table information</param>
        public void RenameImportTable(IDictionary<string, TableInformation> tableInfoDictionary, TableInformation tableInfo)
        {
            // Only a table that exists in an in-place export is renamed; otherwise SourceTableName
            // stays as it is.
            if (!tableInfo.ImportTableExists) return;
            if (IsOptionNotSet(ExportOptionsInternal.ExportInplace)) return;

            // Underscores are appended until the name is no key of tableInfoDictionary, so Orders
            // with Orders_ already taken becomes Orders__; at least one underscore is always
            // added.
            do
            {
                tableInfo.SourceTableName = tableInfo.SourceTableName + "_";
            } while (tableInfoDictionary.ContainsKey(tableInfo.SourceTableName));

            OnUserMessage(string.Format(Resources.Text_RenamingTable, tableInfo.Name, tableInfo.SourceTableName), UserMessageSeverity.Info);
            // sp_rename then moves the database table to that name, with both names escaped for
            // the quoted literals.
            ExecuteCommand("sp_rename '" + EscapeLiteral(tableInfo.Name) + "', '" + EscapeLiteral(tableInfo.SourceTableName) + "'");
        }

        /// <summary>
        ///     Close current and open new export connection
        /// </summary>
        public void ReOpenExportConnection()
        {
            // Closes the current connection, points the stored connection string at DatabaseName
            // and reopens, so later commands run inside the export database; CreateSqlDb calls it
            // right after CREATE DATABASE.
            OnUserMessage("Export-Verbindung zur master-Datenbank wird geschlossen.", UserMessageSeverity.Info);
            CloseConnection();
            var builder = new SqlConnectionStringBuilder(ConnectionString);
            // With or without an existing catalog entry, the string ends up naming DatabaseName.
            if (builder.ContainsKey(InitialCatalogTag))
            {
                builder[InitialCatalogTag] = this.DatabaseName;
            }
            else
            {
                builder.Add(InitialCatalogTag, this.DatabaseName);
            }
            ConnectionString = builder.ConnectionString;

            // OpenConnection is called without arguments, so it reuses the ConnectionString saved
            // just above.
            OpenConnection();
        }

        /// <summary>
        ///     Return ROWGUIDCOL only when appropriate
        /// </summary>
        /// <returns></returns>
        public string RowGuidCol()
        {
            // On Azure the ROWGUIDCOL marker is left out of column definitions such as the DocOid
            // key in CreateDocumentsTable.
            if (!IsSqlAzure) return "ROWGUIDCOL";
            return string.Empty;
        }

        /// <summary>
        ///     Check whether the connection string is valid and the database could be opened
        /// </summary>
        /// <param name="connectionString">The connection string to the database</param>
        /// <param name="ignoreTableName">Ignore the database name</param>
        /// <returns><code>true</code> if connection could be established, <code>false</code> otherwise</returns>
        public bool TestConnection(string connectionString, bool ignoreTableName)
        {
            // Returns true only if a separate ADODB connection opens and closes without error; any
            // exception, including one for a malformed string, yields false. DataConnection is not
            // touched, but DatabaseName can take the catalog value when ignoreTableName is false.
            try
            {
                var builder = new SqlConnectionStringBuilder(connectionString);
                if (ignoreTableName)
                {
                    if (builder.ContainsKey(InitialCatalogTag))
                    {
                        // null the catalog
                        builder[InitialCatalogTag] = null;
                    }
                }
                else
                {
                    if (builder.ContainsKey(InitialCatalogTag))
                    {
                        if (builder[InitialCatalogTag] != null)
                        {
                            DatabaseName = builder[InitialCatalogTag].ToString();
                        }
                        else
                        {
                            builder[InitialCatalogTag] = this.DatabaseName;
                        }
                    }
                }
                // A throwaway connection: it is closed right after opening, so only the open
                // decides the result.
                var conn = new ADODB.Connection();
                conn.CommandTimeout = 0;
                conn.Open(connectionString);
                conn.Close();

                return true;
            }
            catch
            {
                // ignore errors
            }

            return false;
        }

        /// <summary>
        /// Runs the passes from TRANSFORMATION_CYCLE_FIRST through TRANSFORMATION_CYCLE_SECOND;
        /// within each pass new columns are added, filled from old ones, indexes on dropped columns
        /// removed, the columns dropped and remaining ones renamed.
        /// </summary>
        public void TransformSqlFields(TableInformation tableInfo)
        {
            for (TableInformation.TransformationCycleEnum pass = TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_FIRST;
                pass <= TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_SECOND;
                pass += 1)
            {
                // Copying needs the added columns, and column drops need their indexes gone first,
                // because SQL Server refuses to drop a column an index depends on.
                AddSqlFields(tableInfo, pass);
                CopySqlFields(tableInfo, pass);
                DropSqlFieldIndexes(tableInfo, pass);
                DropSqlFields(tableInfo, pass);
                RenameSqlFields(tableInfo, pass);
                // Defaults are added once, after the first pass, from
                // ExistingFieldDefaultsDictionary.
                if (pass == TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_FIRST)
                    AddSqlDefaults(tableInfo);
            }
        }

        #region Core Methods
        /// <summary>
        ///     Dispose SQL connections
        /// </summary>
        /// <param name="disposing">Whether managed resources should be disposed</param>
        protected override void Dispose(bool disposing)
        {
            // The base class disposes first; the flag then makes repeated calls do nothing further
            // here.
            base.Dispose(disposing);
            if (_isDisposed) return;

            // Only managed disposal closes the document recordset and the connection; otherwise
            // just the flag is set.
            if (disposing)
            {
                if (_documentController != null && _documentController.Recordset != null)
                {
                    SafeClose(_documentController.Recordset);
                }

                if (DataConnection != null)
                {
                    // DataConnection is closed and its COM object released.
                    DataConnection.Close();
                    DataConnection.ReleaseIfComObject();
                }
            }
            _isDisposed = true;
        }
        #endregion

        /// <summary>
        ///     Add SQL fields
        /// </summary>
        /// <param name="tableInfo">Table whose fields are to be added</param>
        /// <param name="pass">Passe during transformation execution</param>
        void AddSqlFields(TableInformation tableInfo, TableInformation.TransformationCycleEnum pass)
        {
            // Nothing is sent when the pass has no fields to add; otherwise all of them go into
            // one ALTER TABLE ... ADD built from that pass's field types.
            if (!tableInfo.AddFieldTypesDictionary(pass).Any()) return;

            _logger.Info("Füge neue Felder zur Tabelle " + tableInfo.DisplayName + " hinzu (Pass " + pass + ").");
            string sFieldDefinition = JoinFieldDefinitionStringFromDictFieldTypes(tableInfo, pass);
            ExecuteCommand(@"ALTER TABLE dbo." + B(tableInfo.Name) + @" ADD " + sFieldDefinition, OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
        }

        /// <summary>
        ///     Copy fields from one table to another
        /// </summary>
        /// <param name="tableInfo">Table whose fields are to be copied</param>
        /// <param name="pass">Passe during transformation execution</param>
        void CopySqlFields(TableInformation tableInfo, TableInformation.TransformationCycleEnum pass)
        {
            // AddFieldDefaultsDictionary maps each added field to the expression that fills it in
            // this pass.
            IDictionary<string, string> fieldDefaultsDictionary = tableInfo.AddFieldDefaultsDictionary(pass);
            if (!fieldDefaultsDictionary.Any()) return;

            _logger.Info("Fülle neue Felder in Tabelle " + tableInfo.DisplayName + " (Pass " + pass + ").");
            // Worked example: entries NewQty → OldQty * 1 and NewName → OldName build 'NewQty =
            // OldQty * 1, NewName = OldName', with each target name passed through B.
            string sCopyList = "";
            foreach (string sAddedFieldName in fieldDefaultsDictionary.Keys)
            {
                if (sCopyList.Length > 0) sCopyList += ", ";
                sCopyList = sCopyList + B(sAddedFieldName) + " = " + fieldDefaultsDictionary[sAddedFieldName];
            }

            // No WHERE clause: every row of the table is updated in one statement.
            ExecuteCommand(@"UPDATE dbo." + B(tableInfo.Name) + @" SET " + sCopyList, OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
        }

        /// <summary>
        ///     Create or update the braraVio base table for file documents
        /// </summary>
        void CreateDocumentsTable()
        {
            // A new table is created when the export is fresh or the source has no
            // __Org_Documents; otherwise the existing column types are checked and altered.
            if (IsOptionNotSet(ExportOptionsInternal.ExportInplace) || !Runner.SourceOrgDbController.TableInfoDictionary.ContainsKey("__Org_Documents"))
            {
                OnUserMessage("Interne Tabelle für die Dokumentablage (__Org_Documents) wird erzeugt.", UserMessageSeverity.Info);
                // DocOid defaults to newsequentialid(), carries ROWGUIDCOL except on Azure, and is
                // the primary key.
                ExecuteCommand(@"CREATE TABLE dbo." + B("__Org_Documents") + @" ( " + B("DocOid") + " uniqueidentifier DEFAULT newsequentialid() " + RowGuidCol() + @" PRIMARY KEY, " +
                    B("DocHeader") + @" varbinary(100), " + B("DocData") + @" varbinary(max), " + B("DocLink") + @" nvarchar(max))", OrgSqlExecuteOptionsEnum.Normal);
            }
            else
            {
                OnUserMessage("Interne Tabelle für die Dokumentablage (__Org_Documents) wird geprüft.", UserMessageSeverity.Info);
                Recordset rs = ExecuteCommandWithRecordset(@"sp_columns '__Org_Documents', @column_name = 'DocData'",
                    OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
                // When DocData's SS_DATA_TYPE from sp_columns is not 37, the column is altered to
                // varbinary(max); DocLink below is altered to nvarchar(max) when its value is not
                // 39.
                if (Convert.ToInt32(rs.Fields["SS_DATA_TYPE"].Value) != 37)
                    ExecuteCommand(@"ALTER TABLE dbo." + B("__Org_Documents") + @" ALTER COLUMN " + B("DocData") + @" varbinary(max)");
                rs.Close();
                Recordset rs2 = ExecuteCommandWithRecordset(@"sp_columns '__Org_Documents', @column_name = 'DocLink'",
                    OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
                if (Convert.ToInt32(rs2.Fields["SS_DATA_TYPE"].Value) != 39)
                    ExecuteCommand(@"ALTER TABLE dbo." + B("__Org_Documents") + @" ALTER COLUMN " + B("DocLink") + @" nvarchar(max)");
                rs2.Close();
                Recordset rs3 = ExecuteCommandWithRecordset(@"sp_columns '__Org_Documents', @column_name = 'DocText'",
                    OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
                // DocText is optional, so its type is only checked when sp_columns returns a row
                // for it.
                if (!rs3.EOF)
                {
                    if (Convert.ToInt32(rs3.Fields["SS_DATA_TYPE"].Value) != 39)
                        ExecuteCommand(@"ALTER TABLE dbo." + B("__Org_Documents") + @" ALTER COLUMN " + B("DocText") + @" nvarchar(max)");
                    rs3.Close();
                }
            }
            // Auto statistics kill the performance of ATTACHEDDOCUMENT
            OnUserMessage("Automatische Aktualisierungen der Statistiken werden für die interne Tabelle für die Dokumentablage (__Org_Documents) abgeschaltet.",
                UserMessageSeverity.Info);
            // Runs after both branches, so statistics updates are switched off on every export,
            // fresh or in place.
            ExecuteCommand(@"EXEC sp_autostats '__Org_Documents', 'OFF'");
        }

        /// <summary>
        ///     Create or drop the DocExtension or DocText-fields depending whether
        ///     the necessary license is present at license server
        /// </summary>
        /// <param name="columnName">Name of the column</param>
        /// <param name="columnType">Type of the column</param>
        /// <param name="isCreate">Determines wether column should be created or deleted</param>
        void CreateOrDropDocumentColumn(string columnName, string columnType, bool isCreate)
        {
            // sp_columns returns a row only when the column exists on __Org_Documents, so EOF
            // decides existence.
            Recordset rs = ExecuteCommandWithRecordset("sp_columns '__Org_Documents', @column_name = '" + columnName + "'",
                OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
            bool bColumnExists = !rs.EOF;
            rs.Close();
            // With isCreate true the column is added only when missing, so repeated calls leave an
            // existing column as it is.
            if (isCreate)
            {
                if (bColumnExists)
                    return;
                OnUserMessage("Lege Feld " + columnName + " in interner Tabelle __Org_Documents an", UserMessageSeverity.Info);
                ExecuteCommand("ALTER TABLE __Org_Documents ADD " + columnName + " " + columnType);
            }
        }

        /// <summary>
        ///     Create or update the braraVio base tables for user marks
        /// </summary>
        void CreateUserMarksTable()
        {
            // Each internal table is created when the export is fresh or the source lacks it; an
            // in-place export that already has the table keeps it.
            if (IsOptionNotSet(ExportOptionsInternal.ExportInplace) || !Runner.SourceOrgDbController.TableInfoDictionary.ContainsKey("__Org_UserMarkIndex"))
            {
                OnUserMessage("Interne Benutzermarkierungs-Index-Tabelle (__Org_UserMarkIndex) wird erzeugt.", UserMessageSeverity.Info);
                // Cookie is an IDENTITY, so each (UserOid, TableOid) pair gets a server-assigned
                // number; the unique clustered index rejects a second entry for the same pair.
                ExecuteCommand(@"CREATE TABLE dbo." + B("__Org_UserMarkIndex") + @" (" + B("TableOid") + " uniqueidentifier, " + B("UserOid") + @" uniqueidentifier, " + B("Cookie") + @" int IDENTITY)");
                ExecuteCommand(@"CREATE UNIQUE CLUSTERED INDEX PK_UserMarkIndex_Table ON __Org_UserMarkIndex (UserOid, TableOid)");
            }
            if (IsOptionNotSet(ExportOptionsInternal.ExportInplace) || !Runner.SourceOrgDbController.TableInfoDictionary.ContainsKey("__Org_UserMarks2"))
            {
                OnUserMessage("Interne Benutzermarkierungs-Tabelle (__Org_UserMarks2) wird erzeugt.", UserMessageSeverity.Info);
                // One row per marked record under its index cookie; the clustered index on
                // (Cookie, RecordNo) and the extra RecordNo index cover lookups by cookie and by
                // record.
                ExecuteCommand(@"CREATE TABLE dbo." + B("__Org_UserMarks2") + @" (" + B("Cookie") + " int, " + B("RecordNo") + " int)");
                ExecuteCommand(@"CREATE CLUSTERED INDEX Cookie ON __Org_UserMarks2 (Cookie, RecordNo)");
                ExecuteCommand(@"CREATE INDEX RecordNo ON __Org_UserMarks2 (RecordNo)");
            }
        }

        /// <summary>
        ///     Create or update the braraVio database information table
        /// </summary>
        /// <param name="orgDbServerVersion">The braraVio server version</param>
        /// <param name="replicaId">The replica Id</param>
        void CreateDbPropsTable(string orgDbServerVersion, string replicaId)
        {
            // Name is the primary key, so each property has a single row.
            if (IsOptionNotSet(ExportOptionsInternal.ExportInplace) || !Runner.SourceOrgDbController.TableInfoDictionary.ContainsKey("__Org_DbProps"))
            {
                OnUserMessage("Interne Datenbank-Eigenschafts-Tabelle (__Org_DbProps) wird erzeugt.", UserMessageSeverity.Info);
                ExecuteCommand("CREATE TABLE dbo." + B("__Org_DbProps") + " (" + B("Name") + " nvarchar(32) PRIMARY KEY, " + B("Value") + " nvarchar(2048))");
            }
            // Version number of converter
            ExecuteCommand(GetSetDbPropQuery("ServerVersion", orgDbServerVersion));
            // Both properties are written on every call, fresh or in place, using the statement
            // text from GetSetDbPropQuery.
            ExecuteCommand(GetSetDbPropQuery("ReplicaID", replicaId));
        }

        /// <summary>
        ///     Create or update the braraVio base tables for mandators
        /// </summary>
        void CreateTenantsTable()
        {
            // Tenant tables are only set up when LinkedTableTenantsStorage is set.
            if (IsOptionNotSet(ExportOptionsInternal.LinkedTableTenantsStorage)) return;

            if (IsOptionNotSet(ExportOptionsInternal.ExportInplace) || !Runner.SourceOrgDbController.TableInfoDictionary.ContainsKey("__Org_TenantIndex"))
            {
                OnUserMessage("Interne Mandanten-Index-Tabelle (__Org_TenantIndex) wird erzeugt.", UserMessageSeverity.Info);
                // Same layout as __Org_UserMarkIndex: an IDENTITY cookie per (TenantOid, TableOid)
                // pair, kept unique by the clustered index; __Org_Tenants rows refer to the pair
                // through this cookie.
                ExecuteCommand(@"CREATE TABLE dbo." + B("__Org_TenantIndex") + @" (" + B("TableOid") + " uniqueidentifier, " + B("TenantOid") + @" uniqueidentifier, " + B("Cookie") + @" int IDENTITY)");
                ExecuteCommand(@"CREATE UNIQUE CLUSTERED INDEX PK_TenantIndex_Table ON __Org_TenantIndex (TenantOid, TableOid)");
            }
            if (IsOptionNotSet(ExportOptionsInternal.ExportInplace) || !Runner.SourceOrgDbController.TableInfoDictionary.ContainsKey("__Org_Tenants"))
            {
                OnUserMessage("Interne Mandanten-Tabelle (__Org_Tenants) wird erzeugt.", UserMessageSeverity.Info);
                ExecuteCommand(@"CREATE TABLE dbo." + B("__Org_Tenants") + @" (" + B("Cookie") + " int, " + B("RecordNo") + " int)");
                ExecuteCommand(@"CREATE CLUSTERED INDEX Cookie ON __Org_Tenants (Cookie, RecordNo)");
                ExecuteCommand(@"CREATE INDEX RecordNo ON __Org_Tenants (RecordNo)");
            }
        }

        /// <summary>
        ///     Create the table __Org_Sessions
        /// </summary>
        void CreateSessionsTable()
        {
            // Called only for a fresh database in CreateSqlDb, after the reconnect; SessionRowNo
            // is an IDENTITY primary key.
            OnUserMessage("Interne Sessions-Tabelle (__Org_Sessions) wird erzeugt.", UserMessageSeverity.Info);
            ExecuteCommand(
                @"CREATE TABLE dbo." + B("__Org_Sessions") + @" (" + B("SessionRowNo") + " int IDENTITY PRIMARY KEY, " + B("SessionOid") + @" uniqueidentifier, " + B("LoginTime") + " datetime, " + B("AdminRights") + @" int, " +
                B("UserOid") + " uniqueidentifier, " + B("UserName") + " nvarchar(32), " + B("DbFileName") + " nvarchar(4000), " + B("DbFileSessionId") + @" int, " + B("SPID") + " int)");
        }
        /// <summary>
        ///     Create braraVio SQL helper functions
        /// </summary>
        void CreateCoreHelperFunctions()
        {
            OnUserMessage("Hilfs-Funktionen werden angelegt.", UserMessageSeverity.Info);
            // The script yields one CREATE FUNCTION text per entry, each handled on its own.
            string[] helperFunctionScript = GetCoreHelperFunctionScript();

            for (var i = 0; i <= helperFunctionScript.Length - 1; i++)
            {
                string sFunctionDef = helperFunctionScript[i];
                // The name is cut from the header: for 'CREATE FUNCTION dbo.MyFunc(@x int) ...'
                // the part before '(' is split on spaces, word 2 is 'dbo.MyFunc', and the text
                // after the dot is 'MyFunc'. Each entry must start with this pattern, single
                // spaces and a schema prefix, or the indexing throws.
                var functionName = Convert.ToString(sFunctionDef.Split('(')[0].Split(' ')[2].Split('.')[1]);
                // sysobjects is searched for scalar (FN), inline (IF) and table-valued (TF)
                // functions of that name; the query returns 1 or 0 in a single cell.
                Recordset funcExistenceResult = ExecuteCommandWithRecordset(@"SELECT CASE WHEN EXISTS (SELECT * FROM sysobjects WHERE name = N'" + functionName + @"' AND xtype IN (N'FN', N'IF', N'TF'))
THEN 1 ELSE 0 END", OrgSqlExecuteOptionsEnum.CantIgnoreErrors);

                object[,] rows = GetAllRows(funcExistenceResult);
                funcExistenceResult.Close();
                funcExistenceResult.ReleaseIfComObject();
                // A missing function is created from the script; an existing one is never
                // replaced.
                if (Convert.ToInt32(rows[0, 0]) == 0) // Missing yet
                {
                    ExecuteCommand(sFunctionDef);
                }
                else // Present: Compare source code
                {
                    // For an existing function both texts go through NormalizeSqlQuery, the stored
                    // one read via sp_helptext, and a difference only produces a warning message.
                    if (NormalizeSqlQuery(sFunctionDef) != NormalizeSqlQuery(GetSourceCode(functionName)))
                    {
                        OnUserMessage(
                            "Warnung: Der Quellcode der Funktion '" + functionName +
                            "' unterscheidet sich vom definierten Standardquellcode. Bitte kontaktieren Sie Ihren Datenbankadministrator oder den braraVio-Support.",
                            UserMessageSeverity.Info);
                    }
                }
            }
        }

        /// <summary>
        /// Forwards document controller messages unchanged; the DocumentController getter
        /// subscribes it and the setter unsubscribes it.
        /// </summary>
        private void DocumentControllerOnUserMessage(object o, UserMessageEventArgs args)
        {
            OnUserMessage(args.Message, args.Severity);
        }

        /// <summary>
        ///     Drop SQL fields indexes
        /// </summary>
        /// <param name="tableInfo">Table whose index fields are to be dropped</param>
        /// <param name="pass">Passe during transformation execution</param>
        [SuppressMessage("Microsoft.Design", "CA1031")]
        void DropSqlFieldIndexes(TableInformation tableInfo, TableInformation.TransformationCycleEnum pass)
        {
            try
            {
                // GetDropFieldsDictionary lists the fields removed in this pass; their indexes
                // have to go before the columns.
                IDictionary<string, string> namesToDropDictionary = tableInfo.GetDropFieldsDictionary(pass);
                if (!namesToDropDictionary.Any()) return;

                string sDropList = "";
                foreach (string nameToDrop in namesToDropDictionary.Keys)
                {
                    // For each dropped field, the first index whose stored declaration ends with
                    // the single-field declaration from IndexController.GetIndexDeclS is scheduled
                    // for dropping.
                    foreach (string key in tableInfo.IndexesDictionary.Keys)
                    {
                        string sIndexDef = tableInfo.IndexesDictionary[key];
                        string sNewStuff = IndexController.GetIndexDeclS("", key, tableInfo.Name, nameToDrop);
                        if (sIndexDef.EndsWith(sNewStuff))
                        {
                            if (sDropList.Length > 0) sDropList += ", ";
                            sDropList = sDropList + B(tableInfo.Name) + "." + B(key);
                            // The index is removed from IndexesDictionary inside the foreach over
                            // its keys; the break leaves the loop right after, so enumeration does
                            // not continue over the changed dictionary and at most one index per
                            // field is dropped.
                            tableInfo.IndexesDictionary.Remove(key);
                            break;
                        }
                    }
                }

                if (sDropList.Length <= 0) return;
                OnUserMessage("Lösche Indizes zu überflüssigen Feldern in Tabelle " + tableInfo.DisplayName + " (Pass " + pass + ").",
                    UserMessageSeverity.Info);
                // All matching indexes go into one DROP INDEX with table.index names; errors
                // anywhere are reported as messages, so TransformSqlFields carries on to
                // DropSqlFields.
                ExecuteCommand("DROP INDEX " + sDropList, OrgSqlExecuteOptionsEnum.Replicate);
            }
            catch (Error ex)
            {
                OnUserMessage(ex.Message, UserMessageSeverity.Error);
            }
        }

        /// <summary>
        ///     Drop braraVio fields
        /// </summary>
        /// <param name="tableInfo">Table whose fields are to be dropped</param>
        /// <param name="pass">Passe during transformation execution</param>
        void DropSqlFields(TableInformation tableInfo, TableInformation.TransformationCycleEnum pass)
        {
            IDictionary<string, string> dropFieldsDictionary = tableInfo.GetDropFieldsDictionary(pass);
            if (dropFieldsDictionary.Count == 0) return;
            _logger.Info("Lösche überflüssige Felder in Tabelle " + tableInfo.DisplayName + " (Pass " + pass + ").");

            // Columns are dropped one by one through sp_repldropcolumn only when merge
            // publications were found and the server version is below Version2K5; otherwise one
            // ALTER TABLE ... DROP COLUMN removes all of them.
            var bDropSqlFieldsOneByOne = IsReplication && CompareSqlServerVersion(SqlMajorVersion, SqlServerVersion.Version2K5) < 0;

            if (bDropSqlFieldsOneByOne == false)
            {
                // SQL-Server 2005 or later, or no publications present
                string sDropList = "";
                foreach (string nameToDrop in dropFieldsDictionary.Keys)
                {
                    if (sDropList.Length > 0) sDropList += ", ";
                    sDropList += B(nameToDrop);
                }
                ExecuteCommand(@"ALTER TABLE dbo." + B(tableInfo.Name) + @" DROP COLUMN " + sDropList);
            }
            else
            {
                // SQL-Server 2000 with publication
                foreach (string nameToDrop in dropFieldsDictionary.Keys)
                {
                    ExecuteCommand(@"EXECUTE sp_repldropcolumn '" + EscapeLiteral(B(tableInfo.Name)) + @"', '" + EscapeLiteral(nameToDrop) + @"'", OrgSqlExecuteOptionsEnum.Normal);
                }
            }
        }
        /// <summary>
        ///     Get all rows of recordset
        /// </summary>
        /// <param name="pRecordset">SQL recordset</param>
        /// <param name="pFields">Fieldnames to get. Retrieves only the numerical values if null</param>
        /// <returns>Two-dimensional array of data</returns>
        static object[,] GetAllRows(Recordset pRecordset, string[] pFields = default)
        {
            // Without field names GetRows returns every field in recordset order, so callers index
            // columns by position; with names, the first dimension follows pFields. Rows sit in
            // the second dimension, all remaining rows (-1) from the current position.
            if (pFields == null) return (object[,]) pRecordset.GetRows();
            return (object[,])pRecordset.GetRows(-1, Type.Missing, Array.ConvertAll(pFields, x => (object)x));
        }

        /// <summary>
        ///     Get cookie for specified table and tenant
        /// </summary>
        /// <param name="tableOid">TableOid to search</param>
        /// <param name="tenantName">Tenant name to search</param>
        /// <param name="tenantOid">TenantOid to search</param>
        /// <returns>Cookie number</returns>
// ReSharper disable once SuggestBaseTypeForParameter
        int GetCookieForTenant(string tableOid, string tenantName, string tenantOid)
        {
            // The tenant name only appears in the message; the lookup uses tenantOid and tableOid
            // and reads Fields[0] of the first row, so an index entry for the pair has to exist.
            OnUserMessage("Frage Cookie-Wert für Mandant " + B(tenantName) + " ab.", UserMessageSeverity.Info);
            Recordset recordSet = ExecuteCommandWithRecordset(@"SELECT " + B("Cookie") + @"
FROM " + B("__Org_TenantIndex") + @"
WHERE " + B("TenantOid") + " = '" + EscapeLiteral(tenantOid) + @"'
AND " + B("TableOid") + " = '" + EscapeLiteral(tableOid) + @"'
", OrgSqlExecuteOptionsEnum.CantIgnoreErrors);

            var result = Convert.ToInt32(recordSet.Fields[0].Value);
            SafeClose(recordSet);
            return result;
        }

        /// <summary>
        /// connection defaults to DataConnection; sp_helptext returns the source over several rows,
        /// and they are concatenated in row order without separators, so rows 'CREATE FUNCTION f()'
        /// and ' RETURNS int' give one string.
        /// </summary>
        string GetSourceCode(string name, Connection connection = null)
        {
            if (connection == null)
            {
                connection = DataConnection;
            }
            Recordset rs = ExecuteCommandWithRecordset(connection, "sp_helptext '" + EscapeLiteral(name) + "'", OrgSqlExecuteOptionsEnum.CantIgnoreErrors);

            object[,] rows = GetAllRows(rs);
            rs.Close();

            int minIndex = rows.GetLowerBound(1);
            int maxIndex = rows.GetUpperBound(1);

            var sourceCode = string.Empty;
            for (int i = minIndex; i <= maxIndex; i++)
            {
                sourceCode += rows[0, i];
            }

            return sourceCode;
        }

        /// <summary>
        ///     Get maximum permitted size for Azure MAXSIZE parameter
        /// </summary>
        /// <returns>Allowed size in GB</returns>
// ReSharper disable once SuggestBaseTypeForParameter
        int GetAzureMaxSize(string sourceOrgDbPath)
        {
            OnUserMessage("Frage Größe der braraVio-Datenbank ab.", UserMessageSeverity.Info);
            // FileInfo.Length is the source database file size in bytes and throws if the file
            // does not exist.
            var size = new FileInfo(sourceOrgDbPath).Length;

            if (size < 0)
            {
                OnUserMessage("Fehler bei der Abfrage der Dateigröße.", UserMessageSeverity.Info);
                throw new OperationCanceledException();
            }

            OnUserMessage($"Dateigröße: {size:n0} Bytes", UserMessageSeverity.Info);

            // Whole gigabytes plus one: 3.5 GB (3,758,096,384 bytes) floors to 3 and becomes 4,
            // and exactly 1 GB becomes 2, so the result always lies above the file size.
            decimal newMaxSize = Math.Floor(Decimal.Divide(size, 1024 * 1024 * 1024)) + Decimal.One;

            OnUserMessage($"Dateigröße (aufgerundet): {newMaxSize:n} GB", UserMessageSeverity.Info);

            // The estimate is raised to the next allowed MAXSIZE step: 4 → 5, 12 → 20, 101 → 150;
            // anything above 150 cancels the export after a message.
            if (newMaxSize <= 1) return 1;
            if (newMaxSize <= 5) return 5;
            if (newMaxSize <= 10) return 10;
            if (newMaxSize <= 20) return 20;
            if (newMaxSize <= 30) return 30;
            if (newMaxSize <= 40) return 40;
            if (newMaxSize <= 50) return 50;
            if (newMaxSize <= 100) return 100;
            if (newMaxSize <= 150) return 150;
            OnUserMessage(Resources.Text_RequiredSqlDatabaseToBig, UserMessageSeverity.Info);
            throw new OperationCanceledException();
        }

        #region Helper Methods
        /// <summary>
        ///     Escape a value for use inside a quoted SQL string literal
        /// </summary>
        /// <param name="value">Value to escape</param>
        /// <returns>Value with doubled single quotes</returns>
        static string EscapeLiteral(string value)
        {
            // Doubles single quotes so a value can sit inside '...': O'Brien becomes O''Brien;
            // null stays null through ?. instead of throwing.
            return value?.Replace("'", "''");
        }

        /// <summary>
        ///     Retrieve core SQL helper procedures script from resources
        /// </summary>
        /// <returns>Array with procedures source code</returns>
        static string[] GetCoreHelperFunctionScript()
        {
            // The script is an embedded resource of this assembly; a missing resource and an empty
            // one both throw ArgumentException.
            const string str = "braraVio.SqlExport.Engine.Resources.SQLFUNCS.txt";
            Assembly executingAssembly = Assembly.GetExecutingAssembly();
            string readToEnd;

            using (Stream stream = executingAssembly.GetManifestResourceStream(str))
            {
                if (stream == null)
                {
                    throw new ArgumentException($"Failed loading resource '{str}'");
                }
                using (var reader = new StreamReader(stream))
                {
                    readToEnd = reader.ReadToEnd();
                }
            }

            if (string.IsNullOrEmpty(readToEnd))
            {
                throw new ArgumentException($"Resource '{str}' is invalid or contains no instructions");
            }

            // Entries are separated by $$$ followed by Environment.NewLine, so the resource's line
            // endings must match the platform; empty pieces are dropped, so 'A$$$\r\nB$$$\r\n'
            // with a \r\n NewLine yields A and B.
            return readToEnd.Split(new[] { "$$$" + Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
        }

        /// <summary>
        ///     Load SQL fields for specified table
        /// </summary>
        /// <param name="tableInfo">The <see cref="TableInformation" /> instance</param>
        void LoadImportFields(TableInformation tableInfo)
        {
// ReSharper disable once InconsistentNaming
            IDictionary<string, string> dictImportFields = new Dictionary<string, string>();
            OnUserMessage("Frage Feldnamen und -typen für Tabelle [" + tableInfo.Name + "] in der Import-Verbindung ab", UserMessageSeverity.Info);
// ReSharper disable once PossibleNullReferenceException
            Recordset rs = ExecuteCommandWithRecordset("sp_columns '" + tableInfo.Name.Replace("'", "''") + "'", OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
            // sp_columns gets the table name with its quotes doubled; with no rows the dictionary
            // stays empty.
            if (IsOpenAndNotEof(rs))
            {
                // Columns are requested by name, fixing the first dimension: 0 name, 1 type name,
                // 2 precision, 3 nullable flag, 4 SS_DATA_TYPE, which LoadImportFieldsFromArray
                // relies on.
                object[,] importFields = GetAllRows(rs, new[] {"COLUMN_NAME", "TYPE_NAME", "PRECISION", "NULLABLE", "SS_DATA_TYPE"});
                rs.Close();
                rs.ReleaseIfComObject();
                rs = null;
                LoadImportFieldsFromArray(tableInfo, importFields, dictImportFields);
            }
            SafeClose(rs);
            // FieldsDictionary is replaced even when empty, so earlier field data of the table is
            // discarded.
            tableInfo.FieldsDictionary = dictImportFields;
        }

        /// <summary>
        ///     Load import fields from arrays
        /// </summary>
        /// <param name="tableInfo">The <see cref="TableInformation" /> instance</param>
        /// <param name="importFields">Data array from SQL</param>
        /// <param name="dictImportFields">Hashtable whose key will be set to column name</param>
        static void LoadImportFieldsFromArray(
            TableInformation tableInfo, object[,] importFields, IDictionary<string, string> dictImportFields)
        {
            // Builds a type text per column; for tables that OrgDbController.IsOrgObject accepts
            // only the names are kept and the type stays empty.
            int x = importFields.GetLowerBound(1);
            int x2 = importFields.GetUpperBound(1);
            for (int i = x; i <= x2; i++)
            {
                object objTmp1 = importFields[0, i];
                var sColumnName = objTmp1.ToString();
                var sFieldType = "";
                if (!OrgDbController.IsOrgObject(tableInfo.Name))
                {
                    object objTmp2 = importFields[1, i];
                    sFieldType = (objTmp2).ToString();
                    if (sFieldType.EndsWith(" identity", StringComparison.OrdinalIgnoreCase))
                    {
                        // A TYPE_NAME such as 'int identity' is cut back to 'int'.
                        sFieldType = sFieldType.Substring(0, sFieldType.Length - " identity".Length);
                    }

                    // Two SS_DATA_TYPE codes override the type name: 35 becomes ntext, and 39
                    // becomes nvarchar with the reported precision, so precision 50 gives
                    // nvarchar(50); other codes keep TYPE_NAME.
                    switch (Convert.ToInt32(importFields[4, i]))
                    {
                            case 35:
                            sFieldType = "ntext";
                            break;
                            case 39:
                            int thePrecision = Convert.ToInt32(importFields[2, i]);
                            if (thePrecision >= 1073741823)
                            {
                                // If we have a variable length like NVARCHAR(MAX) SQL Server will report the very big number 1073741823 as 
                                // precision parameter. However when used as parameter in ALTER TABLE ALTER COLUMN NVARCHAR(1073741823)
                                // will be rejected for being out of range this number is also invalid as string length for NVARCHAR (that is max 4000).
                                // Therefore a conversion to types allowing up to 2147483647 characters is neccessary
                                sFieldType = "nvarchar(max)";
                            }
                            else
                            {
                                sFieldType = string.Format("nvarchar({0})", thePrecision);
                            }
                            break;
                    }

                    // NULLABLE 0 appends NOT NULL, so a non-nullable code-39 column with precision
                    // 50 reads 'nvarchar(50) NOT NULL'.
                    if (Convert.ToInt32(importFields[3, i]) == 0) sFieldType += " NOT NULL";
                }
                // Add throws on a repeated column name, so each name has to occur once in the
                // array.
                dictImportFields.Add(sColumnName, sFieldType);
            }
        }
        
        /// <summary>
        ///     Load SQL tables indexes from source database
        /// </summary>
        /// <param name="tableInfo">Table to load indexes for</param>
        void LoadImportIndexes(TableInformation tableInfo)
        {
// ReSharper disable once InconsistentNaming
            IDictionary<string, string> dictImportIndexes = new Dictionary<string, string>();
            OnUserMessage("Frage Indizes für Tabelle [" + tableInfo.Name + "] in der Import-Verbindung ab", UserMessageSeverity.Info);
// ReSharper disable once PossibleNullReferenceException
            Recordset rs = ExecuteCommandWithRecordset("sp_helpindex " + B(tableInfo.Name), OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
            // sp_helpindex rows are read with all fields in result order; an empty result only
            // reports that the table has no indexes.
            if (IsOpenAndNotEof(rs))
            {
                object[,] importIndexes = GetAllRows(rs);
                rs.Close();
                rs.ReleaseIfComObject();
                rs = null;
                LoadImportIndexesFromArray(tableInfo.Name, importIndexes, dictImportIndexes);
            }
            else
            {
                OnUserMessage("Keine Indizes für Tabelle [" + tableInfo.Name + "] in der Import-Verbindung gefunden.", UserMessageSeverity.Info);
            }
            SafeClose(rs);
            // IndexesDictionary is replaced here and later read by DropSqlFieldIndexes when fields
            // are dropped.
            tableInfo.IndexesDictionary = dictImportIndexes;
        }

        /// <summary>
        ///     Load SQL tables indexes from an array
        /// </summary>
        /// <param name="sTableName">Table to load indexes for</param>
        /// <param name="aImportIndexes">Data</param>
        /// <param name="dictImportIndexes">The <see cref="IDictionary{TKey,TValue}" /> to be set with key as the index name</param>
        static void LoadImportIndexesFromArray(string sTableName, object[,] aImportIndexes, IDictionary<string, string> dictImportIndexes)
        {
            // Column 0 of each row is the index name, 1 its description and 2 its key column text.
            int x = aImportIndexes.GetLowerBound(1);
            int x2 = aImportIndexes.GetUpperBound(1);

            for (int i = x; i <= x2; i++)
            {
                object objTmp1 = aImportIndexes[0, i];
                var sIndexName = objTmp1.ToString();
                object objTmp2 = aImportIndexes[2, i];
                var sKeyName = objTmp2.ToString();
                // A repeated index name appends its key text to the stored declaration, separated
                // by ', '.
                if (dictImportIndexes.ContainsKey(sIndexName))
                {
                    string sExistingKeyNames = dictImportIndexes[sIndexName] + ", " + sKeyName;
                    dictImportIndexes[sIndexName] = sExistingKeyNames;
                }
                else
                {
                    // A first occurrence gets a full declaration from
                    // IndexController.GetIndexDecl, built from the index, table and key names and
                    // a flag derived from the description text.
                    object objTmp3 = aImportIndexes[1, i];
                    var index = objTmp3.ToString().Split("located on".ToCharArray()[0]);
                    string sIndexSpecs = index[0].TrimEnd();
                    string sIndexDef = IndexController.GetIndexDecl((" " + sIndexSpecs + ",").EndsWith(" unique", StringComparison.OrdinalIgnoreCase),
                        sIndexName, sTableName, sKeyName);

                    dictImportIndexes.Add(sIndexName, sIndexDef);
                }
            }
        }

        /// <summary>
        ///     Load SQL table information from source database
        /// </summary>
        /// <param name="tableName">Name of the table</param>
        /// <param name="tableType">Type of the table</param>
        /// <returns>
        ///     The new <see cref="TableInformation" /> object. Returns <code>null</code>,
        ///     if the table was a system table or import should be avoided
        /// </returns>
        TableInformation LoadImportTable(string tableName, string tableType)
        {
            // System tables return null and LoadImportSchema skips them.
            if (tableType.Equals("SYSTEM", StringComparison.OrdinalIgnoreCase)) return null;
            // ImportTableExists marks the table as present in the target, which DropConstraints,
            // DropOrgTriggers and RenameImportTable require.
            var tableInfo = new TableInformation(tableName, tableName) {ImportTableExists = true};
            // Exception: When export is incremental and table is __Org_Documents, the table definition is read
            // so that it can be renamed prior to export
            if (OrgDbController.IsOrgObject(tableInfo.Name) && IsOptionNotSet(ExportOptionsInternal.ExportInplace))
                return tableInfo;
            // A view keeps only its name as SourceTableName; fields, indexes and triggers are
            // loaded for tables only, each with its own query.
            if (tableType == "VIEW")
            {
                tableInfo.ImportView = true;
                tableInfo.SourceTableName = tableInfo.Name;
            }
            else
            {
                LoadImportFields(tableInfo);
                LoadImportIndexes(tableInfo);
                LoadImportTriggers(tableInfo);
            }
            return tableInfo;
        }

        /// <summary>
        ///     Load SQL triggers for specified table
        /// </summary>
        /// <param name="tableInfo">The <see cref="TableInformation" /> instance</param>
        void LoadImportTriggers(TableInformation tableInfo)
        {
// ReSharper disable once InconsistentNaming
            IDictionary<string, string> dictImportTriggers = new Dictionary<string, string>();
            OnUserMessage("Frage Trigger für Tabelle [" + tableInfo.Name + "] in der Import-Verbindung ab", UserMessageSeverity.Info);
// ReSharper disable once PossibleNullReferenceException
            Recordset rs = ExecuteCommandWithRecordset("sp_helptrigger '" + tableInfo.Name.Replace("'", "''") + "'", OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
            // Trigger names come from sp_helptrigger; their source texts are loaded afterwards in
            // LoadImportTriggersFromArray.
            if (IsOpenAndNotEof(rs))
            {
                object[,] importTriggers = GetAllRows(rs, new[] {"trigger_name"});
                rs.Close();
                rs.ReleaseIfComObject();
                rs = null;
                LoadImportTriggersFromArray(importTriggers, dictImportTriggers);
            }
            else
            {
                OnUserMessage("Keine Trigger für Tabelle [" + tableInfo.Name + "] in der Import-Verbindung gefunden.", UserMessageSeverity.Info);
            }
            SafeClose(rs);
            // TriggersDictionary maps trigger name to source text; DropOrgTriggers later reads its
            // keys.
            tableInfo.TriggersDictionary = dictImportTriggers;
        }

        /// <summary>
        ///     Load source code of triggers from array
        /// </summary>
        /// <param name="importTriggers">Data array from SQL server</param>
        /// <param name="dictImportTriggers">Hashtable whose keys are set to trigger name</param>
        void LoadImportTriggersFromArray(object[,] importTriggers, IDictionary<string, string> dictImportTriggers)
        {
            // One sp_helptext call per trigger, each on DataConnection.
            int x = importTriggers.GetLowerBound(1);
            int x1 = importTriggers.GetUpperBound(1);
            for (int i = x; i <= x1; i++)
            {
                string triggerName = importTriggers[0, i].ToString();

                var sourceCode = GetSourceCode(triggerName, DataConnection);

                dictImportTriggers.Add(triggerName, sourceCode);
            }
        }

        /// <summary>
        ///     Rename SQL fields from original name to the name specified in map
        /// </summary>
        /// <param name="tableInfo">Table whose fields are to be renamed</param>
        /// <param name="pass">Passe during transformation execution</param>
        void RenameSqlFields(TableInformation tableInfo, TableInformation.TransformationCycleEnum pass)
        {
            // GetRenameFieldsDictionary maps old name to new name for this pass; each rename is a
            // separate sp_rename call.
            IDictionary<string, string> namesToChangeDictionary = tableInfo.GetRenameFieldsDictionary(pass);
            if (!namesToChangeDictionary.Any()) return;
            _logger.Info("Benenne Felder in Tabelle " + tableInfo.DisplayName + " um (Pass " + pass + ").");

            foreach (string nameToChange in namesToChangeDictionary.Keys)
            {
                // The object argument is the table through B, a dot and the old name, escaped as a
                // whole, and 'COLUMN' makes sp_rename rename a column; old Qty with new Quantity
                // renames that column of the table to Quantity.
                ExecuteCommand("EXECUTE sp_rename '" + EscapeLiteral(B(tableInfo.Name) + "." + nameToChange) + "', '" + EscapeLiteral(namesToChangeDictionary[nameToChange]) + "', 'COLUMN'" + Environment.NewLine,
                    OrgSqlExecuteOptionsEnum.CantIgnoreErrors);
            }
        }

        /// <summary>
        ///     Write drop and create statement for index or statistic creation
        /// </summary>
        /// <param name="functionName">The name of the SQL function whos return values are processed.</param>
        /// <param name="dropStatements">Drop statements</param>
        /// <param name="createStatements">Create statements</param>
        [SuppressMessage("Microsoft.Design", "CA1031")]
        void SetDropCreateStatements(string functionName, ICollection<string> dropStatements, ICollection<string> createStatements)
        {
            // Errors are reported rather than thrown, so a missing function leaves both lists as
            // they were and the export continues.
            OnUserMessage("Frage Drop/Create statements für " + B(functionName) + " ab.", UserMessageSeverity.Info);
            try
            {
                Recordset rs = ExecuteCommandWithRecordset("SELECT * FROM " + B(functionName) + " ()", OrgSqlExecuteOptionsEnum.CantIgnoreErrors);

                // GetRows puts fields in dimension 0 and rows in dimension 1, so GetLength(1) is
                // the row count and each ary holds one row's values.
                object[,] dataRows = (object[,]) rs.GetRows();
                SafeClose(rs);

                for (var i = 0; i < dataRows.GetLength(1 /*Dimension*/); i++)
                {
                    object[] ary = Enumerable.Range(0, dataRows.GetLength(0 /*Dimension*/)).Select(x => dataRows[x, i /*Search Condition Column*/])
// ReSharper disable once RedundantEnumerableCastCall
                        .ToArray();
                    // Column 0 is taken as the drop statement and column 1 as the create
                    // statement, so both lists grow together and share one index per row.
                    dropStatements.Add((string) (ary[0]));
                    createStatements.Add((string) (ary[1]));
                }
            }
            catch (Error ex)
            {
                OnUserMessage("Fehler: " + ex.Message, UserMessageSeverity.Error);
            }
        }
        #endregion
    }
}
