/*
 * Opens a database file through COM interop, checks it before it is exported to SQL, and answers
 * structural questions about it for the rest of the export engine. A controller is built either
 * from a file path, opened later with Open or OpenSource, or from a database object that its
 * caller owns. After opening, PrepareIndexes runs checks that report problems through
 * OnUserMessage and then throw OperationCanceledException to stop the export. CreateTableCache
 * must run before the relation walks, because they read TableInfoDictionary. Table type, the
 * record-permission feature flag and the generated OID lists are each computed once and kept in
 * fields.
 */
namespace braraVio.SqlExport.Engine.Controllers
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Diagnostics;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using Common.Diagnostics;
    using braraVio.SqlExport.Engine.ComponentModel;
    using braraVio.SqlExport.Engine.Model;
    using Properties;
    using Common.Interop;
    using Core.Interop;
    using Core.Interop.Extensions;
    using Data.Contracts.ComponentModel;
    using Database = Interop.DbServer.Database;
    using OrgDbDef = Interop.DbServer;
    using Index = Interop.DbServer.Index;
    using log4net;
    using braraVio.SqlExport.Engine.ExtensionMethods;
    using ParserRequest = Interop.DbServer.ParserRequest;

    /// <summary>
    /// Holds one open database together with the user name and password it was opened with. Several
    /// checks depend on the option flags held by ControllerBase.
    /// </summary>
    public sealed class OrgDbController : ControllerBase
    {
        // ReSharper disable FieldCanBeMadeReadOnly.Local
        private readonly object _comSync = new object();
        // ReSharper restore FieldCanBeMadeReadOnly.Local

        public static string ApplicationVersion => Assembly.GetExecutingAssembly().GetName().Version.ToString();

        public static string FileVersion => FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;

        public string ConnectionString => OrgDatabase?.ConnectionString;

        /// <summary>
        /// Builds the connection string from the database with every provider entry removed, for
        /// clients that reject such a key.
        /// </summary>
        public string ConnectionStringNoProvider
        {
            get
            {
                // Both a closed database and a blank connection string give null here, not an
                // empty string.
                if (string.IsNullOrWhiteSpace(ConnectionString)) return null;
                var builder = new DbConnectionStringBuilder();
                // The string is parsed by DbConnectionStringBuilder, so quoted values and values
                // holding '=' or ';' are kept whole.
                var orgConnectionStringParts = new DbConnectionStringBuilder { ConnectionString = ConnectionString };
                foreach (string key in orgConnectionStringParts.Keys)
                {
                    // The match is a case-insensitive substring test, so "Provider=X;Data
                    // Source=db" keeps only "data source=db", and any key such as "Data Provider"
                    // is dropped as well.
                    if (key.ToLowerInvariant().Contains("provider")) continue;
                    builder.Add(key, orgConnectionStringParts[key]);
                }
                return builder.ToString();
            }
        }

        public string DatabasePath { get; private set; }

        public OrgDbDef.Documents Documents => OrgDatabase?.Documents;

        /// <summary>
        /// The license lookup is a COM call, so its answer is cached for the life of the
        /// controller. The lock only guards the first lookup, and two threads may both make it,
        /// which still stores the same answer.
        /// </summary>
        public bool HasRecordPermissionsFeature
        {
            get
            {
                if (_hasRecordPermissionFeature.HasValue) return _hasRecordPermissionFeature.Value;
                lock (_comSync)
                {
                    _hasRecordPermissionFeature = OrgDatabase.get_LicenseHasFeature("DSB");
                }
                return _hasRecordPermissionFeature.Value;
            }
        }

        public string DatabaseServerVersion
        {
            get
            {
                try
                {
                    return OrgDatabase?.ServerVersion ?? "99.0.0.0";
                }
                catch
                {
                    return Resources.Text_NotInstalled;
                }
            }
        }

        public OrgDbDef.Licenses Licenses => OrgDatabase.Licenses;
        protected override ILog Logger => _logger;

        /// <summary>
        /// Assigning a new database closes the current one first. CloseDatabase leaves an injected
        /// database open.
        /// </summary>
        public Database OrgDatabase
        {
            get { return _database; }

            set
            {
                // This check tests the backing field, so a setter that receives null after the
                // database was already closed does nothing extra.
                if (_database != null)
                {
                    CloseDatabase();
                }
                _database = value;
            }
        }

        public bool IsSqlTableType => (TableType == OrgDbDef.OrgDbTableTypesEnum.OrgDbTableTypeIsSql);

        public OrgDbDef.Properties Properties => OrgDatabase?.Properties;
        public string ReplicaId => OrgDatabase?.ReplicaId;

        /// <summary>
        /// Every read creates a new COM server object, casts it to the version-independent
        /// interface and reads its version. The object is released in the finally block even when
        /// the read fails, and failures are logged and rethrown.
        /// </summary>
        public static string ServerVersion
        {
            get
            {
                OrgDbDef.Server orgDbServer = null;
                try
                {
                    // 1. Ermitteln der Version des braraVio.Server. Standardmäßig 
                    // wird eine Version-Independent Version verwendet.
                    orgDbServer = new OrgDbDef.ServerClass();
                    return ((OrgDbDef._VersionIndependentServer)orgDbServer).Version;
                }
                catch (Exception ex)
                {
                    _logger.Error(ex, "FAILED retrieving the server version");
                    throw;
                }
                finally
                {
                    orgDbServer?.ReleaseIfComObject();
                }
            }
        }

        public OrgDbDef.Tables Tables => OrgDatabase?.Tables;

        public IDictionary<string, TableInformation> TableInfoDictionary { get; set; }

        /// <summary>
        /// The table type is read once and cached. Reading it before Open throws. The cache is
        /// never cleared, so later changes to the open database's table type are not seen here.
        /// </summary>
        public OrgDbDef.OrgDbTableTypesEnum TableType
        {
            get
            {
                if (_tableType.HasValue) return _tableType.Value;
                _tableType = OrgDatabase?.TableType;

                if (_tableType is null) throw new InvalidOperationException("braraVio database is not open - call 'Open(...)' first");
                return _tableType.Value;
            }
        }

        public OrgDbDef.Tenants Tenants
        {
            get
            {
                lock (this) return OrgDatabase?.Tenants;
            }
        }

        public string Username { get; private set; }

        public OrgDbDef.Users Users => OrgDatabase?.Users;

        /// <summary>
        /// Compares only the major and minor parts. It passes when the application is newer, or
        /// when it has the same major version and an equal or higher minor version.
        /// </summary>
        public bool CheckOrgDbServerVersion()
        {
            var convertedAppVersion = new Version(ApplicationVersion);
            // Trailing '+' and spaces are stripped because Version cannot parse them.
            // ServerVersion is read twice in this method, and each read makes a new COM server
            // object.
            var convertedDbVersion = new Version(ServerVersion.TrimEnd('+', ' '));
            OnUserMessage(Resources.Text_ValidateVersions);
            OnUserMessage($"SQL-Export Version {ApplicationVersion}  [{FileVersion}]");
            OnUserMessage($"braraVio Version {ServerVersion}");
            // Application 5.2 against server "5.1+" gives 5.2 against 5.1, so it passes.
            // Application 5.2 against server 6.0 fails, because 5 < 6.
            return convertedAppVersion.Major > convertedDbVersion.Major
                || convertedAppVersion.Major == convertedDbVersion.Major && convertedAppVersion.Minor >= convertedDbVersion.Minor;
        }

        /// <summary>
        /// Tries to translate every index expression of every table into SQL. It lists all failures
        /// before stopping, so the user sees every problem at once.
        /// </summary>
        private void CheckIndexesTranslatable()
        {
            if (_database is null) throw new InvalidOperationException();

            var untranslatableFoundForTable = false;
            OnUserMessage("Indizes werden auf Übersetzbarkeit nach SQL geprüft");

            foreach (OrgDbDef.Table table in OrgDatabase.Tables)
            {
                foreach (OrgDbDef.Index index in table.Indexes)
                {
                    var request = index.ParserRequest;
                    if (IsParserRequestTranslatable(request)) continue;
                    OnUserMessage("Folgende Indizes sind nicht nach SQL übersetzbar:");
                    OnUserMessage($"{GetDisplayName(index)} (Tabelle {GetDisplayName(table)}): Indexausdruck {request.Expression}\r\n");
                    untranslatableFoundForTable = true;
                }
            }

            // The export is stopped only after the whole scan, by throwing
            // OperationCanceledException.
            if (!untranslatableFoundForTable) return;
            OnUserMessage("Bitte ändern oder entfernen Sie die nicht nach SQL übersetzbaren Indizes.");
            throw new OperationCanceledException();
        }

        /// <summary>
        /// When the FailIfSourceIsKs option is set, a database whose tables are not yet SQL-typed
        /// stops the run.
        /// </summary>
        private void CheckSourceKs()
        {
            if (IsOptionNotSet(ExportOptionsInternal.FailIfSourceIsKs) || IsSqlTableType) return;
            OnUserMessage($"Fehler: Die Datenbank \"{DatabasePath}\" liegt noch nicht im SQL-Format vor." +
                          Environment.NewLine + "Die Übernahme der Strukturänderungen ist nur für eine bereits im SQL-Format vorliegende Datenbank möglich.");
            throw new OperationCanceledException();
        }

        /// <summary>
        /// This is the opposite check to CheckSourceKs. With FailIfSourceIsSql set, a database that
        /// is already SQL-typed stops the run, so the records export cannot be applied twice.
        /// </summary>
        private void CheckSourceIsSqlType()
        {
            if (IsOptionNotSet(ExportOptionsInternal.FailIfSourceIsSql)) return;
            if (TableType != OrgDbDef.OrgDbTableTypesEnum.OrgDbTableTypeIsSql) return;
            var message = $"Die Datenbank \"{DatabasePath}\" liegt bereits im SQL-Format vor." +
                          Environment.NewLine + $"Sie können die Option \"{Resources.Text_ExportRecordsFromBraraVioDb}\" nicht erneut verwenden.";
            OnUserMessage($"Fehler: {message}");
            throw new OperationCanceledException(message);
        }

        /// <summary>
        /// For every unique index, asks the server for duplicate key values and marks the offending
        /// records with a search condition. The check only stops the run after all tables are done.
        /// </summary>
        private void CheckUniqueIndexesUnique()
        {
            if (IsOptionNotSet(ExportOptionsInternal.CheckUniqueIndexes)) return;

            var uniqueViolationFoundForTable = false;
            OnUserMessage(Resources.Text_UniqueIndexesCheckedForCorrectness);
            int markedCount = 0;

            foreach (OrgDbDef.Table table in OrgDatabase.Tables)
            {
                foreach (OrgDbDef.Index index in table.Indexes)
                {
                    if (!index.Unique) continue;

                    OnUserMessage($"{Resources.Text_Table} {GetDisplayName(table)}, {Resources.Text_Index} {GetDisplayName(index)}");
                    // Each array element is one duplicated key value, so an empty array means the
                    // index holds no duplicates.
                    var duplicates = (object[])index.FindDuplicates();
                    if (duplicates.Length - 1 >= 0)
                    {
                        string searchCondition = "";
                        for (int idx = 0; idx <= duplicates.Length - 1; idx++)
                        {
                            string conditionPart;
                            var request = index.ParserRequest;
                            // String keys are compared in upper case on both sides and embedded
                            // quotes are doubled. For example, expression Name with duplicates "x"
                            // and "Y" builds (UCase(Name) = "X") Or (UCase(Name) = "Y").
                            if (duplicates[idx] is string)
                            {
                                conditionPart = $"UCase({request.Expression}) = \"{duplicates[idx].ToString().Replace("\"", "\"\"").ToUpperInvariant()}\"";
                            }
                            else
                            {
                                conditionPart = $"{request.Expression} = {duplicates[idx]}";
                            }

                            if (idx != 0)
                            {
                                searchCondition += " Or ";
                            }
                            searchCondition = $"{searchCondition}({conditionPart})";
                        }
                        OnUserMessage("");
                        OnUserMessage($"Auf dem eindeutigen Index {GetDisplayName(index)} in der Tabelle {GetDisplayName(table)} wurden folgende Duplikate gefunden:" + Environment.NewLine + string.Join(Environment.NewLine, duplicates));
                        OnUserMessage("Duplikate werden markiert.");
                        // The condition is parsed as a query request and the matching records are
                        // marked. markedCount is passed by reference and shared by all tables.
                        table.MarkCondition(
                            OrgDatabase.Parser.CreateRequest(searchCondition, OrgDbDef.OrgDbCreateRequestEnum.OrgDbCreateRequestQuery),
                            ref markedCount);

                        uniqueViolationFoundForTable = true;
                    }
                }
            }
            if (!uniqueViolationFoundForTable) return;
            OnUserMessage("Bitte entfernen Sie die überflüssigen Duplikate.");
            throw new OperationCanceledException();
        }

        /// <summary>
        /// The "__Org__" prefix also starts with "__Org_", so IsOrgObject accepts every name made
        /// here.
        /// </summary>
        public static string GetIndexFieldName(OrgDbDef.Index index)
        {
            return ("__Org__" + index.Name);
        }

        /// <summary>
        /// Does nothing when the license lacks the record-permission feature. Otherwise it tests
        /// the permission expression of each table for the given permission type.
        /// </summary>
        private void CheckReadRecordPermissionsTranslatable(PermissionTypes permissionType)
        {
            var untranslatableFoundForTable = false;

            if (!HasRecordPermissionsFeature)
            {
                return;
            }

            OnUserMessage("Datensatz-Leseberechtigungs-Ausdrücke werden auf Übersetzbarkeit nach SQL geprüft");

            foreach (OrgDbDef.Table table in OrgDatabase.Tables)
            {
                // A table without such an expression can yield a null request, which
                // IsParserRequestTranslatable counts as translatable.
                var request = ExportControllerBase.GetTableRecordPermPrq(table, permissionType);
                if (IsParserRequestTranslatable(request)) continue;
                OnUserMessage("In folgenden Tabellen sind die Ausdrücke für Leseberechtigungen nicht nach SQL übersetzbar:");
                untranslatableFoundForTable = true;
                OnUserMessage($"Tabelle {GetDisplayName(table)}): Benutzerlisten-Ausdruck");
            }

            if (!untranslatableFoundForTable) return;
            OnUserMessage("Bitte ändern oder entfernen Sie die nicht nach SQL übersetzbaren Leseberechtigungs-Ausdrücke.");
            throw new OperationCanceledException();
        }

        /// <summary>
        /// An injected database is never closed or released here, because its creator owns it. Only
        /// a database this controller opened is closed, released and cleared.
        /// </summary>
        public void CloseDatabase()
        {
            if (_database is null || CreatedWithDatabase) return;
            _database?.Close();
            _database.ReleaseIfComObject();
            _database = null;
        }

        /// <summary>
        /// Ends the read transaction opened by OpenReadTransaction. It is a no-op when none is
        /// open.
        /// </summary>
        public void CloseReadTransaction()
        {
            if (_readAccess is null) return;
            // A failing commit is ignored so that the COM object is still released and the field
            // cleared.
            try { _readAccess.Commit(); } catch { }
            _readAccess.ReleaseIfComObject();
            _readAccess = null;
        }

        /// <summary>
        /// With the CopyOdb option, replaces the database file with an empty structural copy and
        /// keeps the original under a new name. For C:\d\db.odb, the copy is written as
        /// C:\d\db.tmp.odb, the original becomes db_Original.odb (or db_Original(1).odb,
        /// db_Original(2).odb … if taken), and the copy is moved to db.odb.
        /// </summary>
        public void CreateBackup()
        {
            if (OrgDatabase is null || IsOptionNotSet(ExportOptionsInternal.CopyOdb)) return;

            OnUserMessage("Kopiere leere braraVio-Datenbank.");
            // A leftover temporary file from an earlier run is deleted first, so SaveAs gets a
            // free target.
            string empty = Path.Combine(System.Convert.ToString(Directory.GetParent(DatabasePath).ToString()), Path.GetFileNameWithoutExtension(DatabasePath) + ".tmp.odb");
            if (File.Exists(empty))
            {
                File.Delete(empty);
            }
            // The copy is saved without data, and the handle that SaveAs returns is closed at once
            // so the file can be moved.
            OrgDatabase.SaveAs(empty, OrgDbDef.OrgDbSaveAsEnum.OrgDbSaveAsWithoutData).Close();
            // The source must be closed before File.Move can rename it.
            CloseDatabase();
            OnUserMessage($"Benenne Quelldatenbank in {Path.GetFileNameWithoutExtension(DatabasePath)}_Original.odb um");
            string sourceDatabaseFile = Path.Combine(Directory.GetParent(DatabasePath).ToString(), Path.GetFileNameWithoutExtension(DatabasePath) + "_Original.odb");
            int numCounter = 1;
            string fName = Path.GetFileNameWithoutExtension(sourceDatabaseFile),
                    extension = Path.GetExtension(sourceDatabaseFile),
                    path = Path.GetDirectoryName(sourceDatabaseFile),
                    newFullPath = sourceDatabaseFile;
            // The counter increases until a free name is found, so an earlier original copy is
            // never overwritten.
            while (File.Exists(newFullPath))
            {
                string tempFileName = $"{fName}({numCounter++})";
                newFullPath = Path.Combine(path, tempFileName + extension);
            }

            File.Move(DatabasePath, newFullPath);
            OnUserMessage($"Benenne kopierte Datenbank in {Path.GetFileName(DatabasePath)} um");
            File.Move(empty, DatabasePath);

            OrgDatabase = null;
            // Reopens the swapped file with the credentials stored by the first Open, then resets
            // the field SQL names in the new copy.
            Open(Username, _password);
            OrgDatabase.ResetFieldSqlNames();
        }

        /// <summary>
        /// Builds one TableInformation per table, keyed by table name. Each holds its record count,
        /// OID and a map from field name to SQL column type. Duplicate names make ToDictionary
        /// throw, and an unsupported field type ends the run through GetDataType.
        /// </summary>
        public void CreateTableCache()
        {
            _logger.Debug("Creating table cache");
            TableInfoDictionary = Tables.Cast<OrgDbDef.Table>().Select(table =>
            {
                var ti = new TableInformation(table.Name, GetDisplayName(table), table.RecCount)
                {
                    Oid = table.Oid,
                    FieldsDictionary = table.Fields.Cast<OrgDbDef.Field>().ToDictionary(field => field.Name, GetFieldDataType)
                };
                return ti;
            }).ToDictionary(tableInfo => tableInfo.Name);
        }

        /// <summary>
        /// Copies the OIDs of the open database onto entries already in the cache. Tables missing
        /// from the cache are skipped.
        /// </summary>
        public void AssignTableOids()
        {
            foreach (OrgDbDef.Table table in Tables.Cast<OrgDbDef.Table>())
            {
                var tableName = table.Name;
                if (TableInfoDictionary.ContainsKey(tableName))
                {
                    TableInfoDictionary[tableName].Oid = table.Oid;
                }
            }
        }

        /// <summary>
        /// Reading TableType throws when no database is open. The three lists are built on the
        /// first call and then served from their cached fields.
        /// </summary>
        public OrgDbInformation GetDatabaseInformation()
        {
            var dbInfo = new OrgDbInformation(OrgDatabase != null)
            {
                TableType = TableType,
                TableOidList = GetTableOidList(),
                TenantOidList = GetTenantOidList(),
                UserOidList = GetUserOidList()
            };
            return dbInfo;
        }

        public static string GetDisplayName(OrgDbDef.Index index)
        {
            return index.get_DisplayName(OrgDbDef.OrgDbDisplayNameEnum.OrgDbDisplayNameFull);
        }

        public static string GetDisplayName(OrgDbDef.Table table)
        {
            return table.get_DisplayName(OrgDbDef.OrgDbDisplayNameEnum.OrgDbDisplayNameFull);
        }

        /// <summary>
        /// Walks detail relations depth first, appending each relation and recording it as the
        /// parent of its detail table. Requires TableInfoDictionary from CreateTableCache.
        /// </summary>
        public void GetIndirectDetailRelations(OrgDbDef.Table pTable, ref OrgDbDef.Relation[] aIndirectDetailRelations, IDictionary<OrgDbDef.Table, OrgDbDef.Relation> dictParentRelations)
        {
            ExportControllerBase.EnsureRelationArray(ref aIndirectDetailRelations);
            // At an ImportView table the walk stops below it. The relation that leads into that
            // table has already been added by the caller.
            if (TableInfoDictionary.ContainsKey(pTable.Name) && TableInfoDictionary[pTable.Name].ImportView) return;
            foreach (OrgDbDef.Relation relation in pTable.DetailRelations)
            {
                var pos = aIndirectDetailRelations.Length + 1 - 1;
                Array.Resize(ref aIndirectDetailRelations, pos + 1);
                aIndirectDetailRelations[pos] = relation;
                // Dictionary.Add throws if the same detail table is reached a second time.
                dictParentRelations.Add(relation.DetailTable, relation);

                GetIndirectDetailRelations(relation.DetailTable, ref aIndirectDetailRelations, dictParentRelations);
            }
        }

        /// <summary>
        /// Collects the table itself and then all of its direct and indirect master tables, in
        /// depth-first order. Requires TableInfoDictionary.
        /// </summary>
        public void GetIndirectMasterTables(OrgDbDef.Table table, ref OrgDbDef.Table[] indirectMasterTables)
        {
            ExportControllerBase.EnsureTableArray(ref indirectMasterTables);
            var pos = indirectMasterTables.Length + 1 - 1;
            // An ImportView table is neither added nor walked past. Master tables already in the
            // array are not added or walked again, so cycles end.
            if (TableInfoDictionary.ContainsKey(table.Name) && TableInfoDictionary[table.Name].ImportView) return;
            if (Array.IndexOf(indirectMasterTables, table) >= 0) return;
            Array.Resize(ref indirectMasterTables, pos + 1);
            indirectMasterTables[pos] = table;
            foreach (OrgDbDef.Relation relation in table.MasterRelations)
            {
                GetIndirectMasterTables(relation.MasterTable, ref indirectMasterTables);
            }
        }


        #region helper methods
        /// <summary>
        /// Joins items with the separator, and treats an empty list as having no first item.
        /// </summary>
        private static void AppendToList(string item, ref string list, string separator = ", ")
        {
            if (list == "")
            {
                list = item;
            }
            else
            {
                list = list + separator + item;
            }
        }

        /// <summary>
        /// Builds a UNION of one-row SELECTs, one per table OID, e.g. "SELECT 'a' AS t UNION SELECT
        /// 'b' AS t", with the alias produced by SqlControllerBase.B.
        /// </summary>
        public string GetTableOidList()
        {
            // The cache test uses IsNullOrEmpty, so a database with no tables rebuilds the empty
            // list on every call.
            if (!string.IsNullOrEmpty(_tableOidList)) return _tableOidList;
            OnUserMessage("Sammle lokale Tabelleninformationen");
            _tableOidList = string.Empty;
            foreach (OrgDbDef.Table table in Tables)
            {
                AppendToList($"SELECT '{table.Oid}' AS {SqlControllerBase.B("TableOid")}", ref _tableOidList, " UNION ");
            }

            return _tableOidList;
        }

        /// <summary>
        /// Maps a field type code to an SQL column type. A text length of 40 gives nvarchar(40) and
        /// 0 gives nvarchar(max). A code not listed ends the run with OperationCanceledException.
        /// </summary>
        private static string GetDataType(int valueType, int stringLength)
        {
            switch (valueType)
            {
                case (int)OrgDbDef.OrgDbFieldTypesEnum.OrgDbFieldTypeNone:
                    return string.Empty;
                case (int)OrgDbDef.OrgDbFieldTypesEnum.OrgDbFieldTypeText:
                    return stringLength == 0 ? "nvarchar(max)" : $"nvarchar({stringLength})";
                case (int)OrgDbDef.OrgDbFieldTypesEnum.OrgDbFieldTypeInteger:
                    return "int";
                case (int)OrgDbDef.OrgDbFieldTypesEnum.OrgDbFieldTypeDouble:
                    return "float";
                case (int)OrgDbDef.OrgDbFieldTypesEnum.OrgDbFieldTypeDate: // ReSharper disable once StringLiteralTypo
                    return "datetime";
                case (int)OrgDbDef.OrgDbFieldTypesEnum.OrgDbFieldTypeBool:
                    return "bit";
                case (int)OrgDbDef.OrgDbFieldTypesEnum.OrgDbFieldTypeOid:
                    return "uniqueidentifier";
                default: // ReSharper disable once NotResolvedInText
                    throw new OperationCanceledException($"Ungültiger OrgDbServer-Feldtyp: {valueType}");
            }
        }

        /// <summary>
        /// Only text fields pass their length on. Every other type passes 0, which GetDataType
        /// ignores.
        /// </summary>
        private static string GetFieldDataType(OrgDbDef.Field field)
        {
            var stringLength = field.Type == OrgDbDef.OrgDbFieldTypesEnum.OrgDbFieldTypeText ? field.StringLength : 0;
            return GetDataType((int)field.Type, stringLength);
        }

        /// <summary>
        /// Builds the IF header of a trigger body from the fields the expression uses. Fields x and
        /// y give "IF UPDATE(x) OR UPDATE(y)", each name passed through SqlControllerBase.B.
        /// </summary>
        public static string GetUpdateColumnsForParserRequest(ParserRequest parserRequest)
        {
            OrgDbDef.Field[] updateColumns = (OrgDbDef.Field[])parserRequest.UsedFields;
            string updateColumnsFilter;
            if (updateColumns.Length - 1 >= 0)
            {
                updateColumnsFilter = "IF ";
                for (int i = 0; i <= updateColumns.Length - 1; i++)
                {
                    if (i != 0)
                    {
                        updateColumnsFilter += " OR ";
                    }
                    updateColumnsFilter += "UPDATE(" + SqlControllerBase.B(updateColumns[i].Name) + ")";
                }
            }
            else
            {
                // With no used fields, the header depends only on row counts. It is true only when
                // the trigger tables hold more inserted than deleted rows, as in an insert, and
                // false for an update where both counts are equal.
                updateColumnsFilter = "IF ((SELECT COUNT(*) FROM deleted) < (SELECT COUNT(*) FROM inserted))";
            }
            return updateColumnsFilter;
        }

        /// <summary>
        /// Same UNION shape as GetTableOidList, built from user OIDs and cached the same way.
        /// </summary>
        public string GetUserOidList()
        {
            if (!string.IsNullOrEmpty(_userOidList)) return _userOidList;
            _logger.Debug("Sammle lokale Benutzerinformationen");
            _userOidList = "";
            foreach (OrgDbDef.User user in Users)
            {
                AppendToList($"SELECT '{user.Oid}' AS {SqlControllerBase.B("UserOid")}", ref _userOidList, " UNION ");
            }
            return _userOidList;
        }

        /// <summary>
        /// Same UNION shape, built from tenant OIDs.
        /// </summary>
        public string GetTenantOidList()
        {
            if (!string.IsNullOrEmpty(_tenantOidList)) return _tenantOidList;
            _logger.Debug("Sammle lokale Mandanteninformation");
            _tenantOidList = "";
            foreach (OrgDbDef.Tenant tenant in Tenants)
            {
                AppendToList($"SELECT '{tenant.Oid}' AS {SqlControllerBase.B("TenantOid")}", ref _tenantOidList, " UNION ");
            }
            // A fixed all-F GUID row is always appended, so the list is never empty and is cached
            // after the first call. With no tenants this row comes first and carries no alias.
            AppendToList("SELECT '{FFFFFFFF-FFFF-FFFF-FFFF-FFFFFFFFFFFF}'", ref _tenantOidList, " UNION ");
            return _tenantOidList;
        }

        /// <summary>
        /// The rebuild runs before the checks. Each check may throw OperationCanceledException,
        /// which skips the checks after it.
        /// </summary>
        public void PrepareIndexes() 
        {
            RebuildIndexes();
            CheckIndexesTranslatable();
            CheckUniqueIndexesUnique();
            CheckReadRecordPermissionsTranslatable(PermissionTypes.User);
            CheckReadRecordPermissionsTranslatable(PermissionTypes.Permission);
        }

        /// <summary>
        /// Opens the database, then rejects a source whose table type conflicts with the selected
        /// options.
        /// </summary>
        public void OpenSource(string username, string password)
        {
            Open(username, password);
            CheckSourceIsSqlType();
            CheckSourceKs();
        }

        /// <summary>
        /// Orders tables so that each appears after all of its master tables. If Orders has master
        /// Customers, the result is [Customers, Orders].
        /// </summary>
        public OrgDbDef.Table[] TopologicalSortTables()
        {
            OrgDbDef.Table[] tables = new OrgDbDef.Table[0];
            HashSet<OrgDbDef.Table> tablesVisited = new HashSet<OrgDbDef.Table>();
            foreach (var table in Tables)
            {
                TopologicalSortTablesDfs((OrgDbDef.Table)table, ref tables, tablesVisited);
            };
            return tables;
        }

        /// <summary>
        /// Post-order depth-first search. A table is appended only after every master reachable
        /// from it.
        /// </summary>
        private static void TopologicalSortTablesDfs(OrgDbDef.Table table, ref OrgDbDef.Table[] tables, ICollection<OrgDbDef.Table> tablesVisited)
        {
            if (tablesVisited.Contains(table))
            {
                return;
            }

            // Marking the table as visited before recursing stops cycles. Inside a cycle, the
            // order depends on where the walk started.
            tablesVisited.Add(table);
            foreach (OrgDbDef.Relation masterRelation in table.MasterRelations)
            {
                TopologicalSortTablesDfs(masterRelation.MasterTable, ref tables, tablesVisited);
            }
            var pos = tables.Length - 1 + 1;
            Array.Resize(ref tables, pos + 1);
            tables[tables.Length - 1] = table;
        }

        /// <summary>
        /// Names generated by this engine start with this prefix, as produced by GetIndexFieldName.
        /// </summary>
        public static bool IsOrgObject(string objectName)
        {
            return objectName.StartsWith("__Org_");
        }

        public static bool IsOrgTrigger(string triggerName)
        {
            return triggerName.StartsWith("__OrgT_");
        }

        /// <summary>
        /// Reports whether the expression can be translated to SQL, by trying the translation. The
        /// attribute keeps the debugger from stepping into it.
        /// </summary>
        [DebuggerNonUserCode()]
        public static bool IsParserRequestTranslatable(ParserRequest parserRequest, OrgDbDef.OrgDbSqlExpressionEnum options = OrgDbDef.OrgDbSqlExpressionEnum.OrgDbSqlExpressionBasic)
        {
            try
            {
                // A null request skips the call and counts as translatable. Any exception from the
                // translation counts as untranslatable.
                parserRequest?.get_SqlExpression(options).ToString();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
        /// <summary>
        /// Opens the file at DatabasePath in shared mode with the given credentials. The
        /// credentials are kept so that CreateBackup can reopen the file.
        /// </summary>
        public void Open(string username, string password)
        {
            // A second call only reports that the database is already open. It does not switch
            // users or update the stored credentials.
            if (OrgDatabase != null)
            {
                OnUserMessage(Resources.Text_OrgDbOpenAllready);
                return;
            }
            OnUserMessage(Resources.Text_OrgDbOpenSource);
            OrgDatabase = new OrgDbDef.DatabaseClass();
            OrgDatabase.Open(DatabasePath, username, password,
                             OrgDbDef.OrgDbOpenEnum.OrgDbOpenNoLog |
                             OrgDbDef.OrgDbOpenEnum.OrgDbOpenNotify |
                             OrgDbDef.OrgDbOpenEnum.OrgDbOpenShared);
            Username = username;
            _password = password;
            OnUserMessage($"{Resources.Text_Path}: {DatabasePath}");
            OnUserMessage($"{Resources.Text_Username}: {username}");
        }

        /// <summary>
        /// Starts a read transaction on the open database, to be ended by CloseReadTransaction. It
        /// is a no-op when no database is open.
        /// </summary>
        public void OpenReadTransaction()
        {
            if (OrgDatabase is null) return;
            _readAccess = OrgDatabase.get_Access(OrgDbDef.OrgDbTransactionTypesEnum.OrgDbTransactionTypeRead);
            _readAccess.BeginTransaction(false);
        }
        /// <summary>
        /// Reads space-separated option tokens from the database property OrgSqlExport_Options,
        /// merges the recognized ones into Options and returns them. A missing or empty property
        /// returns StructureOnly.
        /// </summary>
        public ExportOptionsInternal ParseDbOptions()
        {
            OnUserMessage("Analysiere Optionen in braraVio-Datenbank-Eigenschaft OrgSqlExport_Options");
            if (!Properties.Contains("OrgSqlExport_Options")) return ExportOptionsInternal.StructureOnly;
            string optionsValue = Properties["OrgSqlExport_Options"].Value.ToString();
            if (optionsValue.Length == 0) return ExportOptionsInternal.StructureOnly;
            // The tokens are matched case-sensitively. Repeated spaces produce no empty tokens, so
            // "NESTED_READ_PERMISSION_TRIGGERS  x" gives one recognized option and one warning.
            var options = optionsValue.Split(new[]{' '},StringSplitOptions.RemoveEmptyEntries);
            var parsedOptions = ExportOptionsInternal.StructureOnly;
            foreach (string option in options)
            {
                switch (option)
                {
                    case "NESTED_READ_PERMISSION_TRIGGERS":
                        parsedOptions |= ExportOptionsInternal.NestedReadPermissionTriggers;
                        break;
                    case "DEBUG_READ_PERMISSION_TRIGGERS":
                        parsedOptions |= ExportOptionsInternal.DebugReadPermissionTriggers;
                        break;
                    case "LINKED_TABLE_TENANTS_STORAGE":
                        parsedOptions |= ExportOptionsInternal.LinkedTableTenantsStorage;
                        break;
                    default:
                        OnUserMessage($"Nicht erkannte Option {option} in Datenbank-Eigenschaft OrgSqlExport_Options.",
                                      UserMessageSeverity.Warning);
                        // An unknown token only raises a warning. continue skips the
                        // recognized-option message below.
                        continue;
                }
                OnUserMessage($"Erkannte Option: {option}");
            }
            Options |= parsedOptions;
            return parsedOptions;
        }

        /// <summary>
        /// With the PrivateBase option, rebuilds the ISAM tree of every index of every table.
        /// </summary>
        private void RebuildIndexes()
        {
            if (IsOptionNotSet(ExportOptionsInternal.PrivateBase)) return;
            OnUserMessage("Indexaufbau in der Quelldatenbank.");

            foreach (OrgDbDef.Table table in OrgDatabase.Tables)
            {
                foreach (OrgDbDef.Index index in table.Indexes)
                {
                    OnUserMessage($"{Resources.Text_Table} {GetDisplayName(table)}, {Resources.Text_Index} {GetDisplayName(index)}");
                    index.CreateIsamTree();
                }
            }
        }

        /// <summary>
        /// With CopyOdb set, switches the copied database to SQL tables that use the given
        /// connection string.
        /// </summary>
        public void SetNewConnectionString(string connectionString)
        {
            if (IsOptionNotSet(ExportOptionsInternal.CopyOdb))
            {
                return;
            }
            OnUserMessage("Bereite kopierte braraVio-Datenbank für den Zugriff auf den SQL-Server vor.");
            OrgDatabase.TableType = OrgDbDef.OrgDbTableTypesEnum.OrgDbTableTypeIsSql;
            OrgDatabase.ConnectionString = connectionString;
        }
        #endregion

        #region Dispose pattern

        /// <summary>
        /// The base class is disposed on every call, but the database is closed only once, and only
        /// when called with disposing true.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (_isDisposed) return;
            if (disposing)
            {
                CloseDatabase();
            }
            _isDisposed = true;
        }
        #endregion


        #region fields

        #region fields initialization
        /// <summary>
        /// Only stores the path. The file is opened later by Open or OpenSource.
        /// </summary>
        public OrgDbController(string databasePath, ExportOptionsInternal options) : base(options)
        {
            DatabasePath = databasePath;
        }

        /// <summary>
        /// Marks the database as owned by the caller, so CloseDatabase and Dispose never close it.
        /// </summary>
        public OrgDbController(Database orgDatabase, ExportOptionsInternal options) : base(options)
        {
            OrgDatabase = orgDatabase;
            CreatedWithDatabase = true;
        }
        #endregion

        /// <summary>
        /// Set only by the constructor that takes a database. While true, CloseDatabase does
        /// nothing.
        /// </summary>
        public bool CreatedWithDatabase { get; }

        private static readonly log4net.ILog _logger = typeof(OrgDbController).Logger();
        private Database _database;
        /// <summary>
        /// Null until HasRecordPermissionsFeature first reads the license.
        /// </summary>
        private bool? _hasRecordPermissionFeature;
        private bool _isDisposed;
        /// <summary>
        /// Non-null only between OpenReadTransaction and CloseReadTransaction.
        /// </summary>
        private OrgDbDef.Access _readAccess;
        private OrgDbDef.OrgDbTableTypesEnum? _tableType;
        /// <summary>
        /// These three list fields cache the SQL built by the matching Get…OidList methods.
        /// </summary>
        private string _tableOidList;
        private string _tenantOidList;
        private string _userOidList;
        /// <summary>
        /// Kept from Open so that CreateBackup can reopen the swapped file.
        /// </summary>
        private string _password;

        #endregion
    }
}
