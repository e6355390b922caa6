/*
 * Shows a report in a COM-visible WinForms control with day-stepping date controls, either as a
 * local .rdlc report filled from SQL table-valued functions or as a report-server report.
 * RefreshReport is the entry point: InitializeDashboard resolves the connection string, user name,
 * tenant bitmask and permission list, InitializeReport configures the viewer, and only then is the
 * viewer refreshed. For local reports each data set function string gets its placeholders
 * substituted, and GetReportDataSet may expand it into several functions, checks entity and field
 * read rights for each, and can join a database-generated read condition. Every failure is
 * appended to an on-screen label and logged, and each date change reruns the whole chain.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Drawing;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using log4net;
using Microsoft.Reporting.WinForms;
using braraVio.CRM.Dashboard.Properties;
using braraVio.Interop.DbServer;

namespace braraVio.CRM.Dashboard
{
    /// <summary>
    /// This class represents a dashboard control that can be hosted in a html site via the object element.
    /// </summary>
    [ComVisible(true)]
    [ProgId("braraVio.CRM.Dashboard")]
    [Guid(ClassId)]
    [ClassInterface(ClassInterfaceType.None)]
    [ComDefaultInterface(typeof(IDashboardControl))]
    public class DashboardControl : UserControl, IDashboardControl
    {
        /// <summary>
        /// The Guid attribute on the class uses ClassId, so changing it changes the COM class
        /// identity registered for the ProgId.
        /// </summary>
        public const string ClassId = "605AFF14-7F6F-4EF7-BF01-9C5B33DDF18D";
        public const string InterfaceId = "5D6E9921-CDAE-470C-B5D2-066218713330";
        public const string EventsId = "4C2957F4-BF01-49FB-8526-9F78D40AA008";

        #region Fields

        /// <summary>
        /// The logger is named after the declaring type; the null-conditional yields a null type if
        /// GetCurrentMethod returns null.
        /// </summary>
        private static readonly ILog _logger = LogManager.GetLogger(MethodBase.GetCurrentMethod()?.DeclaringType);

        /// <summary>
        /// Cleared at the start of InitializeReport and set only after every configuration step
        /// succeeded; RefreshReport refreshes the viewer only when it is true.
        /// </summary>
        private bool _isReportInitialized;
        /// <summary>
        /// Bitmask with bit SqlCookie set for each tenant of the current user, e.g. cookies 1 and 3
        /// give 2 + 8 = 10; it is computed once and then reused because SetUserTenants returns
        /// early while it is above zero.
        /// </summary>
        private int _userTenants;
        /// <summary>
        /// Semicolon-terminated permission names such as "A;B;", built once and passed to the read
        /// condition function.
        /// </summary>
        private string _userPermissions;
        /// <summary>
        /// Assigned only when Database is set; otherwise it stays null and is passed that way as
        /// FullNameParameter.
        /// </summary>
        private string _fullName;

        private IContainer components;
        private ReportViewer reportViewer;
        private Button buttonDayForward;
        private Button buttonDayBack;
        private DateTimePicker datePicker;
        private Label labelErrorOutput;
        private Button buttonClearErrorLog;

        #endregion

        #region COM registration

        /// <summary> 
        /// This function will register this control with the given key in COM 
        /// </summary> 
        [EditorBrowsable(EditorBrowsableState.Never)]
        [ComRegisterFunction]
        public static void Register(Type t)
        {
            // The ComRegisterFunction attribute makes COM registration call this when the assembly
            // is registered; the work is delegated to ComRegistration.
            ComRegistration.RegisterControl(t);
        }

        /// <summary> 
        /// This function  will unregister this control with the given key in COM 
        /// </summary> 
        [EditorBrowsable(EditorBrowsableState.Never)]
        [ComUnregisterFunction]
        public static void Unregister(Type t)
        {
            ComRegistration.UnregisterControl(t);
        }

        #endregion

        #region constructors

        /// <summary> 
        /// Constructor that initializes the dialog 
        /// </summary> 
        public DashboardControl()
        {
            // Creates the child controls and wires their event handlers, so it must run before
            // anything touches datePicker, reportViewer or the error label.
            InitializeComponent();
        }

        #endregion

        #region public properties

        /// <summary>
        /// Property that sets the Report Server Url.
        /// </summary>
        public string ReportServerUrl { get; set; }

        /// <summary>
        /// Property that sets the Report Path.
        /// </summary>
        public string ReportPath { get; set; }

        /// <summary>
        /// Property that sets the connection string.
        /// </summary>
        public string ConnectionString { get; set; }

        /// <summary>
        /// Property that sets the report dataset names (e.g. date1;date2).
        /// </summary>
        public string DataSetNames { get; set; }

        /// <summary>
        /// Property that sets the report dataset functions (e.g. ufnDate1(@UserName,@UserTenants,@SelectedDate);ufnDate2(@UserName,@UserTenants,@SelectedDate)).
        /// </summary>
        public string DataSetFunctions { get; set; }

        /// <summary>
        /// Property that sets the refresh time (if greater 0) in minutes.
        /// </summary>
        public int RefreshTime { get; set; }

        /// <summary>
        /// Show the toolbar of the report (if true) or not (if false).
        /// </summary>
        public bool ShowToolBar { get; set; }

        /// <summary>
        /// Property that sets the user name.
        /// </summary>
        public string UserName { get; set; }

        /// <summary>
        /// Property that sets the Database.
        /// </summary>
        public Database Database { get; set; }

        #endregion

        #region public methods

        /// <summary>
        /// Method that initializes the report.
        /// </summary>
        public void RefreshReport()
        {
            // Every exception is caught here so none escapes to the hosting page; only the message
            // is shown and logged.
            try
            {
                // Each preparation step reports its own failure, so this just stops without
                // refreshing.
                if (!InitializeDashboard())
                {
                    return;
                }

                // InitializeReport can return early with _isReportInitialized still false, which
                // the next check relies on.
                InitializeReport();

                if (_isReportInitialized)
                {
                    reportViewer.RefreshReport();
                }
            }
            catch (Exception exception)
            {
                ShowErrorLog(exception.Message);
                _logger.Error(exception.Message);
            }
        }

        #endregion

        #region private methods

        /// <summary>
        /// Method that initializes the report.
        /// </summary>
        private bool InitializeDashboard()
        {
            // The connection string is normalized first, before any step that later queries SQL;
            // the steps run in this order and the first failure ends the chain.
            if (!PrepareConnectionString())
            {
                return false;
            }

            if (!SetUserName())
            {
                return false;
            }

            if (!SetUserTenants())
            {
                return false;
            }

            if (!SetUserPermissions())
            {
                return false;
            }

            // Checked after the user data is resolved; a non-empty path also keeps the Substring
            // call in InitializeReport away from null.
            if (string.IsNullOrWhiteSpace(ReportPath))
            {
                ShowErrorLog("ReportPath property ist not set.");
                _logger.Warn("ReportPath property ist not set.");
                return false;
            }

            return true;
        }

        private void InitializeReport()
        {
            // Reset drops the previous report definition and data sources so a rerun after a date
            // change starts fresh; removing the handler before adding it keeps exactly one
            // Hyperlink subscription across repeated calls.
            reportViewer.Reset();
            reportViewer.ZoomMode = ZoomMode.PageWidth;
            reportViewer.Hyperlink -= ReportViewer_Hyperlink;
            reportViewer.Hyperlink += ReportViewer_Hyperlink;
            reportViewer.ShowToolBar = ShowToolBar;
            // Cleared before any early return so a failed rerun does not refresh with a
            // half-applied configuration.
            _isReportInitialized = false;

            // The last five characters choose local versus server processing case-insensitively,
            // e.g. "a.RDLC" gives ".rdlc" and runs locally; a path shorter than five characters
            // makes Substring throw, which RefreshReport catches and shows.
            if (ReportPath.Substring(ReportPath.Length - 5).ToLower() == ".rdlc")
            {
                // Report on local filesystem

                if (!System.IO.File.Exists(ReportPath))
                {
                    ShowErrorLog("Report file not found: " + ReportPath);
                    _logger.Warn("Report file not found: " + ReportPath);
                    return;
                }

                try
                {
                    reportViewer.LocalReport.EnableHyperlinks = true;
                    reportViewer.LocalReport.EnableExternalImages = true;
                    reportViewer.LocalReport.ReportPath = ReportPath;
                    reportViewer.ProcessingMode = ProcessingMode.Local;
                    reportViewer.LocalReport.DataSources.Clear();

                    // The same formatted string feeds both the DateParameter report parameter and
                    // the @SelectedDate placeholder, so report and queries see one date.
                    var selectedDate = datePicker.Value.ToString("yyyy.MM.dd");

                    // The report must declare these three parameter names; otherwise SetParameters
                    // throws and the catch below reports it.
                    var parameterList = new ReportParameter[3];
                    parameterList[0] = new ReportParameter("DateParameter", selectedDate);
                    parameterList[1] = new ReportParameter("UserNameParameter", UserName);
                    parameterList[2] = new ReportParameter("FullNameParameter", _fullName);
                    reportViewer.LocalReport.SetParameters(parameterList);

                    // Names and functions are paired by position after splitting on ';', so a ';'
                    // inside a function string shifts every later pair.
                    var dataSetNameList = DataSetNames.Split(';');
                    // Placeholders are replaced as text: the user name is wrapped in single quotes
                    // with inner quotes doubled (ab'c becomes 'ab''c'), the tenant bitmask is
                    // quoted (10 becomes '10') and the date is quoted; a null DataSetFunctions
                    // throws here and is caught below.
                    var dataSetFunctionList = DataSetFunctions
                        .Replace("@UserName", "'" + UserName?.Replace("'", "''") + "'")
                        .Replace("@UserTenants", $"'{_userTenants}'")
                        .Replace("@SelectedDate", "'" + selectedDate + "'")
                        .Split(';');

                    // For example two names and three functions bind no data source at all and
                    // leave the report uninitialized.
                    if (dataSetNameList.Length != dataSetFunctionList.Length)
                    {
                        ShowErrorLog($"Number of data set names ({dataSetNameList.Length}) does not match number of data set functions ({dataSetFunctionList.Length})!");
                        _logger.Warn($"Number of data set names ({dataSetNameList.Length}) does not match number of data set functions ({dataSetFunctionList.Length})!");
                        return;
                    }

                    // Data sources added before a failing iteration stay attached, but the catch
                    // still leaves _isReportInitialized false.
                    for (int i = 0; i < dataSetNameList.Length; i++)
                    {
                        var reportDataSource = new ReportDataSource(dataSetNameList[i]);
                        var reportDataSet = GetReportDataSet(dataSetFunctionList[i]);

                        // GetReportDataSet adds an empty table when nothing was read, so each
                        // named source still gets a table and the report shows no rows for it.
                        if (reportDataSet.Tables.Count > 0)
                        {
                            reportDataSource.Value = reportDataSet.Tables[0];
                        }
                        reportViewer.LocalReport.DataSources.Add(reportDataSource);
                    }
                }
                catch (Exception exception)
                {
                    ShowErrorLog(exception.Message);
                    _logger.Error(exception);
                    return;
                }
            }
            else
            {
                // Report Server

                if (string.IsNullOrWhiteSpace(ReportServerUrl))
                {
                    ShowErrorLog("ReportServerUrl ist not set.");
                    _logger.Warn("ReportServerUrl ist not set.");
                    return;
                }

                try
                {
                    reportViewer.ServerReport.ReportPath = ReportPath;
                    reportViewer.ProcessingMode = ProcessingMode.Remote;
                    // The report server is accessed with the current Windows user's credentials.
                    reportViewer.ServerReport.ReportServerCredentials.NetworkCredentials = CredentialCache.DefaultCredentials;
                    // A malformed URL makes the Uri constructor throw, which is caught and logged
                    // together with the URL.
                    reportViewer.ServerReport.ReportServerUrl = new Uri(ReportServerUrl);
                }
                catch (Exception exception)
                {
                    ShowErrorLog(exception.Message);
                    _logger.Error("Wrong ReportServerUrl: " + ReportServerUrl + Environment.NewLine + exception.Message);
                    return;
                }
            }

            _isReportInitialized = true;
        }

        /// <summary>
        /// Splits a function string such as "dbo.ufnX('a','10','d') WHERE Col = 1" into name
        /// "dbo.ufnX", arguments from the first '(' through the first ')' ("('a','10','d')") and a
        /// clause starting at the first "where" found anywhere in the string; a string without '('
        /// makes Substring throw, which InitializeReport catches.
        /// </summary>
        private DataSet GetReportDataSet(string dataSetFunction)
        {
            var dataSet = new DataSet();
            var entityList = new System.Collections.Generic.List<string>();
            var sqlFunctionName = dataSetFunction.Substring(0, dataSetFunction.IndexOf("(", StringComparison.Ordinal));
            var sqlFunctionArguments = dataSetFunction.Substring(dataSetFunction.IndexOf("(", StringComparison.Ordinal), dataSetFunction.IndexOf(")", StringComparison.Ordinal) - dataSetFunction.IndexOf("(", StringComparison.Ordinal) + 1);
            var whereClause = string.Empty;

            if (dataSetFunction.IndexOf("where", StringComparison.InvariantCultureIgnoreCase) > -1)
            {
                whereClause = dataSetFunction.Substring(dataSetFunction.IndexOf("where", StringComparison.InvariantCultureIgnoreCase));
            }

            // A function that references only objects whose names start with "ufn" is queried
            // through each of those functions; otherwise the schema prefix is stripped, e.g.
            // "dbo.ufnX" gives "ufnX", and a name without '.' is kept whole because IndexOf
            // returns -1.
            if (ConsistsOfFunctionQueries(sqlFunctionName))
            {
                entityList = GetEntityList(sqlFunctionName);
            }
            else
            {
                entityList.Add(sqlFunctionName.Substring(sqlFunctionName.IndexOf(".", StringComparison.Ordinal) + 1));
            }

            foreach (var entity in entityList)
            {
                try
                {
                    // Each entity is queried under the dbo schema whatever schema the original
                    // string named.
                    var udfName = "dbo." + entity;

                    // Entities without read permission are skipped without a message, so their
                    // rows are simply absent.
                    if (HasReadPermission(udfName))
                    {
                        // The function is run once with the same arguments to learn which table
                        // its rows come from; ExecuteScalar takes the first grouped TableName and
                        // returns null when the function yields no rows.
                        var tableName = GetTableName(udfName + sqlFunctionArguments);
                        var readCondition = string.Empty;

                        if (!string.IsNullOrEmpty(tableName))
                        {
                            readCondition = GetReadCondition(tableName);
                        }

                        string sqlCommandText;

                        // With a read condition, function rows are joined to their table on the
                        // record id; "WHERE 1=1" stands in for a missing clause so the read
                        // condition is always appended after a WHERE.
                        if (!string.IsNullOrEmpty(readCondition))
                        {
                            var readWhereClause = string.IsNullOrEmpty(whereClause) ? "WHERE 1=1" : AddUdfNameToColumns(entity, whereClause);
                            sqlCommandText = "SELECT * FROM " + udfName + sqlFunctionArguments + " ft INNER JOIN dbo." + tableName + " t ON ft.RecordOID = t.__Org_RecordOID " + readWhereClause + " " + readCondition;
                        }
                        else
                        {
                            // Without a read condition the function is read with only the parsed
                            // where clause appended.
                            sqlCommandText = "SELECT * FROM " + udfName + sqlFunctionArguments + whereClause;
                        }

                        using (var connection = new SqlConnection(ConnectionString))
                        {
                            using (var adapter = new SqlDataAdapter(new SqlCommand(sqlCommandText, connection)))
                            {
                                // Fill opens and closes the connection itself; every entity is
                                // filled into the same default table mapping, so rows from several
                                // entities accumulate in the data set's first table.
                                adapter.Fill(dataSet);
                            }
                        }
                    }
                }
                catch (Exception exception)
                {
                    // A failing entity is reported and the loop continues with the next one.
                    ShowErrorLog(exception.Message);
                    _logger.Error(exception);
                }
            }

            // Guarantees at least one table so InitializeReport always has Tables[0] to bind.
            if (dataSet.Tables.Count == 0)
            {
                dataSet.Tables.Add("EmptyTable");
            }

            return dataSet;
        }

        /// <summary>
        /// Prefixes column names of the function's result with the "ft" alias, e.g. "WHERE Status =
        /// 1" becomes "WHERE ft.Status = 1", so names that also exist in the joined table resolve
        /// to the function; only names with a space on both sides are rewritten.
        /// </summary>
        private string AddUdfNameToColumns(string sqlFunctionName, string whereClause)
        {
            try
            {
                var columnNameList = GetColumnNameList(sqlFunctionName);

                // With no known columns (including when the lookup failed) the clause is returned
                // unchanged.
                if (columnNameList.Count == 0)
                {
                    return whereClause;
                }

                foreach (var columnName in columnNameList)
                {
                    whereClause = whereClause.Replace(" " + columnName + " ", " ft." + columnName + " ");
                }
            }
            catch (Exception exception)
            {
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
            }

            return whereClause;
        }

        // A failure is shown and logged by GetReportDataSet, which skips the entity.
        private string GetTableName(string sqlFunction)
        {
            // Reads the TableName column produced by the function itself; GROUP BY removes
            // repeats, and if several tables appear only the first one returned is used.
            var sqlCommandText = "SELECT TableName FROM " + sqlFunction + " GROUP BY TableName";

            using (var connection = new SqlConnection(ConnectionString))
            {
                connection.Open();
                return new SqlCommand(sqlCommandText, connection).ExecuteScalar()?.ToString();
            }
        }

        // A failure is shown and logged by GetReportDataSet, which skips the entity, so no
        // unfiltered query runs.
        private string GetReadCondition(string tableName)
        {
            // The row-level filter text comes from a database function given the table, user and
            // permission list; a null or empty result leaves the query unfiltered by the join
            // path.
            var sqlCommandText = "SELECT [org].[GenerateSQLReadCondition] (@TableName, @UserName, @UserPermissions)";

            using (var connection = new SqlConnection(ConnectionString))
            {
                connection.Open();
                var command = new SqlCommand(sqlCommandText, connection);
                command.Parameters.AddWithValue("@TableName", tableName ?? string.Empty);
                command.Parameters.AddWithValue("@UserName", UserName ?? string.Empty);
                command.Parameters.AddWithValue("@UserPermissions", _userPermissions ?? string.Empty);
                return command.ExecuteScalar()?.ToString();
            }
        }

        /// <summary>
        /// Returns true only when the function references at least one object and every referenced
        /// name starts with "ufn" (case-sensitive); a failed lookup yields an empty list and
        /// therefore false.
        /// </summary>
        private bool ConsistsOfFunctionQueries(string sqlFunctionName)
        {
            if (string.IsNullOrEmpty(sqlFunctionName))
            {
                return false;
            }

            var entityList = GetEntityList(sqlFunctionName);

            if (entityList == null || entityList.Count == 0)
            {
                return false;
            }

            return entityList.All(entity => entity.StartsWith("ufn"));
        }

        /// <summary>
        /// When Database is set and reports an OLE DB table type, its connection string replaces
        /// the ConnectionString property; otherwise the property must already hold one, and an
        /// empty one fails without a message.
        /// </summary>
        private bool PrepareConnectionString()
        {
            try
            {
                if (Database != null && Database.TableType == OrgDbTableTypesEnum.odttOleDB)
                {
                    // MS SQL Server database
                    ConnectionString = Database.ConnectionString;
                }
                else if (string.IsNullOrEmpty(ConnectionString))
                {
                    return false;
                }

                // The OLE DB builder parses the string so the Provider keyword can be dropped,
                // e.g. "Provider=X;Data Source=srv" becomes "Data Source=srv", because
                // SqlConnection rejects that keyword.
                var connectionStringBuilder = new OleDbConnectionStringBuilder(ConnectionString);
                connectionStringBuilder.Remove("provider");
                ConnectionString = connectionStringBuilder.ConnectionString;

                return true;
            }
            catch (Exception exception)
            {
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return false;
            }
        }

        /// <summary>
        /// With Database set, the current database user overwrites the UserName property on every
        /// call and an empty full name falls back to the user name; without Database the property
        /// must be set.
        /// </summary>
        private bool SetUserName()
        {
            try
            {
                if (Database != null)
                {
                    UserName = Database.Users.CurrentUser.Name;
                    _fullName = Database.Users.CurrentUser.FullName;

                    if (string.IsNullOrEmpty(_fullName))
                    {
                        _fullName = UserName;
                    }
                }
                else if (string.IsNullOrEmpty(UserName))
                {
                    ShowErrorLog("UserName property ist not set.");
                    _logger.Warn("UserName property ist not set.");
                    return false;
                }

                return true;
            }
            catch (Exception exception)
            {
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return false;
            }
        }

        /// <summary>
        /// Skips recomputation once a positive mask exists; a user with no tenants leaves it at 0,
        /// so it is recomputed on the next refresh.
        /// </summary>
        private bool SetUserTenants()
        {
            if (_userTenants > 0)
            {
                return true;
            }

            try
            {
                if (Database != null)
                {
                    foreach (Tenant tenant in Database.Users.CurrentUser.Tenants)
                    {
                        // Math.Pow returns a double, so the sum is cast back to int after each
                        // addition.
                        _userTenants = (int)(_userTenants + Math.Pow(2, tenant.SqlCookie));
                    }
                }
                else
                {
                    // Without Database the mask is fixed at 2, i.e. only bit 1 set.
                    _userTenants = 2;       // Internal Tenant
                }

                return true;
            }
            catch (Exception exception)
            {
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return false;
            }
        }

        /// <summary>
        /// Without Database the list stays null and GetReadCondition passes an empty string; once
        /// filled it is reused.
        /// </summary>
        private bool SetUserPermissions()
        {
            if (!string.IsNullOrEmpty(_userPermissions) || Database == null)
            {
                return true;
            }

            try
            {
                // Inherited permissions are requested, and each name is followed by ';'.
                foreach (Permission permission in Database.Users.CurrentUser.get_Permissions(OrgDbMemberPermissionsEnum.ombpInherited))
                {
                    _userPermissions += permission.Name + ";";
                }

                return true;
            }
            catch (Exception exception)
            {
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return false;
            }
        }

        /// <summary>
        /// The &amp;&amp; operator means field rights are queried only after entity rights passed;
        /// any exception denies access.
        /// </summary>
        private bool HasReadPermission(string sqlFunctionName)
        {
            try
            {
                return CanReadEntities(sqlFunctionName) && CanReadFields(sqlFunctionName);
            }
            catch (Exception exception)
            {
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return false;
            }
        }

        /// <summary>
        /// Denies when the function references nothing or the lookup failed; without Database any
        /// referenced object is allowed, and with it only tables known to Database and marked
        /// unreadable deny access.
        /// </summary>
        private bool CanReadEntities(string sqlFunctionName)
        {
            if (string.IsNullOrEmpty(sqlFunctionName))
            {
                return false;
            }

            try
            {
                var entityList = GetEntityList(sqlFunctionName);

                if (entityList == null || entityList.Count == 0)
                {
                    return false;
                }

                if (Database == null)
                {
                    return true;
                }

                if (entityList.Where(entity => Database.Tables.IsItem(entity)).Any(entity => !Database.Tables[entity].CanRead))
                {
                    return false;
                }
            }
            catch (Exception exception)
            {
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return false;
            }

            return true;
        }

        /// <summary>
        /// sys.dm_sql_referenced_entities with class 'OBJECT' lists what the named object
        /// references; GROUP BY removes duplicates. Any failure is swallowed and returns the empty
        /// list, which callers treat as "not composite" or "no permission".
        /// </summary>
        private System.Collections.Generic.List<string> GetEntityList(string sqlFunctionName)
        {
            var entityList = new System.Collections.Generic.List<string>();
            var resultDataSet = new DataSet();

            try
            {
                var sqlCommandText = "SELECT referenced_entity_name FROM sys.dm_sql_referenced_entities (@SqlFunctionName, 'OBJECT') GROUP BY referenced_entity_name";

                using (var connection = new SqlConnection(ConnectionString))
                {
                    var command = new SqlCommand(sqlCommandText, connection);
                    command.Parameters.AddWithValue("@SqlFunctionName", sqlFunctionName ?? string.Empty);
                    new SqlDataAdapter(command).Fill(resultDataSet);

                    if (resultDataSet.Tables.Count > 0)
                    {
                        entityList = resultDataSet.Tables[0].AsEnumerable().Select(r => r.Field<string>("referenced_entity_name")).ToList();
                    }

                    return entityList;
                }
            }
            catch (Exception)
            {
                // ignore all exceptions
            }

            return entityList;
        }

        /// <summary>
        /// INFORMATION_SCHEMA.ROUTINE_COLUMNS lists the result columns of table-valued functions;
        /// the match is on name only, without schema, and errors give an empty list.
        /// </summary>
        private System.Collections.Generic.List<string> GetColumnNameList(string sqlFunctionName)
        {
            var columnNameList = new System.Collections.Generic.List<string>();
            var resultDataSet = new DataSet();

            try
            {
                var sqlCommandText = "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.ROUTINE_COLUMNS WHERE TABLE_NAME = @SqlFunctionName";

                using (var connection = new SqlConnection(ConnectionString))
                {
                    var command = new SqlCommand(sqlCommandText, connection);
                    command.Parameters.AddWithValue("@SqlFunctionName", sqlFunctionName ?? string.Empty);
                    new SqlDataAdapter(command).Fill(resultDataSet);

                    if (resultDataSet.Tables.Count > 0)
                    {
                        columnNameList = resultDataSet.Tables[0].AsEnumerable().Select(r => r.Field<string>("COLUMN_NAME")).ToList();
                    }

                    return columnNameList;
                }
            }
            catch (Exception)
            {
                // ignore all exceptions
            }

            return columnNameList;
        }

        /// <summary>
        /// Denies when no field references are found, so a function referencing no qualifying
        /// column is never read; fields of tables unknown to Database are ignored, and any known
        /// field marked unreadable denies.
        /// </summary>
        private bool CanReadFields(string sqlFunctionName)
        {
            if (string.IsNullOrEmpty(sqlFunctionName))
            {
                return false;
            }

            try
            {
                var entityFieldList = GetEntityFieldList(sqlFunctionName);

                if (entityFieldList == null || entityFieldList.Count == 0)
                {
                    return false;
                }

                if (Database == null)
                {
                    return true;
                }

                foreach (var (entity, field) in entityFieldList)
                {
                    if (Database.Tables.IsItem(entity) && Database.Tables[entity].Fields.IsItem(field) && !Database.Tables[entity].Fields[field].CanRead)
                    {
                        return false;
                    }
                }
            }
            catch (Exception exception)
            {
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Drops whole-object references (null minor name) and, because each _ in LIKE matches any
        /// single character, every name whose third to fifth characters are "Org" followed by at
        /// least one more character, which covers the __Org_ columns. Unlike the other lookups,
        /// failures here are shown and logged.
        /// </summary>
        private System.Collections.Generic.List<Tuple<string, string>> GetEntityFieldList(string sqlFunctionName)
        {
            var entityFieldList = new System.Collections.Generic.List<Tuple<string, string>>();
            var resultDataSet = new DataSet();

            try
            {
                var sqlCommandText = "SELECT referenced_entity_name, referenced_minor_name FROM sys.dm_sql_referenced_entities (@SqlFunctionName, 'OBJECT') WHERE referenced_minor_name IS NOT NULL AND referenced_minor_name NOT LIKE '__Org_%'";

                using (var connection = new SqlConnection(ConnectionString))
                {
                    var command = new SqlCommand(sqlCommandText, connection);
                    command.Parameters.AddWithValue("@SqlFunctionName", sqlFunctionName ?? string.Empty);
                    new SqlDataAdapter(command).Fill(resultDataSet);

                    if (resultDataSet.Tables.Count > 0)
                    {
                        entityFieldList = resultDataSet.Tables[0].AsEnumerable().Select(r => Tuple.Create(r.Field<string>("referenced_entity_name"), r.Field<string>("referenced_minor_name"))).ToList();
                    }

                    return entityFieldList;
                }
            }
            catch (Exception exception)
            {
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
            }

            return entityFieldList;
        }

        /// <summary>
        /// Messages accumulate until the clear button empties the label; its TextChanged handler
        /// toggles visibility.
        /// </summary>
        private void ShowErrorLog(string message)
        {
            labelErrorOutput.Text += message + Environment.NewLine;
        }

        #endregion

        #region events

        private void ReportViewer_Hyperlink(object sender, HyperlinkEventArgs e)
        {
            e.Cancel = true;

            if (!Uri.TryCreate(e.Hyperlink, UriKind.Absolute, out var hyperlinkUri) || hyperlinkUri.IsFile || hyperlinkUri.IsUnc
                || (hyperlinkUri.Scheme != Uri.UriSchemeHttp && hyperlinkUri.Scheme != Uri.UriSchemeHttps && hyperlinkUri.Scheme != Uri.UriSchemeMailto))
            {
                _logger.Warn("Hyperlink not opened: " + e.Hyperlink);
                return;
            }

            // Process.Start with a URL hands it to the shell's default handler for that scheme.
            System.Diagnostics.Process.Start(hyperlinkUri.AbsoluteUri);
        }

        /// <summary>
        /// Setting Value raises ValueChanged, so each click triggers a full RefreshReport.
        /// </summary>
        private void buttonDayBack_Click(object sender, EventArgs e)
        {
            datePicker.Value = datePicker.Value.AddDays(-1);
        }

        private void buttonDayForward_Click(object sender, EventArgs e)
        {
            datePicker.Value = datePicker.Value.AddDays(1);
        }

        /// <summary>
        /// Every date change reruns the whole preparation and report setup, with tenants and
        /// permissions reused from their fields.
        /// </summary>
        private void datePicker_ValueChanged(object sender, EventArgs e)
        {
            RefreshReport();
        }

        private void labelErrorOutput_TextChanged(object sender, EventArgs e)
        {
            // Label and clear button are visible exactly while there is error text; a button
            // pushed to negative coordinates is moved back to (17, 24).
            bool hasError = labelErrorOutput.Text.Length > 0;

            labelErrorOutput.Visible = hasError;
            buttonClearErrorLog.Visible = hasError;
            if (buttonClearErrorLog.Location.X < 0 || buttonClearErrorLog.Location.Y < 0)
            {
                Point newLocation = new Point(17, 24);
                buttonClearErrorLog.Location = newLocation;
            }
        }

        private void buttonClearErrorLog_Click(object sender, EventArgs e)
        {
            // Emptying the text raises TextChanged, which hides the label and the button.
            labelErrorOutput.Text = string.Empty;
        }

        #endregion

        #region designer

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer container when present, then lets the base class release its
            // own resources.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.reportViewer = new Microsoft.Reporting.WinForms.ReportViewer();
            this.buttonDayForward = new System.Windows.Forms.Button();
            this.buttonDayBack = new System.Windows.Forms.Button();
            this.datePicker = new System.Windows.Forms.DateTimePicker();
            this.labelErrorOutput = new System.Windows.Forms.Label();
            this.buttonClearErrorLog = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // reportViewer
            // 
            this.reportViewer.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.reportViewer.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.reportViewer.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(231)))), ((int)(((byte)(231)))), ((int)(((byte)(239)))));
            this.reportViewer.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.reportViewer.DocumentMapWidth = 44;
            this.reportViewer.LocalReport.EnableHyperlinks = true;
            this.reportViewer.Location = new System.Drawing.Point(0, 0);
            this.reportViewer.Margin = new System.Windows.Forms.Padding(0);
            this.reportViewer.Name = "reportViewer";
            this.reportViewer.ServerReport.BearerToken = null;
            this.reportViewer.ShowToolBar = false;
            this.reportViewer.Size = new System.Drawing.Size(1050, 182);
            this.reportViewer.TabIndex = 0;
            // 
            // buttonDayForward
            // 
            this.buttonDayForward.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.buttonDayForward.BackColor = System.Drawing.Color.AliceBlue;
            this.buttonDayForward.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonDayForward.Location = new System.Drawing.Point(679, 5);
            this.buttonDayForward.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.buttonDayForward.Name = "buttonDayForward";
            this.buttonDayForward.Size = new System.Drawing.Size(37, 24);
            this.buttonDayForward.TabIndex = 1;
            this.buttonDayForward.Text = ">";
            this.buttonDayForward.UseVisualStyleBackColor = false;
            this.buttonDayForward.Click += new System.EventHandler(this.buttonDayForward_Click);
            // 
            // buttonDayBack
            // 
            this.buttonDayBack.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.buttonDayBack.BackColor = System.Drawing.Color.AliceBlue;
            this.buttonDayBack.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonDayBack.Location = new System.Drawing.Point(325, 5);
            this.buttonDayBack.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.buttonDayBack.Name = "buttonDayBack";
            this.buttonDayBack.Size = new System.Drawing.Size(37, 24);
            this.buttonDayBack.TabIndex = 2;
            this.buttonDayBack.Text = "<";
            this.buttonDayBack.UseVisualStyleBackColor = false;
            this.buttonDayBack.Click += new System.EventHandler(this.buttonDayBack_Click);
            // 
            // datePicker
            // 
            this.datePicker.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.datePicker.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.datePicker.Location = new System.Drawing.Point(367, 5);
            this.datePicker.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.datePicker.MinDate = new System.DateTime(1970, 1, 1, 0, 0, 0, 0);
            this.datePicker.Name = "datePicker";
            this.datePicker.Size = new System.Drawing.Size(305, 26);
            this.datePicker.TabIndex = 3;
            this.datePicker.ValueChanged += new System.EventHandler(this.datePicker_ValueChanged);
            // 
            // labelErrorOutput
            // 
            this.labelErrorOutput.AutoSize = true;
            this.labelErrorOutput.BackColor = System.Drawing.Color.Transparent;
            this.labelErrorOutput.Location = new System.Drawing.Point(12, 55);
            this.labelErrorOutput.Name = "labelErrorOutput";
            this.labelErrorOutput.Size = new System.Drawing.Size(0, 16);
            this.labelErrorOutput.TabIndex = 6;
            this.labelErrorOutput.Visible = false;
            this.labelErrorOutput.TextChanged += new System.EventHandler(this.labelErrorOutput_TextChanged);
            // 
            // buttonClearErrorLog
            // 
            this.buttonClearErrorLog.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(231)))), ((int)(((byte)(231)))), ((int)(((byte)(239)))));
            this.buttonClearErrorLog.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonClearErrorLog.Location = new System.Drawing.Point(15, 19);
            this.buttonClearErrorLog.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.buttonClearErrorLog.Name = "buttonClearErrorLog";
            this.buttonClearErrorLog.Size = new System.Drawing.Size(36, 29);
            this.buttonClearErrorLog.TabIndex = 7;
            this.buttonClearErrorLog.Text = "X";
            this.buttonClearErrorLog.UseVisualStyleBackColor = false;
            this.buttonClearErrorLog.Visible = false;
            this.buttonClearErrorLog.Click += new System.EventHandler(this.buttonClearErrorLog_Click);
            // 
            // DashboardControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(231)))), ((int)(((byte)(231)))), ((int)(((byte)(239)))));
            this.Controls.Add(this.buttonClearErrorLog);
            this.Controls.Add(this.labelErrorOutput);
            this.Controls.Add(this.datePicker);
            this.Controls.Add(this.buttonDayBack);
            this.Controls.Add(this.buttonDayForward);
            this.Controls.Add(this.reportViewer);
            this.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.Name = "DashboardControl";
            this.Size = new System.Drawing.Size(1051, 185);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
