/*
 * Loads the SQL Server schema of one database into table and column models, lays the host
 * application's permissions, relations and admin exclusions over those models, and then builds and
 * runs search SQL against them. Construction runs Init, which fills Tables and Relations, checks
 * which helper tables exist, and records the current user's name, permission groups and tenant bit
 * mask. Every later query reads that shared state. A search runs in two steps.
 * GetUniqueRecordIdentifiers turns a free-text query into primary-key values, optionally adding
 * matches from linked documents, and SearchByPrimaryKey then loads the rows for those keys. Search
 * profiles and favorites are stored per user as XML in helper tables, and profile shares link
 * profiles to user or group names.
 */
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using braraVio.Search.Config;
using braraVio.Search.Model;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.Common;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Xml;
using System.Xml.Serialization;
using Config = braraVio.Search.Config;

namespace braraVio.Search
{
    /// <summary>
    /// Holds mutable state that all its methods share: the Tables and Relations models, the
    /// capability flags and the user context. Init must have completed before any query or profile
    /// method runs.
    /// </summary>
    public class SQlDataBaseProvider
    {
        #region Fields

        /// <summary>
        /// Every catch block in the class logs to this logger before rethrowing.
        /// </summary>
        private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private Application _application;
        /// <summary>
        /// GenerateDocumentQuery joins this name without a database prefix, so it resolves in the
        /// connection's default database.
        /// </summary>
        private string _documentRelationTableName = "__Org_DocTableRelations";
        /// <summary>
        /// Current user name, set in Init. It is the owner value for profile and favorites rows and
        /// the value matched by the user-permission clause. Parameterised callers substitute an
        /// empty string while it is null.
        /// </summary>
        private string _orgUser;
        /// <summary>
        /// Catalog name parsed from the connection string in Init. It is interpolated into
        /// bracketed three-part names and passed as {0} to the validation scripts.
        /// </summary>
        private string _sqlDbName;
        private string _sqlconnectionString;
        /// <summary>
        /// Lazy match of double-quoted spans, so the input "a" "b" yields two matches rather than
        /// one spanning both. Singleline lets a phrase span line breaks.
        /// </summary>
        private static Regex TextInQuotesRegex = new Regex("\".*?\"", RegexOptions.Compiled | RegexOptions.Singleline);
        /// <summary>
        /// Matches day.month, an optional year, then hour:minute and optional seconds, preceded by
        /// the start of the text or a space. For example it matches " 05.03.2021 14:30".
        /// GetBaseQuery uses it to keep such tokens whole, because their inner space would
        /// otherwise split them into two words.
        /// </summary>
        private static Regex DateWithTimeRegex = new Regex(@"(^| )(0[1-9]|[1-9]|1\d|2\d|3[01])\.(0[1-9]|[1-9]|1[0-2])(\.1899 |\.19\d{2} |\.2\d{3} |\.\d{2} | )([0-9]|0[0-9]|1[0-9]|2[0-3]):(0[0-9]|1\d|2\d|3[\d]|4[\d]|5[\d]|])(:[0-5][0-9]|)");
        /// <summary>
        /// The date-time pattern twice, joined by a hyphen, for ranges such as "01.03.2021
        /// 08:00-05.03.2021 17:00". It is matched before DateWithTimeRegex so that a range is not
        /// taken apart into two single dates.
        /// </summary>
        private static Regex DateTimeRangeRegex = new Regex(@"(^| )(0[1-9]|[1-9]|1\d|2\d|3[01])\.(0[1-9]|[1-9]|1[0-2])(\.1899 |\.19\d{2} |\.2\d{3} |\.\d{2} | )([\d]|0[\d]|1[\d]|2[0-3]):(0[\d]|1\d|2\d|3[\d]|4[\d]|5[\d]|])(:[0-5][\d]|)-(0[1-9]|[1-9]|1\d|2\d|3[01])\.(0[1-9]|[1-9]|1[0-2])(\.1899 |\.19\d{2} |\.2\d{3} |\.\d{2} | )([\d]|0[\d]|1[\d]|2[0-3]):(0[\d]|1\d|2\d|3[\d]|4[\d]|5[\d]|])(:[0-5][\d]| |)", RegexOptions.Compiled);

        /// <summary>
        /// Embedded SQL read when the instance is created. CreateSQlTableStructure reads column 0
        /// of its result as the table name and column 3 as the column name.
        /// </summary>
        private string _columnsWithFullTextIndexSQLCommand = Extensions.ReadResource("braraVio.Search.Resources.SQL.GetFulltextColumns.sql");
        private string _validateTriggerQuery = Extensions.ReadResource("braraVio.Search.Resources.SQL.ValidateTriggerScript.sql");

        /// <summary>
        /// The validation scripts receive the database name through string.Format and are read as
        /// passing when their first column holds "OK".
        /// </summary>
        private string _validateDocumentRelationTableQuery = Extensions.ReadResource("braraVio.Search.Resources.SQL.ValidateTableStructureScript.sql");
        private string _validateProfileTableQuery = Extensions.ReadResource("braraVio.Search.Resources.SQL.ValidateProfileTableScript.sql");
        private string _validateAddonConfigQuery = Extensions.ReadResource("braraVio.Search.Resources.SQL.ValidateAddonConfig.sql");
        /// <summary>
        /// Default favorites XML. LoadFavorites deserializes it and inserts it for a user who has
        /// no stored favorites row.
        /// </summary>
        private string _defaultFavoritesConfigs = Extensions.ReadResource("braraVio.Search.Resources.Configs.DefaultFavorites.xml");
        private string _validateProfileShareQuery = Extensions.ReadResource("braraVio.Search.Resources.SQL.ValidateProfileShareScript.sql");

        /// <summary>
        /// Raw XML of each bundled profile resource, deserialized each time LoadDefaultProfiles
        /// runs.
        /// </summary>
        private IEnumerable<string> _defaultProfiles = Extensions.GetResourcesFromFolder("braraVio.Search.Resources.Profile");
        /// <summary>
        /// Permission group names of the current user, filled in Init. They drive the
        /// group-permission clause and the lookup of profiles shared with a group.
        /// </summary>
        private List<string> _orgPermissionGroups = new List<string>();
        #endregion

        #region Properties

        /// <summary>
        /// List of sql tables that contains at least one user column.
        /// </summary>
        public IList<TableModel> NotEmptyTables => Tables.Where(x => x.UserColumns.Count > 0).ToList();
        /// <summary>
        /// Set in ValidateDocumentTable from the trigger validation script. If the script returns
        /// no rows it stays false.
        /// </summary>
        public bool DatabaseHasDocumentTrigger { get; private set; }

        /// <summary>
        /// One of three conditions that must all hold before GetUniqueRecordIdentifiers runs the
        /// document query.
        /// </summary>
        public bool DatabaseHasDocumentRelations { get; private set; }

        /// <summary>
        /// When true, GetStringQuery emits FREETEXT for full-text indexed columns; otherwise it
        /// emits CONTAINS.
        /// </summary>
        public bool UseFreeText { get; set; }

        /// <summary>
        /// True only when both the profile table and the share table pass validation. When false,
        /// LoadProfiles returns only the built-in defaults and SaveProfile does nothing.
        /// </summary>
        public bool DatabaseHasProfileTable { get; private set; }

        /// <summary>
        /// Gates LoadFavorites and SaveFavorites. When false, both return without touching the
        /// database.
        /// </summary>
        public bool DatabaseHasAddonConfig { get; private set; }

        /// <summary>
        /// Bit mask with bit n set for each tenant whose SqlCookie is n.
        /// GeneratePermissionWhereClause ANDs it with __Org_Tenants.
        /// </summary>
        public int UserTenants { get; private set; }

        /// <summary>
        /// Queried from the host license on every read. Document search requires the "FT" feature.
        /// </summary>
        public bool DatabaseLicenseHasFtFeature => _application.Database.get_LicenseHasFeature("FT");

        /// <summary>
        /// Written by SearchByPrimaryKey in extended mode, so it describes the table of the most
        /// recent extended search.
        /// </summary>
        public bool TableHasNotDefaultWorkspace { get; private set; }

        /// <summary>
        /// Third condition for the document query, next to DatabaseHasDocumentRelations and
        /// DatabaseLicenseHasFtFeature.
        /// </summary>
        public bool SearchDocuments { get; set; }

        /// <summary>
        /// Provider-free connection string used for every SqlConnection the class opens.
        /// </summary>
        public string SqlconnectionString => _sqlconnectionString;

        /// <summary>
        /// List of all sql tables.
        /// </summary>
        public IList<TableModel> Tables { get; private set; } = new List<TableModel>();
        /// <summary>
        /// List of sql relations.
        /// </summary>
        public IList<RelationModel> Relations { get; private set; } = new List<RelationModel>();

        #endregion Properties

        /// <summary>
        /// Uses the given string unchanged as the SqlClient connection string; Init then parses its
        /// Initial Catalog.
        /// </summary>
        public SQlDataBaseProvider(string sqlConnectionString)
        {
            _sqlconnectionString = sqlConnectionString;
            Init();
        }

        /// <summary>
        /// Derives the SqlClient connection string from the host database's connection string,
        /// because SqlConnection does not accept the Provider keyword.
        /// </summary>
        public SQlDataBaseProvider(Application app)
        {
            try
            {
                _application = app;
                // DbConnectionStringBuilder parses the string into keys, so Remove drops Provider
                // wherever it appears and regardless of its case.
                var test = new DbConnectionStringBuilder();
                test.ConnectionString = _application.Database.ConnectionString;
                test.Remove("Provider");
                _sqlconnectionString = test.ConnectionString;

                var conn = _application.Database.ConnectionString;
                var regex = new Regex("Provider=.*?;", RegexOptions.Compiled | RegexOptions.IgnoreCase);
                if (regex.IsMatch(conn))
                {
                    foreach (Match match in regex.Matches(conn))
                    {
                        conn = conn.Replace(match.Value, string.Empty);
                    }
                }
                Init();
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                throw ex;
            }
        }

        /// <summary>
        /// Writes the message in yellow and then restores the previous console color, so later
        /// output keeps its color.
        /// </summary>
        private static void PrintWarningOutput(string message)
        {
            var col = Console.ForegroundColor;
            Console.ForegroundColor = ConsoleColor.Yellow;
            Console.WriteLine(message);
            Console.ForegroundColor = col;
        }

        /// <summary>
        /// Same pattern in red; the color is restored after the write.
        /// </summary>
        private static void PrintErrorOutput(string message)
        {
            var col = Console.ForegroundColor;
            Console.ForegroundColor = ConsoleColor.Red;
            Console.WriteLine(message);
            Console.ForegroundColor = col;
        }

        /// <summary>
        /// Same pattern in green; the color is restored after the write.
        /// </summary>
        private static void PrintGoodOutput(string message)
        {
            var col = Console.ForegroundColor;
            Console.ForegroundColor = ConsoleColor.Green;
            Console.WriteLine(message);
            Console.ForegroundColor = col;
        }

        private static void PrintTimerBasedOutput(TimeSpan t, string message)
        {
        }

        #region Init

        /// <summary>
        /// Builds the model in a fixed order: catalog name, schema, helper-table checks, tenants,
        /// user and groups, host permissions, relations, admin exclusions and finally the change
        /// subscriptions. The later steps look tables up by name in Tables, so
        /// CreateSQlTableStructure must run first.
        /// </summary>
        private void Init()
        {
            try
            {
                // Takes the catalog value up to the next semicolon or the end of the string. For
                // "Data Source=s;Initial Catalog=Db1;..." the name is Db1, and the next line
                // strips any double quotes.
                var m = new Regex("Initial Catalog=(?<name>.*?)(;|$)", RegexOptions.Compiled | RegexOptions.IgnoreCase).Match(_sqlconnectionString);
                if (!m.Success)
                {
                    // Without a catalog name, the three-part names and validation scripts that
                    // follow cannot be built.
                    throw new Exception("Invalid connection string");
                }
                var catalogLocal = m.Groups["name"].Value.Replace("\"", "");
                _sqlDbName = catalogLocal;
                Stopwatch sw = new Stopwatch();
                sw.Start();
                CreateSQlTableStructure();

                var sw2 = new Stopwatch();
                sw2.Start();
                ValidateDocumentTable();
                ValidateAddonConfig();
                // The && short-circuits, so the share table is checked only when the profile table
                // check has passed.
                DatabaseHasProfileTable = ValidateProfileTable() && ValidateProfileShareTable();
                PrintTimerBasedOutput(sw2.Elapsed, $"{sw2.Elapsed} document relations checked");
                sw2.Stop();
                sw2 = null;
                PrintTimerBasedOutput(sw.Elapsed, $"{sw.Elapsed} sql structure created");

                sw.Restart();

                // Set User tenants in SQl Nr
                UserTenants = GetUserTenants();

                // set user
                var user = (_application.Database.Users).CurrentUser;
                // The name of the host's current user becomes the owner and permission identity
                // for every later query in this instance.
                _orgUser = user.Name;
                // Group names are added in host order. Duplicates are kept, and each one produces
                // its own LIKE term in the permission clause.
                user.Permissions.OfType<Permission>().ForEach(x => _orgPermissionGroups.Add(x.Name));

                // set Permissions
                _application.Database.Tables.OfType<Table>().ForEach(t =>
                {
                    var sqlTable = Tables.FirstOrDefault(x => x.Name == t.Name);
                    if (sqlTable == null)
                    {
                        Console.WriteLine($"{t.Name} not found");
                        return;
                    }

                    // Overwrites CanRead as set during schema loading, including the false value
                    // given to tables without a primary key.
                    sqlTable.CanRead = t.CanRead;
                    sqlTable.CanWrite = t.CanWrite;

                    //set Column
                    t.Fields.OfType<Field>().ForEach(f =>
                    {
                        var sqlField = sqlTable.Columns.FirstOrDefault(sf => sf.Name == f.Name);
                        if (sqlField == null)
                        {
                            Console.WriteLine($"{f.Name} not found");
                            return;
                        }

                        // Overwrites the schema default, under which hidden "__Org_" columns were
                        // unreadable, with the host's field permission.
                        sqlField.CanRead = f.CanRead;
                        sqlField.CanWrite = f.CanWrite;
                        // IsDocumentColumn is set only here, from the host field type. Columns the
                        // host does not know keep the model default.
                        sqlField.IsDocumentColumn = f.Type == OrgDbFieldTypesEnum.OrgDbFieldTypeDocument;
                    });
                });
                // relations
                _application.Database.Relations.OfType<Relation>().ForEach(r =>
                {
                    // Tables are matched by name, so either side is null when the host relation
                    // names a table that is not in the schema.
                    var model = new RelationModel
                    {
                        MasterTable = Tables.FirstOrDefault(t => t.Name == r.MasterTable.Name),
                        DetailTable = Tables.FirstOrDefault(t => t.Name == r.DetailTable.Name),
                    };
                    // The index names are used by default. When an index expression uses exactly
                    // one field, that field's name replaces the index name, so an index over the
                    // single field X resolves to column X.
                    var masterFieldName = r.MasterIndex.Name;
                    var detailFieldName = r.DetailIndex.Name;
                    var masterFields = r.MasterIndex.ParserRequest.UsedFields;
                    if (masterFields.Length == 1)
                    {
                        foreach (Field field in masterFields.OfType<Field>())
                        {
                            masterFieldName = field.Name;
                        }
                    }
                    var detailFields = r.DetailIndex.ParserRequest.UsedFields;
                    if (detailFields.Length == 1)
                    {
                        foreach (Field field in detailFields.OfType<Field>())
                        {
                            detailFieldName = field.Name;
                        }
                    }
                    model.MasterColumn = model.MasterTable?.Columns.FirstOrDefault(c => c.Name == masterFieldName);
                    model.DetailColumn = model.DetailTable?.Columns.FirstOrDefault(c => c.Name == detailFieldName);
                    // Only relations whose tables and columns all resolve are kept, so
                    // GenerateJoinQueryToMasterTable can dereference them without null checks.
                    if (model.MasterTable == null || model.DetailTable == null)
                    {
                        return;
                    }
                    if (model.MasterColumn == null || model.DetailColumn == null)
                    {
                        return;
                    }
                    Relations.Add(model);
                });

                // exclude from search
                if (_application.Database.Properties.IsItem("ExcludeFromSearch"))
                {
                    // Admin exclusions are stored as XML in a host database property. They run
                    // after the host permissions, so an exclusion wins over a granted read right.
                    var xmlConfig = _application.Database.Properties["ExcludeFromSearch"].Value as string;
                    AdminExclusion config;
                    var s = new XmlSerializer(typeof(AdminExclusion));
                    using (var stringReader = new StringReader(xmlConfig))
                    {
                        config = (AdminExclusion)s.Deserialize(stringReader);
                    }
                    // A table with Exclude set becomes unreadable as a whole. Otherwise only the
                    // columns that are marked as excluded in that table entry are turned off.
                    config.TablesExclusions.ForEach(x =>
                        {
                            if (x.Exclude)
                            {
                                var table = Tables.FirstOrDefault(t => t.Name == x.Name);
                                if (table != null)
                                {
                                    table.CanRead = false;
                                }
                            }
                            else
                            {
                                x.ColumnExclusions.ForEach(c =>
                                {
                                    if (c.Exclude)
                                    {
                                        // The table is looked up again for each excluded column.
                                        // If the table is unknown, the column entry is ignored.
                                        var tblNew = Tables.FirstOrDefault(t => t.Name == x.Name);
                                        if (tblNew == null)
                                        {
                                            return;
                                        }
                                        var col = tblNew.Columns.FirstOrDefault(cc => cc.Name == c.Name);
                                        if (col != null)
                                        {
                                            col.CanRead = false;
                                        }
                                    }
                                });
                            }
                        });
                }

                PrintTimerBasedOutput(sw.Elapsed, $"{sw.Elapsed} org structure created");
                // Subscribed last. From then on, any IsFavorite change notification from a table,
                // including the changes made by LoadFavorites, calls SaveFavorites.
                Tables.ForEach(x =>
                {
                    x.PropertyChanged += Table_PropertyChanged;
                });
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                throw ex;
            }
        }

        #endregion Init

        #region Public Methods

        /// <summary>
        /// Loads a search profile in the profile tables model.
        /// </summary>
        /// <param name="profile">The search profile to load.</param>
        public void LoadProfile(Profile profile)
        {
            // Tables named in the profile take its Search flag, and any of their columns that the
            // profile does not list are switched off for both search and select. Tables missing
            // from the profile are excluded from search, but their column flags are left as they
            // were.
            Tables.ForEach(x =>
            {
                var tblProfil = profile.TableProfiles.FirstOrDefault(tp => x.Name == tp.Name);
                if (tblProfil != null)
                {
                    x.Search = tblProfil.Search;
                    x.Columns.ForEach(col =>
                    {
                        var colProfil = tblProfil.ColumnProfiles.FirstOrDefault(cp => cp.Name == col.Name);
                        if (colProfil != null)
                        {
                            col.Search = colProfil.Search;
                            col.Select = colProfil.Select;
                        }
                        else
                        {
                            col.Search = false;
                            col.Select = false;
                        }
                    });
                }
                else
                {
                    x.Search = false;
                }
            });
        }

        /// <summary>
        /// Removes every mark row for the cookie. The cookie is an int, so the interpolation
        /// inserts only digits.
        /// </summary>
        public void UnMarkRecords(int cookie)
        {
            //delete
            var queryCommand = $"Delete from [__Org_UserMarks2] where Cookie = {cookie}";
            using (SqlConnection connection = GetConnection())
            {
                connection.Open();
                SqlCommand command = connection.CreateCommand();
                command.CommandText = queryCommand;
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Builds one multi-row INSERT. For cookie 7 and ["A1", "B'2"] the result ends in
        /// VALUES(7,'A1'), (7,'B''2'), with the trailing ", " cut by the Substring below.
        /// </summary>
        public void MarkRecords(int cookie, List<string> recordNumbers)
        {
            var queryCommand = $"INSERT INTO[__Org_UserMarks2] (Cookie, RecordNo)\nVALUES";
            recordNumbers.ForEach(x =>
            {
                queryCommand += $"({cookie},'{EscapeSqlString(x)}'), ";
            });
            queryCommand = queryCommand.Substring(0, queryCommand.Length - 2);
            // insert
            using (SqlConnection connection = GetConnection())
            {
                connection.Open();
                SqlCommand command = connection.CreateCommand();
                command.CommandText = queryCommand;
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Two separate commands, each on its own connection. If the second fails, the profile row
        /// is already deleted.
        /// </summary>
        public void DeleteProfile(Profile profile)
        {
            var query = $"delete from __Org_SearchProfiles where Id = {profile.Id}";
            var query2 = $"delete from __Org_SearchProfilShares where ProfilId = {profile.Id}";
            ExecuteQuery(query);
            ExecuteQuery(query2);
        }

        /// <summary>
        /// Each IsFavorite change rewrites the user's whole favorites list.
        /// </summary>
        private void Table_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "IsFavorite")
            {
                SaveFavorites();
            }
        }

        /// <summary>
        /// Gets the search results for a sql table and a query.
        /// </summary>
        /// <param name="tbl">The sql table.</param>
        /// <param name="query">The search query string.</param>
        /// <returns></returns>
        public TableResult GetTableResults(TableModel tbl, string query)
        {
            return new TableResult(query, tbl, this, null);
        }

        /// <summary>
        /// Returns primary-key values as strings. The primary-key query always runs. The document
        /// query runs in addition only when the table has a searchable, readable document column
        /// and all three document conditions hold, and its results are merged in. Cancelling cts
        /// calls SqlCommand.Cancel on the running command.
        /// </summary>
        public IEnumerable<string> GetUniqueRecordIdentifiers(TableModel tbl, string query, CancellationTokenSource cts)
        {
            try
            {
                var sw = new Stopwatch();
                sw.Start();
                var records = new List<string>();

                var queryStr = GeneratePrimaryKeyQuery(tbl, query);
                // Local runner shared by both queries. An empty command text means the generator
                // produced no query, and it returns null, which the callers skip.
                var func = new Func<string, IEnumerable<string>>(queryCommand =>
                {
                    if (string.IsNullOrEmpty(queryCommand))
                    {
                        return null;
                    }
                    var items = new List<string>();
                    using (SqlConnection connection = GetConnection())
                    {
                        connection.Open();
                        SqlCommand command = connection.CreateCommand();
                        cts?.Token.Register(() =>
                       {
                           command.Cancel();
                       });
                        command.CommandText = queryCommand;
                        // CommandTimeout is measured in seconds, so 10000 allows roughly 2.8
                        // hours.
                        command.CommandTimeout = 10000;
                        SqlDataReader reader = command.ExecuteReader();
                        while (reader.Read())
                        {
                            // Both generated queries select the primary key as their first column.
                            items.Add((reader[0]).ToString());
                        }
                        reader.Close();
                    }
                    return items;
                });
                var primaryRecords = func.Invoke(queryStr);
                if (primaryRecords != null)
                {
                    records.AddRange(primaryRecords);
                }
                // if there's no doc column return
                if (!tbl.Columns.Any(x => x.Search && x.IsDocumentColumn && x.CanRead))
                {
                    // Without a searchable, readable document column, the primary-key matches are
                    // the complete result.
                    PrintTimerBasedOutput(sw.Elapsed, $"search for \"{query}\" in \"{tbl.Name}\" done in {sw.Elapsed} matches: {records.Count}");
                    return records;
                }

                // The document query needs the relation table, the licensed full-text feature and
                // the caller's SearchDocuments opt-in.
                if (DatabaseHasDocumentRelations && DatabaseLicenseHasFtFeature && SearchDocuments)
                {
                    var docRecords = func.Invoke(GenerateDocumentQuery(tbl, query));
                    if (docRecords != null)
                    {
                        // Union removes duplicates, so a record found both by its fields and by a
                        // document appears once.
                        records = records.Union(docRecords).ToList();
                    }
                }
                PrintTimerBasedOutput(sw.Elapsed, $"search for \"{query}\" in \"{tbl.Name}\" with docs done in {sw.Elapsed} matches: {records.Count}");
                return records;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                throw ex;
            }
        }

        /// <summary>
        /// Builds SQL that selects records whose linked documents contain every word and phrase of
        /// the query. It returns an empty string when the query has no terms, or the table lacks a
        /// primary key, __Org_RecordOID or a searchable document column, or __Org_Documents has no
        /// DocText column.
        /// </summary>
        private string GenerateDocumentQuery(TableModel tbl, string query)
        {
            try
            {
                var extRecordNumersList = new List<string>();
                // Quoted phrases are taken out before splitting on spaces. The query foo "bar baz"
                // yields the phrase list ["bar baz"] and the word list ["foo"].
                foreach (Match m in TextInQuotesRegex.Matches(query))
                {
                    extRecordNumersList.Add(m.Value.Replace("\"", string.Empty));
                }
                extRecordNumersList.ForEach(x => query = query.Replace("\"" + x + "\"", " "));
                var recordNumerList = query.Split(' ').Where(x => !string.IsNullOrEmpty(x));
                if (!(recordNumerList.Any() || extRecordNumersList.Any()))
                {
                    return String.Empty;
                }

                var primaryKeyCol = tbl.Columns.FirstOrDefault(x => x.IsPrimaryKey);
                if (primaryKeyCol == null)
                {
                    return String.Empty;
                }

                var recordNoCol = tbl.Columns.Any(x => x.Name == "__Org_RecordOID");
                if (!recordNoCol)
                {
                    return String.Empty;
                }
                IEnumerable<ColumnModel> documentCols = tbl.Columns.Where(c => c.Search && c.CanRead && c.IsDocumentColumn).ToList();
                if (!documentCols.Any())
                {
                    return String.Empty;
                }

                // generate document query
                var queryCommand = $@"select joinedTbl.[{primaryKeyCol.Name}], rel.RecordOID as r, rel.LinkedTable, rel.LinkedColumn
from [{_sqlDbName}].dbo.__Org_Documents as doc
join {_documentRelationTableName} as rel
on rel.DocOID = doc.DocOid
join [{_sqlDbName}].dbo.[{tbl.Name}] as joinedTbl
on joinedTbl.__Org_RecordOID = rel.RecordOID
where LinkedTable = '{tbl.Name}'
";

                // First throws if the database has no __Org_Documents table; the catch below logs
                // the exception and rethrows it.
                var docText = Tables.First(x => x.Name == "__Org_Documents").Columns.FirstOrDefault(x => x.Name == "DocText");
                if (docText == null)
                {
                    return string.Empty;
                }
                // With a full-text index, each term becomes CONTAINS with a double-quoted phrase;
                // without one, it becomes LIKE '%term%'. The terms are ANDed, so a document must
                // hold every term.
                if (docText.HasFullTextIndex)
                {
                    recordNumerList.ForEach(w =>
                        queryCommand += $"and contains(DocText, '\"{EscapeSqlString(w)}\"')\n"
                        );

                    extRecordNumersList.ForEach(q =>
                        queryCommand += $"and contains(DocText, '\"{EscapeSqlString(q)}\"')\n"
                        );
                }
                else
                {
                    recordNumerList.ForEach(w =>
                        queryCommand += $"and DocText like '%{EscapeSqlString(w)}%'\n"
                        );

                    extRecordNumersList.ForEach(q =>
                        queryCommand += $"and DocText like '%{EscapeSqlString(q)}%'\n"
                        );
                }

                // Restricts matches to links made through one of the searchable document columns.
                // For columns A and B this builds "LinkedColumn = 'A' or LinkedColumn = 'B' or ",
                // and the Remove drops the final "or ".
                queryCommand += "and (\n";
                documentCols.ForEach(c =>
                    queryCommand += $"LinkedColumn = '{c.Name}' or "
                    );
                queryCommand = queryCommand.Remove(queryCommand.Length - 3, 3) + "\n)\n";

                // Appends the same permission and tenant filter as the primary-key query; the
                // clause starts with " and".
                var permissionString = GeneratePermissionWhereClause(tbl);

                queryCommand += permissionString;

                return queryCommand;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                throw ex;
            }
        }

        /// <summary>
        /// Does nothing without the profile tables. A name containing "*" marks a built-in profile:
        /// the star is stripped and Id becomes -1, so the profile is saved as a new row owned by
        /// the user. For Id -1, an owner row is inserted and its generated Id is read back through
        /// OUTPUT; then the XML is written in a second command.
        /// </summary>
        public void SaveProfile(Profile profile)
        {
            if (!DatabaseHasProfileTable)
            {
                return;
            }

            try
            {
                if (profile.Name.Contains("*"))
                {
                    profile.Name = profile.Name.Replace("*", "");
                    profile.Id = -1;
                }
                var id = profile.Id;
                string xmlString = string.Empty;

                if (id == -1)
                {
                    using (SqlConnection connection = GetConnection())
                    {
                        connection.Open();
                        SqlCommand command = connection.CreateCommand();
                        command.CommandText = "insert into __Org_SearchProfiles(Owner) OUTPUT inserted.Id values(@owner)";
                        command.Parameters.AddWithValue("@owner", _orgUser ?? string.Empty);
                        SqlDataReader reader = command.ExecuteReader();
                        while (reader.Read())
                        {
                            id = ((int)reader[0]);
                        }
                        profile.Id = id;
                    }
                }

                // Serialized after the Id is known, so the stored XML carries the real Id.
                // LoadProfiles later reads that Id back to find the shares.
                var s = new XmlSerializer(typeof(Config.Profile));
                using (var stringWriter = new StringWriter())
                {
                    using (var writer = XmlWriter.Create(stringWriter))
                    {
                        s.Serialize(writer, profile);
                    }
                    xmlString = stringWriter.ToString();
                }

                using (SqlConnection connection = GetConnection())
                {
                    connection.Open();
                    SqlCommand command = connection.CreateCommand();
                    // The XML goes through NTEXT into the XML column. The id is an int, so the
                    // interpolation adds only digits.
                    command.CommandText = $"update __Org_SearchProfiles set Profil = CAST(CAST(@profil AS NTEXT) AS XML) where Id = {id}";
                    command.Parameters.AddWithValue("@profil", xmlString);
                    // The UPDATE returns no rows; the reader loop only consumes the result.
                    SqlDataReader reader = command.ExecuteReader();
                    while (reader.Read())
                    {
                    }
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                throw;
            }
        }

        /// <summary>
        /// Covers every table and column with Search and Select on. The trailing "*" makes
        /// SaveProfile store it as a new user profile.
        /// </summary>
        public Profile LoadDefaultProfile()
        {
            var profile = new Profile
            {
                Name = "Alles*",
                Owner = _orgUser,
                IsSelected = true
            };
            var list = new List<TableProfile>();

            Tables.ForEach(x =>
            {
                var t = new TableProfile
                {
                    Name = x.Name,
                    Search = true
                };
                var cmc = new List<ColumnProfile>();
                x.Columns.ForEach(c =>
                {
                    var cp = new ColumnProfile();
                    cp.Name = c.Name;
                    cp.Search = true;
                    cp.Select = true;
                    cmc.Add(cp);
                });
                t.ColumnProfiles = cmc;
                list.Add(t);
            });

            profile.TableProfiles = list;
            return profile;
        }

        /// <summary>
        /// Returns "Alles*" followed by each bundled profile, with "*" appended to its name and the
        /// current user set as owner. The list is then ordered by the fixed name list. Names not in
        /// that list, "Alles*" among them, get IndexOf -1 and sort first, and OrderBy keeps their
        /// original relative order.
        /// </summary>
        public List<Profile> LoadDefaultProfiles()
        {
            var result = new List<Profile>();

            var defaultProfile = LoadDefaultProfile();
            result.Add(defaultProfile);

            _defaultProfiles.ForEach(x =>
            {
                var serializer = new XmlSerializer(typeof(Profile));
                using (var stringReader = new StringReader(x))
                {
                    var p = (Profile)serializer.Deserialize(stringReader);
                    p.Owner = _orgUser;
                    p.Name += "*";
                    result.Add(p);
                }
            });

            var sortList = new List<string>
            {
                "Adressen*",
                "Ansprechpartner*",
                "E-Mail*",
                "Vorgänge*",
                "Aktivitäten*",
                "Dokumente*",
                "Vertrieb*",
                "Vertrieb Vorgänge*",
                "Verkaufschancen*",
                "Rechnungen*",
                "Fakturierung Vorgänge*",
                "Telefonnummer*"
            };
            return result.OrderBy(profile => sortList.IndexOf(profile.Name)).ToList();
        }

        /// <summary>
        /// Loads a search profile in which no column is searched or selected.
        /// </summary>
        /// <returns></returns>
        public Profile GetEmptyProfile()
        {
            // Every table is searchable but every column has search and select off, so
            // GetBaseQuery finds no column to query.
            var profile = new Config.Profile
            {
                Name = "Leeres Profil*",
                IsSelected = false,
            };
            var list = new List<Config.TableProfile>();
            Tables.ForEach(x =>
            {
                var t = new Config.TableProfile { Name = x.Name, Search = true };
                var cmc = new List<Config.ColumnProfile>();
                x.Columns.ForEach(c =>
                {
                    var cp = new Config.ColumnProfile();
                    cp.Name = c.Name;
                    cp.Search = false;
                    cp.Select = false;
                    cmc.Add(cp);
                });
                t.ColumnProfiles = cmc;
                list.Add(t);
            });

            profile.TableProfiles = list;
            profile.Owner = _orgUser;
            return profile;
        }

        /// <summary>
        /// Loads all private search profiles and availible shared profiles
        /// </summary>
        /// <returns>Search Profiles</returns>
        public List<Profile> LoadProfiles()
        {
            // Without the profile tables, only the defaults are returned. Otherwise the user's own
            // profiles with their shares come first, then the profiles shared with the user or the
            // user's groups, then the defaults.
            var profiles = new List<Profile>();
            try
            {
                if (!DatabaseHasProfileTable)
                {
                    return this.LoadDefaultProfiles();
                }

                using (SqlConnection connection = GetConnection())
                {
                    connection.Open();
                    SqlCommand command = connection.CreateCommand();
                    command.CommandText = "select Profil from __Org_SearchProfiles where Owner = @owner";
                    command.Parameters.AddWithValue("@owner", _orgUser ?? string.Empty);
                    SqlDataReader reader = command.ExecuteReader();
                    while (reader.Read())
                    {
                        var xmlString = reader[0] as string;

                        var serializer = new XmlSerializer(typeof(Config.Profile));
                        using (var stringReader = new StringReader(xmlString))
                        {
                            var p = (Config.Profile)serializer.Deserialize(stringReader);
                            // The owner is replaced by the current user, whatever the XML holds.
                            p.Owner = _orgUser;

                            //get shared users and groups.
                            var queryCommand = $"select [User], [Group] from __Org_SearchProfilShares where ProfilId = {p.Id}";
                            using (SqlConnection con = GetConnection())
                            {
                                con.Open();
                                SqlCommand cmd = con.CreateCommand();
                                cmd.CommandText = queryCommand;
                                SqlDataReader rdr = cmd.ExecuteReader();
                                while (rdr.Read())
                                {
                                    var shareUser = rdr[0] as string;
                                    var shareGroup = rdr[1] as string;
                                    if (!string.IsNullOrEmpty(shareUser))
                                    {
                                        p.Shares.Users.Add(shareUser);
                                    }
                                    if (!string.IsNullOrEmpty(shareGroup))
                                    {
                                        p.Shares.Groups.Add(shareGroup);
                                    }
                                }
                            }
                            profiles.Add(p);
                        }
                    }
                }
                profiles.AddRange(this.LoadSharedProfiles());
                profiles.AddRange(this.LoadDefaultProfiles());
                return profiles;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                throw;
            }
        }

        /// <summary>
        /// First collects the profile Ids shared with the user's name or any of the user's groups,
        /// then loads those profiles unless the user owns them, marking each one as shared and
        /// unselected.
        /// </summary>
        internal List<Profile> LoadSharedProfiles()
        {
            try
            {
                var sharedProfiles = new List<Profile>();
                using (SqlConnection connection = GetConnection())
                {
                    connection.Open();
                    SqlCommand command = connection.CreateCommand();
                    // Builds "[User] = @user or [Group] = @group0 or [Group] = @group1 or ", and
                    // the Substring removes the last "or ". With no groups, only "[User] = @user "
                    // remains.
                    var query = "select ProfilId from __Org_SearchProfilShares where [User] = @user or ";
                    command.Parameters.AddWithValue("@user", _orgUser ?? string.Empty);
                    var groupIndex = 0;
                    _orgPermissionGroups.ForEach(x =>
                    {
                        var parameterName = "@group" + groupIndex++;
                        command.Parameters.AddWithValue(parameterName, x ?? string.Empty);
                        query += $"[Group] = {parameterName} or ";
                    });
                    query = query.Substring(0, query.Length - 3);
                    command.CommandText = query;
                    SqlDataReader reader = command.ExecuteReader();
                    List<int> ids = new List<int>();
                    while (reader.Read())
                    {
                        ids.Add((int)reader[0]);
                    }
                    reader.Close();
                    // Nothing is shared with the user, so the second query is skipped.
                    if (!ids.Any())
                    {
                        return sharedProfiles;
                    }

                    // Skipping the user's own profiles keeps them from appearing twice next to the
                    // first step of LoadProfiles. The Ids [3, 8] give "(Id = '3' or Id = '8' )",
                    // and SQL Server converts the quoted digits to int.
                    query = "select Profil, Owner from __Org_SearchProfiles where [Owner] <> @user and (";
                    ids.ForEach(x =>
                    {
                        query += $"Id = '{x}' or ";
                    });
                    query = query.Substring(0, query.Length - 3) + ")";
                    SqlCommand loadCommand = connection.CreateCommand();
                    loadCommand.CommandText = query;
                    loadCommand.Parameters.AddWithValue("@user", _orgUser ?? string.Empty);
                    reader = loadCommand.ExecuteReader();
                    while (reader.Read())
                    {
                        var xmlString = reader[0] as string;
                        var owner = reader[1] as string;

                        var serializer = new XmlSerializer(typeof(Profile));
                        using (var stringReader = new StringReader(xmlString))
                        {
                            var p = (Profile)serializer.Deserialize(stringReader);
                            p.Owner = owner;
                            p.IsHidden = false;
                            p.IsShared = true;
                            p.IsSelected = false;
                            sharedProfiles.Add(p);
                        }
                    }
                }
                return sharedProfiles;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                throw;
            }
        }

        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// Both scripts run in sequence on one connection. The first reader is closed before the
        /// second command, since only one reader may be open. If a script returns several rows the
        /// last row decides, and with no rows the flag stays false.
        /// </summary>
        private void ValidateDocumentTable()
        {
            try
            {
                var queryString = string.Format(_validateDocumentRelationTableQuery, _sqlDbName);
                using (SqlConnection connection = GetConnection())
                {
                    connection.Open();
                    SqlCommand command = connection.CreateCommand();
                    command.CommandText = queryString;
                    SqlDataReader reader = command.ExecuteReader();
                    while (reader.Read())
                    {
                        DatabaseHasDocumentRelations = (reader[0] as string) == "OK";
                    }
                    reader.Close();

                    // Unlike the other validation scripts, the trigger script is used as read,
                    // without formatting in the database name.
                    queryString = _validateTriggerQuery;

                    SqlCommand trigCommand = connection.CreateCommand();
                    trigCommand.CommandText = queryString;
                    reader = trigCommand.ExecuteReader();
                    while (reader.Read())
                    {
                        DatabaseHasDocumentTrigger = (reader[0] as string) == "OK";
                    }
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                throw;
            }
        }

        /// <summary>
        /// The answer comes from the first row. A script that returns no rows yields false.
        /// </summary>
        private bool ValidateProfileShareTable()
        {
            try
            {
                var queryString = string.Format(_validateProfileShareQuery, _sqlDbName);
                using (SqlConnection connection = GetConnection())
                {
                    connection.Open();
                    SqlCommand command = connection.CreateCommand();
                    command.CommandText = queryString;
                    SqlDataReader reader = command.ExecuteReader();
                    while (reader.Read())
                    {
                        return (reader[0] as string) == "OK" ? true : false;
                    }
                    reader.Close();
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                throw;
            }
            return false;
        }

        /// <summary>
        /// Same pattern as ValidateProfileShareTable: the first row decides, and no rows yields
        /// false.
        /// </summary>
        private bool ValidateProfileTable()
        {
            try
            {
                var queryString = string.Format(_validateProfileTableQuery, _sqlDbName);
                using (SqlConnection connection = GetConnection())
                {
                    connection.Open();
                    SqlCommand command = connection.CreateCommand();
                    command.CommandText = queryString;
                    SqlDataReader reader = command.ExecuteReader();
                    while (reader.Read())
                    {
                        return (reader[0] as string) == "OK" ? true : false;
                    }
                    reader.Close();
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                throw;
            }
            return false;
        }

        /// <summary>
        /// The last row decides; with no rows, DatabaseHasAddonConfig stays false.
        /// </summary>
        private void ValidateAddonConfig()
        {
            try
            {
                var queryString = string.Format(_validateAddonConfigQuery, _sqlDbName);
                using (SqlConnection connection = GetConnection())
                {
                    connection.Open();
                    SqlCommand command = connection.CreateCommand();
                    command.CommandText = queryString;
                    SqlDataReader reader = command.ExecuteReader();
                    while (reader.Read())
                    {
                        DatabaseHasAddonConfig = (reader[0] as string) == "OK";
                    }
                    reader.Close();
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                throw;
            }
        }

        /// <summary>
        /// Creates the sql table structur from sql information_scheme
        /// </summary>
        private void CreateSQlTableStructure()
        {
            // Four schema queries run in order: base tables, full-text columns, primary keys, then
            // all columns. Each column is attached to its table by name. Finally the list is
            // sorted, and tables without a primary key are made unreadable.
            using (SqlConnection connection = GetConnection())
            {
                connection.Open();
                SqlCommand command = connection.CreateCommand();

                //Get Tablesnames with Tabletype Base
                command.CommandText = $"SELECT TABLE_NAME FROM [{_sqlDbName}].INFORMATION_SCHEMA.Tables where TABLE_TYPE = 'BASE TABLE'";
                SqlDataReader reader = command.ExecuteReader();
                while (reader.Read())
                {
                    var tableName = (string)reader[0];
                    Tables.Add(new TableModel()
                    {
                        Name = tableName
                    });
                }
                reader.Close();

                //Collect columns mit fullTextIndex
                command = connection.CreateCommand();
                command.CommandText = _columnsWithFullTextIndexSQLCommand;
                reader = command.ExecuteReader();
                // Creates an empty list whose element type is the anonymous type, so that rows of
                // the same shape can be added in the loop.
                var colsWithFullTextIndex = Enumerable.Empty<object>().Select(r => new { TableName = "", ColumnName = "" }).ToList();
                while (reader.Read())
                {
                    colsWithFullTextIndex.Add(new
                    {
                        TableName = (string)reader[0],
                        ColumnName = (string)reader[3],
                    });
                }
                reader.Close();

                // primary keys
                command = connection.CreateCommand();
                // This query has no catalog prefix and runs in the connection's default database.
                // A composite key gives several entries, so one table can have several
                // IsPrimaryKey columns. Callers then take the first in column order.
                command.CommandText =
                    $"SELECT Col.Column_Name, Tab.TABLE_NAME from INFORMATION_SCHEMA.TABLE_CONSTRAINTS Tab, INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE Col WHERE Col.Constraint_Name = Tab.Constraint_Name AND Col.Table_Name = Tab.Table_Name AND Constraint_Type = 'PRIMARY KEY'";
                reader = command.ExecuteReader();
                // The list starts with an entry that has empty names, which fixes the anonymous
                // type; that entry matches no real column.
                var primaryKeys = new[] { new { Column = "", Table = "" } }.ToList();
                while (reader.Read())
                {
                    primaryKeys.Add(new
                    {
                        Column = (string)reader[0],
                        Table = (string)reader[1]
                    });
                }
                reader.Close();

                //Get Columnnames, Tables, Datatypes and HasFulltextIndex
                command = connection.CreateCommand();
                // CHARACTER_MAXIMUM_LENGTH is only read for Text columns when MaxLenght is set
                // below.
                command.CommandText = $@"select TABLE_NAME, COLUMN_NAME, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH from [{_sqlDbName}].INFORMATION_SCHEMA.COLUMNS";
                reader = command.ExecuteReader();
                while (reader.Read())
                {
                    // The flags are derived from the name and type. Any "__Org_" column is hidden
                    // except the listed system columns, and the listed long-text column names,
                    // compared in lower case, are left out of the default selection while staying
                    // searchable.
                    ColumnModel column = new ColumnModel
                    {
                        Table = (string)reader[0],
                        Name = (string)reader[1],
                        TypeString = (string)reader[2],
                        IsUnique = ((string)reader[2] == "uniqueidentifier"),
                        HasFullTextIndex = colsWithFullTextIndex.Any(x => x.TableName == (string)reader[0] && x.ColumnName == (string)reader[1]),
                        Type = ((string)reader[2]).GetTypeFromString(),
                        IsOrgGroupPermissionColumn = ((string)reader[1]).StartsWith("__Org_ReadPerm_"),
                        IsOrgUserPermissionColumn = ((string)reader[1]).StartsWith("__Org_ReadUser_"),
                        IsHiddenColumn = ((string)reader[1]).StartsWith("__Org_") &&
                                         !(((string)reader[1]).Equals("__Org_RecordOID", StringComparison.CurrentCultureIgnoreCase)
                                         || ((string)reader[1]).Equals("__Org_RecordNo", StringComparison.CurrentCultureIgnoreCase)
                                         || ((string)reader[1]).Equals("__Org_Tenants", StringComparison.CurrentCultureIgnoreCase)
                                         || ((string)reader[1]).Equals("__Org__Alarm", StringComparison.CurrentCultureIgnoreCase)
                                         || ((string)reader[1]).Equals("__Org__OSEP_MessageID", StringComparison.CurrentCultureIgnoreCase)
                                         || ((string)reader[1]).Equals("__Org_ReadUser_Adressen", StringComparison.CurrentCultureIgnoreCase)
                                         || ((string)reader[1]).Equals("__Org_ReadPerm_Adressen", StringComparison.CurrentCultureIgnoreCase)),// hide sensibile org fileds
                        Select = ((string)reader[1]).ToLower() != "doctext" && // remove some memo fields from the view
                                      ((string)reader[1]).ToLower() != "memo" &&
                                      ((string)reader[1]).ToLower() != "inhalt" &&
                                      ((string)reader[1]).ToLower() != "fehlerbeschreibung" &&
                                      ((string)reader[1]).ToLower() != "beschreibung",
                        IsPrimaryKey = primaryKeys.Any(p => (p.Table == (string)reader[0] && p.Column == (string)reader[1]))
                    };
                    // Readable by default unless hidden; Init later replaces this with the host's
                    // field permission.
                    column.CanRead = !column.IsHiddenColumn;
                    // A length of -1 marks a max-size character type and becomes int.MaxValue.
                    // Non-text columns get -1.
                    column.MaxLenght = (column.Type == SQLFieldType.Text) ? ((int)reader[3] == -1) ? int.MaxValue : (int)reader[3] : -1;
                    Tables.Where(x => x.Name == column.Table).ForEach(t => t.Columns.Add(column));
                }
                reader.Close();

                // Replaces the list with a sorted copy. This happens before the later Init steps,
                // so every lookup and subscription uses the sorted instance.
                Tables = Tables.OrderBy(x => x.Name).ToList();

                // tables without a primary key are not readable
                Tables.Where(x => !x.Columns.Any(c => c.IsPrimaryKey)).ForEach(x => x.CanRead = false);
            }
        }

        /// <summary>
        /// A new connection for each call. Every caller disposes it with using, and SqlClient
        /// pooling reuses the physical connections.
        /// </summary>
        private SqlConnection GetConnection()
        {
            return new SqlConnection(_sqlconnectionString);
        }

        /// <summary>
        /// Any apostrophe in the query yields an empty string, which GetUniqueRecordIdentifiers
        /// treats as no primary-key results. Otherwise the query selects the first primary-key
        /// column without brackets and appends the search and permission clause from GetBaseQuery.
        /// When GetBaseQuery returns empty, the whole query is empty.
        /// </summary>
        private string GeneratePrimaryKeyQuery(TableModel table, string query)
        {
            // disable quotes
            if (query.Contains('\''))
            {
                return "";
            }

            var builder = new StringBuilder();
            builder.Append($"select {table.Columns.First(x => x.IsPrimaryKey).Name}");
            return GetBaseQuery(builder, table, query);
        }

        private string GeneratePrimaryKeyToRecordQuery(TableModel table)
        {
            var qbuilder = new StringBuilder();
            var columns = table.Columns.GetSelectableColumns().ToList();
            if (!columns.Any())
            {
                return string.Empty;
            }
            StringBuilder joinBuilder = new StringBuilder();
            var hasJoin = GenerateJoinQueryToMasterTable(table, joinBuilder);
            qbuilder.Append($@"select ");
            // A true result with an empty join builder means the table is Adressen itself, so no
            // join and no Adressname column are added.
            if (hasJoin && joinBuilder.Length > 0)
            {
                qbuilder.Append("[Adressen].[Name] as Adressname, ");
            }
            columns.ForEach(x =>
            {
                qbuilder.Append($@"[{table.Name}].[{x.Name}], ");
            });
            // Drops the ", " after the last column.
            qbuilder.Remove(qbuilder.Length - 2, 2);
            qbuilder.AppendLine($@" from [{table.Name}] ");
            if (hasJoin && joinBuilder.Length > 0)
            {
                qbuilder.AppendLine($@"{joinBuilder}");
            }
            qbuilder.AppendLine($@"where [{table.Name}].[{table.Columns.First(x => x.IsPrimaryKey).Name}] ");
            qbuilder.Append("= @key");
            return qbuilder.ToString();
        }

        /// <summary>
        /// Walks the relations from detail to master and appends one inner join per step until
        /// Adressen is reached. If a table's first relation as detail has Adressen as master, one
        /// join is added and the result is true. A chain that ends somewhere else returns false,
        /// and the caller then ignores the builder.
        /// </summary>
        private bool GenerateJoinQueryToMasterTable(TableModel detailTable, StringBuilder sbQuery)
        {
            if (detailTable.Name == "Adressen")
            {
                return true;
            }
            var relation = Relations.FirstOrDefault(r => r.DetailTable.Name == detailTable.Name);
            if (relation == null)
            {
                return false;
            }
            sbQuery.Append($"inner join [{relation.MasterTable.Name}] on [{relation.DetailTable.Name}].[{relation.DetailColumn.Name}] = [{relation.MasterTable.Name}].[{relation.MasterColumn.Name}] ");

            if (relation.MasterTable.Name == "Adressen")
            {
                return true;
            }
            else
            {
                return GenerateJoinQueryToMasterTable(relation.MasterTable, sbQuery);
            }
        }

        /// <summary>
        /// Appends "from [T] where (" and then one parenthesised group per word; inside a group the
        /// date, number and text conditions over all matching columns are ORed. Groups are ANDed,
        /// each phrase adds one more group, and the permission clause follows. With text column
        /// Name, the words Mayer and Berlin give roughly "([Name] like N'%Mayer%') and ([Name] like
        /// N'%Berlin%')".
        /// </summary>
        private string GetBaseQuery(StringBuilder builder, TableModel table, string query)
        {
            SQLConditionOptions options = null;

            #region Table

            // The "--" SQL comments end at the newlines, so they do not swallow the clause that
            // follows.
            builder.Append($"\n--table\n from [{table.Name}] \n--search part\nwhere (");

            #endregion Table

            #region Remove Phrases

            var phraseList = new List<string>();
            // Phrases are removed from the text and replaced by a space before any word splitting.
            foreach (Match m in TextInQuotesRegex.Matches(query))
            {
                phraseList.Add(m.Value.Replace("\"", string.Empty));
            }
            phraseList.ForEach(x => query = query.Replace("\"" + x + "\"", " "));

            #endregion Remove Phrases

            //We have a space as seprator between the search words.
            var wordList = new List<string>();
            //Check for Datetime Ranges.
            var dtRanges = DateTimeRangeRegex.Matches(query);

            // Ranges are removed from the query before single date-times are matched, so a range
            // is not also matched as two dates. A match keeps its leading space when it is not at
            // the start of the text.
            if (dtRanges.Count > 0)
            {
                foreach (Match m in dtRanges)
                {
                    wordList.Add(m.Value);
                    query = query.Replace(m.Value, string.Empty);
                }
            }
            var dts = DateWithTimeRegex.Matches(query);
            if (dts.Count > 0)
            {
                foreach (Match m in dts)
                {
                    wordList.Add(m.Value);
                    query = query.Replace(m.Value, string.Empty);
                }
            }
            // The remaining text is split on single spaces, and the empty pieces left by repeated
            // spaces are dropped.
            wordList.AddRange(query.Split(' ').Where(x => !string.IsNullOrEmpty(x)));

            // No words and no phrases means no search condition, so no query is produced.
            if (!wordList.Any() && !phraseList.Any())
            {
                return string.Empty;
            }

            #region Search Words

            // Each word must match in at least one column. A word that fits no column type adds no
            // group and does not narrow the result.
            wordList.ForEach(word =>
            {
                var dQ = GetDateQuery(word, table);

                //On Digits
                var digitQueryString = GetDigitQuery(word, table);

                //On Text
                var stringQueryString = GetStringQuery(word, table);

                if (string.IsNullOrEmpty(dQ) &&
                    string.IsNullOrEmpty(digitQueryString) &&
                    string.IsNullOrEmpty(stringQueryString))
                {
                    return;
                }
                if (!string.IsNullOrEmpty(dQ))
                {
                    builder.Append(dQ + " or ");
                }
                if (!string.IsNullOrEmpty(digitQueryString))
                {
                    builder.Append(digitQueryString + " or ");
                }
                if (!string.IsNullOrEmpty(stringQueryString))
                {
                    builder.Append(stringQueryString + " or ");
                }

                // Removes the "or " that follows the last condition appended for this word.
                builder.Remove(builder.Length - 3, 3);
                if (options != null && options.Conditions.Any())
                {
                    builder.Append("\n--search part\n");
                    builder.Append(" and ");
                    options.Conditions.ForEach(x =>
                    {
                        switch (table.Columns.First(c => c.Name == x.Key).Type)
                        {
                            case SQLFieldType.Date:
                                builder.Append($"[{x.Key}] = '{x.Value}' and ");
                                break;

                            case SQLFieldType.Digit:
                                builder.Append($"[{x.Key}] = {x.Value} and ");
                                break;

                            case SQLFieldType.Text:
                                builder.Append($"[{x.Key}] = '{x.Value}' and ");
                                break;
                        }
                    });
                    builder.Remove(builder.Length - 4, 4);
                }
                // Closes this word's group and opens the next one. The final ") and (" is trimmed
                // below.
                builder.Append(") and (");
            });

            phraseList.ForEach(phrase =>
            {
                // Phrases use LIKE without wildcards, so on columns without a full-text index a
                // phrase must equal the whole value. Indexed columns use CONTAINS or FREETEXT with
                // the quoted phrase.
                var stringQueryString = GetStringQuery(phrase, table, false);
                if (string.IsNullOrEmpty(stringQueryString))
                {
                    return;
                }
                builder.Append(stringQueryString);
                builder.Append(") and (");
            });

            // Every term was dropped, so the clause would be empty and no query is returned.
            if (builder.ToString().EndsWith("where ("))
            {
                return string.Empty;
            }

            // Removes 6 of the 7 characters of the final ") and (", keeping the ")" that closes
            // the last group.
            builder.Remove(builder.Length - 6, 6);

            #endregion Search Words

            #region Permissions

            // The permission clause starts with " and", so it is ANDed onto the search part.
            var permissionString = GeneratePermissionWhereClause(table);

            builder.Append(permissionString);

            #endregion Permissions

            return builder.ToString();
        }

        #region Column Queries

        /// <summary>
        /// Applies only when the word parses as a decimal in the current culture. It ORs one
        /// equality per searchable, readable numeric column, skipping group-permission columns.
        /// </summary>
        private string GetDigitQuery(string phrase, TableModel table)
        {
            var builder = new StringBuilder();
            #region Numbers

            decimal queryNumber = 0;
            if (decimal.TryParse(phrase, out queryNumber))
            {
                var numCols = table.Columns.Where(x => x.Type == SQLFieldType.Digit
                                                       && !x.IsOrgGroupPermissionColumn
                                                       && x.CanRead
                                                       && x.Search);
                if (!numCols.Any())
                {
                    return string.Empty;
                }
                numCols.ForEach(x =>
                {
                    // The decimal separator is forced to a dot for SQL. In a comma culture "3,5"
                    // parses to 3.5, prints as "3,5" and is emitted as 3.5.
                    builder.Append($"[{x.Name}] = {queryNumber.ToString().Replace(",", ".")} or ");
                });

                builder.Remove(builder.Length - 3, 3);

                #endregion Numbers
            }
            return builder.ToString();
        }

        /// <summary>
        /// The same test as the inline check in GetUniqueRecordIdentifiers.
        /// </summary>
        private bool TableHasDocumentColumns(TableModel model)
        {
            return model.Columns.Any(x => x.Search && x.CanRead && x.IsDocumentColumn);
        }

        /// <summary>
        /// ORs conditions over the searchable, readable text columns, skipping group-permission
        /// columns. Plain columns get LIKE, phonetic columns get DoubleMetaPhone plus SOUNDEX, and
        /// full-text columns get CONTAINS or FREETEXT. Its words and phrases come only through
        /// GetBaseQuery from GeneratePrimaryKeyQuery, which stops on any apostrophe in the query.
        /// </summary>
        private string GetStringQuery(string phrase, TableModel table, bool usePlaceHolder = true)
        {
            var builder = new StringBuilder();
            var stringCols = table.Columns.Where(x =>
                                (x.Type == SQLFieldType.Text
                                 && !x.IsOrgGroupPermissionColumn
                                 && x.CanRead
                                 && x.Search));
            if (!stringCols.Any())
            {
                return string.Empty;
            }

            //There's no full text index; normal like-operator

            var noFullTextIndexCols = stringCols.Where(x => !x.HasFullTextIndex && !x.UsePhonetic);
            // With usePlaceHolder, the word is wrapped in % wildcards, so it can match anywhere in
            // the value.
            if (noFullTextIndexCols.Any())
            {
                noFullTextIndexCols.ForEach(x =>
                {
                    if (usePlaceHolder)
                    {
                        builder.Append($"[{x.Name}] like N'%{phrase}%' or ");
                    }
                    else
                    {
                        builder.Append($"[{x.Name}] like N'{phrase}' or ");
                    }
                });
            }

            //phonetic search
            stringCols.Where(x => x.UsePhonetic).ForEach(x =>
            {
                // A phonetic column matches only when both the DoubleMetaPhone codes and the
                // SOUNDEX codes agree. The dbo.DoubleMetaPhone function must exist in the
                // database.
                builder.Append($"(dbo.DoubleMetaPhone([{x.Name}]) = dbo.DoubleMetaPhone(N'{phrase}') and SOUNDEX([{x.Name}]) = SOUNDEX(N'{phrase}')) or ");
            });

            //Full Text Search.
            if (UseFreeText)
            {
                // FREETEXT matches on meaning-based word forms rather than the exact phrase that
                // CONTAINS requires.
                stringCols.Where(x => x.HasFullTextIndex).ForEach(x =>
                {
                    builder.Append($"Freetext([{x.Name}], N'\"{phrase}\"') or ");
                });
            }
            else
            {
                stringCols.Where(x => x.HasFullTextIndex).ForEach(x =>
                {
                    // Trailing whitespace is trimmed before CONTAINS, and the trimmed value is
                    // kept for the following columns.
                    phrase = phrase.TrimEnd();
                    builder.Append($"CONTAINS([{x.Name}], N'\"{phrase}\"') ");
                    builder.Append($"or ");
                });
            }

            // Each column in the list falls into at least one branch above, so there is always a
            // final "or " to remove.
            builder.Remove(builder.Length - 3, 3);
            return builder.ToString();
        }

        /// <summary>
        /// A word that parses as one date-time is matched against each searchable, readable date
        /// column. In a day.month.year culture, "05.03.2021" spans 2021-03-05T00:00:00 to
        /// 2021-03-05T23:59:59, and a time with non-zero seconds is matched exactly. The "s" format
        /// gives the sortable yyyy-MM-ddTHH:mm:ss form.
        /// </summary>
        private string GetDateQuery(string phrase, TableModel table)
        {
            var builder = new StringBuilder();

            #region Dates

            DateTime dt = DateTime.MinValue;
            if (DateTime.TryParse(phrase, out dt))
            {
                // SqlDateTime.MinValue is 1753-01-01. Earlier dates are skipped because datetime
                // columns cannot hold them.
                if (dt >= System.Data.SqlTypes.SqlDateTime.MinValue.Value)
                {
                    var cols = table.Columns.Where(x => x.Type == SQLFieldType.Date && x.CanRead && x.Search);
                    if (!cols.Any())
                    {
                        return string.Empty;
                    }

                    DateTime end = GetMaximizedDateTime(dt);
                    // GetMaximizedDateTime returns the input unchanged only when it has non-zero
                    // seconds, so the condition becomes an exact equality.
                    if (end == dt)
                    {
                        cols.ForEach(x =>
                        {
                            builder.Append($" [{x.Name}] = '{dt:s}'  or ");
                        });
                    }
                    else
                    {
                        cols.ForEach(x =>
                        {
                            builder.Append($" ([{x.Name}] >= '{dt:s}' and [{x.Name}] <= '{end:s}') or ");
                        });
                    }

                    builder.Remove(builder.Length - 3, 3);
                }
            }

            // Ranges split on '-'. Both ends must parse, and the end is widened. For example,
            // "01.03.2021 08:00-05.03.2021 17:00" runs from 08:00:00 on the first date to 17:59:59
            // on the second.
            if (phrase.Contains("-"))
            {
                var s = phrase.Split('-');
                DateTime dtStart = DateTime.MinValue;
                DateTime dtEnd = DateTime.MinValue;
                if (DateTime.TryParse(s[0], out dtStart) && DateTime.TryParse(s[1], out dtEnd))
                {
                    if (dtStart >= System.Data.SqlTypes.SqlDateTime.MinValue.Value &&
                          dtEnd >= System.Data.SqlTypes.SqlDateTime.MinValue.Value)
                    {
                        var cols = table.Columns.Where(x => x.Type == SQLFieldType.Date && x.CanRead && x.Search);
                        DateTime end = GetMaximizedDateTime(dtEnd);
                        if (!cols.Any())
                        {
                            return string.Empty;
                        }

                        cols.ForEach(x =>
                        {
                            builder.Append($" ([{x.Name}] >= '{dtStart:s}' and [{x.Name}] <= '{end:s}') or ");
                        });

                        builder.Remove(builder.Length - 3, 3);
                    }
                }
            }

            #endregion Dates

            return builder.ToString();
        }

        /// <summary>
        /// Creates the SQl Permission clause.
        /// </summary>
        /// <param name="table">The sql table.</param>
        /// <returns></returns>
        private string GeneratePermissionWhereClause(TableModel table)
        {
            // Builds " and (groups or users)" followed by the tenant test. Each group column must
            // hold one of the user's groups as a space-separated word, or be empty, and all group
            // columns are ANDed. Each user column must hold the user name as a word, and those are
            // ANDed as well.
            var builder = new StringBuilder();
            //Groups
            var permissionGroups = table.Columns.Where(x => x.IsOrgGroupPermissionColumn);
            //Users
            var permissionUsers = table.Columns.Where(x => x.IsOrgUserPermissionColumn);

            // The opening text is added only when the table has permission columns; the closing
            // ")" is added further down on the same condition.
            if (permissionGroups.Any() || permissionUsers.Any())
            {
                builder.Append("\n--permission part\n");
                builder.Append(" and (");
            }

            //All Permissiongroups of a sql table
            if (permissionGroups.Any())
            {
                builder.Append("(");
                permissionGroups.ForEach(x =>
                {
                    if (_orgPermissionGroups.Any())
                    {
                        _orgPermissionGroups.ForEach(p =>
                        {
                            // Padding the column and the pattern with spaces makes only whole
                            // names match. For group A, the value "A B" matches, but "AB" does
                            // not.
                            builder.Append($"' ' + {x.Name} + ' ' like '% {EscapeSqlString(p)} %' or ");
                        });
                    }
                    // An empty group column counts as readable by everyone. The Remove after the
                    // loop cuts "and (" from the last ") and (" and keeps its ")".
                    builder.Append($"[{x.Name}] = '') and (");
                });
                builder.Remove(builder.Length - 5, 5);
            }

            if (permissionUsers.Any())
            {
                if (permissionGroups.Any())
                {
                    builder.Append("\nor (");
                }
                else
                {
                    // With no group columns, the user part stands alone inside the outer
                    // parentheses.
                    builder.Append("\n (");
                }

                permissionUsers.ForEach(x =>
                {
                    builder.Append($"' ' + {x.Name} + ' ' like '% {EscapeSqlString(_orgUser)} %' and ");
                });

                // Removes the last "and " left by the loop.
                builder.Remove(builder.Length - 4, 4);
                builder.Append(")");
            }
            if (builder.Length > 0)
            {
                builder.Append(")");
            }

            // Appended to every table's clause. With tenant cookies 0 and 2 the mask is 5, so rows
            // whose __Org_Tenants has bit 0 or bit 2 set pass.
            builder.Append($" and __Org_Tenants & {UserTenants} > 0 ");
            return builder.ToString();
        }

        /// <summary>
        /// Adds 2 to the power of each tenant's SqlCookie. Cookies 0 and 2 give 1 + 4 = 5; two
        /// tenants with the same cookie would add that value twice.
        /// </summary>
        private int GetUserTenants()
        {
            var tenants = 0;
            foreach (Tenant tenant in _application.Database.Users.CurrentUser.Tenants)
            {
                tenants = tenants + (int)Math.Pow(2, tenant.SqlCookie);
            }
            return tenants;
        }

        #endregion Column Queries

        #endregion Private Methods

        /// <summary>
        /// SET SHOWPLAN_XML ON makes the server return the estimated plan as XML instead of running
        /// the query. It has to be the only statement in its batch, so it runs as a separate
        /// command, and it is switched off again on the same connection.
        /// </summary>
        public async Task<string> GetUniqueRecordIdentifiersExecutionPlan(TableModel tbl, string query)
        {
            return await Task.Run(() =>
            {
                try
                {
                    string plan = String.Empty;

                    var queryCommand = GeneratePrimaryKeyQuery(tbl, query);

                    using (SqlConnection connection = GetConnection())
                    {
                        connection.Open();
                        SqlCommand command = connection.CreateCommand();
                        command.CommandText = "SET SHOWPLAN_XML ON";
                        command.ExecuteNonQuery();
                        command.CommandText = queryCommand;
                        SqlDataReader reader = command.ExecuteReader();
                        while (reader.Read())
                        {
                            plan = reader.GetValue(0) as string;
                        }
                        reader.Close();
                        command.CommandText = "SET SHOWPLAN_XML OFF";
                        command.ExecuteNonQuery();
                    }
                    return plan;
                }
                catch (Exception ex)
                {
                    Log.Error(ex);
                    throw;
                }
            });
        }

        /// <summary>
        /// Runs the one-key record query once per key on one open connection, and turns each row
        /// into an ExpandoObject keyed by column name. The Api flag adds a _GetRecordOID callback,
        /// and the Extendet flag adds the key, the table model and a _ShowRecord action. The flags
        /// are tested bitwise, so both can apply at once.
        /// </summary>
        public async Task<List<object>> SearchByPrimaryKey(TableModel tbl, IEnumerable<string> keys, ResultTypeEnum type)
        {
            return await Task.Run(() =>
            {
                try
                {
                    var sw = new Stopwatch();
                    sw.Start();
                    var result = new List<object>();
                    var sqlQuery = GeneratePrimaryKeyToRecordQuery(tbl);
                    using (SqlConnection connection = GetConnection())
                    {
                        connection.Open();

                        keys.ForEach(k =>
                        {
                            SqlCommand command = connection.CreateCommand();
                            command.CommandText = sqlQuery;
                            // An empty query means the table has no selectable columns, so no key
                            // yields rows.
                            if (string.IsNullOrEmpty(sqlQuery))
                            {
                                return;
                            }
                            command.Parameters.AddWithValue("@key", k ?? string.Empty);
                            command.CommandTimeout = 10000;
                            SqlDataReader reader = command.ExecuteReader();
                            while (reader.Read())
                            {
                                var entry = new System.Dynamic.ExpandoObject() as IDictionary<string, object>;
                                for (var index = 0; index < reader.FieldCount; index++)
                                {
                                    // Column names become dictionary keys, including Adressname
                                    // when the join to Adressen is used.
                                    entry.Add(reader.GetName(index), reader[index]);
                                }
                                if ((type & ResultTypeEnum.Api) == ResultTypeEnum.Api)
                                {
                                    entry.Add("_GetRecordOID", new Func<string>(() =>
                                    {
                                        // Blocks the calling thread until the OID lookup
                                        // completes.
                                        return this.GetRecordOidFromPrimaryKey(tbl, k).Result;
                                    }));
                                }
                                if ((type & ResultTypeEnum.Extendet) == ResultTypeEnum.Extendet)
                                {
                                    entry.Add("_PrimaryKey", k);
                                    entry.Add("_Table", tbl);
                                    entry.Add("_ShowRecord", new Action(() =>
                                    {
                                        // Navigation runs on the thread pool. It happens only when
                                        // the table is already active or has a DefaultWorkspace
                                        // property. When another table is active, it switches to
                                        // the default workspace before finding the record by its
                                        // braced GUID.
                                        Task.Run(async () =>
                                        {
                                            var orgTbl = _application.Database.Tables[tbl.Name];
                                            if (_application.ActiveTable?.Name == tbl.Name || orgTbl.Properties.IsItem("DefaultWorkspace"))
                                            {
                                                var guid = await GetRecordOidFromPrimaryKey(tbl, k);
                                                if (_application.ActiveTable?.Name != tbl.Name)
                                                {
                                                    var workspace = _application.Workspaces[orgTbl.Properties["DefaultWorkspace"].Value];

                                                    if (_application.Workspaces.IsItem(workspace))
                                                    {
                                                        _application.Workspaces.ActiveWorkspace = workspace;
                                                    }
                                                }
                                                orgTbl.FindOid("{" + guid + "}");
                                            }
                                        });
                                    }));
                                }
                                result.Add(entry);
                            }
                            reader.Close();
                        });
                    }

                    // Records whether the searched table lacks a DefaultWorkspace, in which case
                    // _ShowRecord can only navigate while the table is already active.
                    if ((type & ResultTypeEnum.Extendet) == ResultTypeEnum.Extendet)
                    {
                        if (_application.Database.Tables[tbl.Name].Properties.IsItem("DefaultWorkspace"))
                        {
                            TableHasNotDefaultWorkspace = false;
                        }
                        else
                        {
                            TableHasNotDefaultWorkspace = true;
                        }
                    }
                    // keys.Count() enumerates the keys again.
                    PrintTimerBasedOutput(sw.Elapsed, $"search for \"{keys.Count()}\"keys in \"{tbl.Name}\" done in {sw.Elapsed}");
                    return result;
                }
                catch (Exception ex)
                {
                    Log.Error(ex);
                    throw;
                }
            });
        }

        /// <summary>
        /// Looks up all keys with one OR query. It throws when the number of OIDs returned differs
        /// from the number of keys, which happens with a missing key or a key listed twice. Without
        /// ORDER BY, the OIDs come back in server order, not key order.
        /// </summary>
        public async Task<List<string>> GetRecordOidsFromPrimaryKeys(TableModel tbl, List<string> keys)
        {
            try
            {
                var result = new List<string>();
                var primaryKeyColumn = tbl.Columns.First(x => x.IsPrimaryKey).Name;
                var queryCommand = $"select __Org_RecordOID from [{tbl.Name}] where ";

                keys.ForEach(k =>
                {
                    queryCommand += $"[{primaryKeyColumn}] = '{EscapeSqlString(k)}' or ";
                });
                // Cuts the final "or " from the last key condition.
                queryCommand = queryCommand.Substring(0, queryCommand.Length - 3);

                using (SqlConnection con = GetConnection())
                {
                    con.Open();
                    SqlCommand cmd = con.CreateCommand();
                    cmd.CommandText = queryCommand;
                    SqlDataReader reader = cmd.ExecuteReader();
                    while (await reader.ReadAsync())
                    {
                        var guidValue = reader[0];
                        // __Org_RecordOID is read as a Guid and returned without braces;
                        // _ShowRecord adds them before calling FindOid.
                        result.Add(((Guid)guidValue).ToString());
                    }
                }
                if (result.Count != keys.Count)
                {
                    throw new Exception("key count does not match records");
                }
                return result;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                throw ex;
            }
        }

        /// <summary>
        /// Parameterised single-key lookup. It returns an empty string when no row matches, and if
        /// several rows match the last one wins.
        /// </summary>
        public async Task<string> GetRecordOidFromPrimaryKey(TableModel tbl, string key)
        {
            try
            {
                var primaryKeyColumn = tbl.Columns.First(x => x.IsPrimaryKey).Name;
                var queryCommand = $"select __Org_RecordOID from [{tbl.Name}] where [{primaryKeyColumn}] = @key";
                var result = string.Empty;
                using (SqlConnection con = GetConnection())
                {
                    con.Open();
                    SqlCommand cmd = con.CreateCommand();
                    cmd.CommandText = queryCommand;
                    cmd.Parameters.AddWithValue("@key", key ?? string.Empty);
                    SqlDataReader reader = cmd.ExecuteReader();
                    while (await reader.ReadAsync())
                    {
                        var guidValue = reader[0];
                        result = ((Guid)guidValue).ToString();
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                throw;
            }
        }

        /// <summary>
        /// Widens a date-time to the end of the least precise unit the input shows. Midnight
        /// becomes 23:59:59 the same day, 17:00 becomes 17:59:59, 08:30 becomes 08:30:59, and a
        /// time with non-zero seconds is returned unchanged.
        /// </summary>
        private static DateTime GetMaximizedDateTime(DateTime dt)
        {
            TimeSpan time = TimeSpan.Zero;
            if (dt.TimeOfDay == TimeSpan.Zero)
            {
                return dt.Add(new TimeSpan(23, 59, 59));
            }

            if (dt.Second == 0)
            {
                time = time.Add(new TimeSpan(0, 0, 59));
            }
            else
            {
                return dt.Add(time);
            }

            if (dt.Minute == 0)
            {
                time = time.Add(new TimeSpan(0, 59, 0));
            }
            else
            {
                return dt.Add(time);
            }

            if (dt.Hour == 0)
            {
                time = time.Add(new TimeSpan(23, 0, 0));
            }
            return dt.Add(time);
        }

        #region Favorites

        /// <summary>
        /// Reads the user's favorites XML. If there is none, the bundled defaults are used and
        /// inserted as the user's row, which SaveFavorites later updates. Every table named in the
        /// list is then marked as a favorite, and unknown names are ignored.
        /// </summary>
        public void LoadFavorites()
        {
            if (!DatabaseHasAddonConfig)
            {
                return;
            }

            FavoritesConfig addonConfig = null;
            using (SqlConnection connection = GetConnection())
            {
                connection.Open();
                SqlCommand command = connection.CreateCommand();
                command.CommandText = "select xml from [__Org_AddonSettings] where Owner = @owner and [Addon] = 'braraVio.Search.Favorites'";
                command.Parameters.AddWithValue("@owner", _orgUser ?? string.Empty);
                SqlDataReader reader = command.ExecuteReader();
                while (reader.Read())
                {
                    var xmlString = reader[0] as string;
                    var s = new XmlSerializer(typeof(FavoritesConfig));
                    using (var stringReader = new StringReader(xmlString))
                    {
                        addonConfig = (FavoritesConfig)s.Deserialize(stringReader);
                    }
                }
            }
            // No stored row was found; the defaults are deserialized and then inserted for this
            // user.
            if (addonConfig == null)
            {
                var s = new XmlSerializer(typeof(FavoritesConfig));
                using (var stringReader = new StringReader(_defaultFavoritesConfigs))
                {
                    addonConfig = (FavoritesConfig)s.Deserialize(stringReader);
                }

                using (SqlConnection connection = GetConnection())
                {
                    connection.Open();
                    SqlCommand command = connection.CreateCommand();
                    command.CommandText = "insert into [__Org_AddonSettings](Owner, Addon, xml) OUTPUT inserted.Id values(@owner, 'braraVio.Search.Favorites', CAST(CAST(@xml AS NTEXT) AS XML))";
                    command.Parameters.AddWithValue("@owner", _orgUser ?? string.Empty);
                    command.Parameters.AddWithValue("@xml", _defaultFavoritesConfigs ?? string.Empty);
                    SqlDataReader reader = command.ExecuteReader();
                    while (reader.Read())
                    {
                    }
                }
            }
            // Each IsFavorite assignment may raise the change that Init subscribed to, and so
            // rewrite the stored list through SaveFavorites.
            addonConfig.Favorites.ForEach(x =>
            {
                var table = Tables.FirstOrDefault(t => x == t.Name);
                if (table == null)
                {
                    return;
                }
                table.IsFavorite = true;
            });
        }

        /// <summary>
        /// Serializes the names of every table currently marked as favorite and updates the user's
        /// row. The command only updates, so if no row exists it changes nothing; LoadFavorites
        /// creates that row.
        /// </summary>
        public void SaveFavorites()
        {
            if (!DatabaseHasAddonConfig)
            {
                return;
            }
            FavoritesConfig config = new FavoritesConfig();

            var xmlString = string.Empty;
            config.Favorites.AddRange(Tables.Where(x => x.IsFavorite).Select(x => x.Name));

            var s = new XmlSerializer(typeof(FavoritesConfig));
            using (var stringWriter = new StringWriter())
            {
                using (var writer = XmlWriter.Create(stringWriter))
                {
                    s.Serialize(writer, config);
                }
                xmlString = stringWriter.ToString();
            }

            using (SqlConnection connection = GetConnection())
            {
                connection.Open();
                SqlCommand command = connection.CreateCommand();
                command.CommandText = "update [__Org_AddonSettings] set xml=CAST(CAST(@xml AS NTEXT) AS XML) where Owner = @owner and Addon = 'braraVio.Search.Favorites'";
                command.Parameters.AddWithValue("@xml", xmlString);
                command.Parameters.AddWithValue("@owner", _orgUser ?? string.Empty);
                SqlDataReader reader = command.ExecuteReader();
                while (reader.Read())
                {
                }
            }
        }

        #endregion Favorites

        #region Shares

        public void AddUserShareToProfile(int id, IEnumerable<string> addedUsers)
        {
            if (!addedUsers.Any()) { return; }
            var query = "insert into [__Org_SearchProfilShares]([User], ProfilId) values ";
            var parameters = new List<SqlParameter>();
            addedUsers.ForEach(x =>
            {
                var parameterName = "@p" + parameters.Count;
                parameters.Add(new SqlParameter(parameterName, x ?? string.Empty));
                query += $"({parameterName},{id}), ";
            });
            query = query.Substring(0, query.Length - 2);
            ExecuteQuery(query, parameters.ToArray());
        }

        /// <summary>
        /// Same as AddUserShareToProfile, but fills the Group column instead of User.
        /// </summary>
        public void AddGroupShareToProfile(int id, IEnumerable<string> addedGroups)
        {
            if (!addedGroups.Any()) { return; }
            var query = "insert into [__Org_SearchProfilShares]([Group], ProfilId) values ";
            var parameters = new List<SqlParameter>();
            addedGroups.ForEach(x =>
            {
                var parameterName = "@p" + parameters.Count;
                parameters.Add(new SqlParameter(parameterName, x ?? string.Empty));
                query += $"({parameterName},{id}), ";
            });
            query = query.Substring(0, query.Length - 2);
            ExecuteQuery(query, parameters.ToArray());
        }

        public void RemoveUserShareFromProfile(int id, IEnumerable<string> removedUsers)
        {
            if (!removedUsers.Any()) { return; }
            var query = $"delete from [__Org_SearchProfilShares] where ProfilId = {id} and (";
            var parameters = new List<SqlParameter>();
            removedUsers.ForEach(x =>
            {
                var parameterName = "@p" + parameters.Count;
                parameters.Add(new SqlParameter(parameterName, x ?? string.Empty));
                query += "[User] = " + parameterName + " or ";
            });
            query = query.Substring(0, query.Length - 3) + ")";
            ExecuteQuery(query, parameters.ToArray());
        }

        /// <summary>
        /// Same as RemoveUserShareFromProfile, matching on the Group column.
        /// </summary>
        public void RemoveGroupShareFromProfile(int id, IEnumerable<string> removedGroups)
        {
            if (!removedGroups.Any()) { return; }
            var query = $"delete from [__Org_SearchProfilShares] where ProfilId = {id} and (";
            var parameters = new List<SqlParameter>();
            removedGroups.ForEach(x =>
            {
                var parameterName = "@p" + parameters.Count;
                parameters.Add(new SqlParameter(parameterName, x ?? string.Empty));
                query += "[Group] = " + parameterName + " or ";
            });
            query = query.Substring(0, query.Length - 3) + ")";
            ExecuteQuery(query, parameters.ToArray());
        }

        #endregion Shares

        #region General

        /// <summary>
        /// Opens its own connection for each call. The SqlParameter objects are attached to this
        /// command, so they cannot be added to another command afterwards.
        /// </summary>
        private void ExecuteQuery(string query, params SqlParameter[] parameters)
        {
            using (SqlConnection connection = GetConnection())
            {
                connection.Open();
                SqlCommand command = connection.CreateCommand();
                command.CommandText = query;
                command.Parameters.AddRange(parameters);
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Doubles single quotes so the value fits inside a '...' literal. A null stays null and
        /// interpolates as an empty string.
        /// </summary>
        private static string EscapeSqlString(string value)
        {
            return value?.Replace("'", "''");
        }

        #endregion General

        #region Copy
        /// <summary>
        /// Copies the profile by serializing it to XML and reading it back, so the copy shares no
        /// lists with the source. The Id, owner, shared state, name and shares are then reset, and
        /// SaveProfile inserts the copy as a new row when the profile tables exist. A "*" in the
        /// new name is stripped by SaveProfile.
        /// </summary>
        public Profile CopyProfile(Profile profile, string name)
        {
            var xmlString = "";
            var s = new XmlSerializer(typeof(Config.Profile));
            using (var stringWriter = new StringWriter())
            {
                using (var writer = XmlWriter.Create(stringWriter))
                {
                    s.Serialize(writer, profile);
                }
                xmlString = stringWriter.ToString();
            }
            Profile result = null;
            s = new XmlSerializer(typeof(Config.Profile));
            using (var stringReader = new StringReader(xmlString))
            {
                result = (Config.Profile)s.Deserialize(stringReader);
                result.Id = -1;
                result.Owner = _orgUser;
                result.IsShared = false;
                result.Name = name;
                result.Shares = new Config.Share();
            }
            this.SaveProfile(result);
            return result;
        }
        #endregion
    }
}
