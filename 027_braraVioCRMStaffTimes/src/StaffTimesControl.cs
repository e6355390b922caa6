/*
 * A COM-visible Windows Forms control that shows a local RDLC staff-times report, filtered by
 * employees, years and months picked in multi-select combo boxes. RefreshReport drives each pass.
 * InitializeStaffTimes resolves the SQL connection string, a tenant bitmask and the user's
 * permission list, and loads the filter lists once from table-valued functions. InitializeReport
 * then applies preselections or defaults, passes the report parameters and loads two datasets
 * through GetDataSet. GetDataSet queries a function only when the tables and fields it references
 * are readable, and it may join a read condition generated by the server. The connection string,
 * tenant mask, permissions and combo data sources are cached on the first pass and reused on later
 * refreshes, and every error is appended to an on-screen label as well as logged.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using log4net;
using Microsoft.Reporting.WinForms;
using braraVio.CRM.StaffTimes.Models;
using braraVio.Interop.DbServer;
using Syncfusion.Licensing;
using Syncfusion.WinForms.Core.Enums;
using Syncfusion.WinForms.ListView;
using Syncfusion.WinForms.ListView.Enums;
using SR = Syncfusion.WinForms.ListView.SR;

namespace braraVio.CRM.StaffTimes
{
    /// <summary>
    /// With ClassInterfaceType.None, COM clients see no generated class interface, only
    /// IStaffTimesControl, which ComDefaultInterface names as the default.
    /// </summary>
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid(ClassId)]
    [ProgId("braraVio.CRM.StaffTimes")]
    [ComDefaultInterface(typeof(IStaffTimesControl))]
    public class StaffTimesControl : UserControl, IStaffTimesControl
    {
        #region Constants

        /// <summary>
        /// ClassId feeds the Guid attribute above, and COM clients locate the class by that CLSID,
        /// so changing it makes existing registrations point at nothing.
        /// </summary>
        public const string ClassId = "2AD892C0-A843-4D4B-B578-39C0A89C6603";
        public const string InterfaceId = "C11597C4-D25F-492A-8B8B-AD20EEA5E1C8";
        public const string EventsId = "47E54F76-5ABC-4667-B561-B9746D829DD4";

        #endregion

        #region COM Registration

        //This function is called when the assambly is registered using RegAsm.exe
        [EditorBrowsable(EditorBrowsableState.Never)]
        [ComRegisterFunction]
        public static void Register(Type t)
        {
            ComRegistration.RegisterControl(t);
        }

        //This function is called when the assambly is unregistered using RegAsm.exe
        [EditorBrowsable(EditorBrowsableState.Never)]
        [ComUnregisterFunction]
        public static void Unregister(Type t)
        {
            ComRegistration.UnregisterControl(t);
        }

        #endregion

        #region Variables

        /// <summary>
        /// The logger is named after the declaring type; the null-conditional operator passes null
        /// if GetCurrentMethod returns null.
        /// </summary>
        private static readonly ILog _logger = LogManager.GetLogger(MethodBase.GetCurrentMethod()?.DeclaringType);

        /// <summary>
        /// Set to false at the start of InitializeReport and to true only after its data sources
        /// are added. RefreshReport checks it before refreshing the viewer, and the
        /// chart-visibility handler checks it before triggering a refresh.
        /// </summary>
        bool _isReportInitialized;
        /// <summary>
        /// Bitmask holding one bit per tenant of the current user; 0 means it has not been computed
        /// yet. It is passed as the last argument of every ufnStaffTimes_* call.
        /// </summary>
        private int _userTenants = 0;
        /// <summary>
        /// Names of the user's functional-role permissions, each followed by ';'. It stays null
        /// until SetUserPermissions runs with a Database.
        /// </summary>
        private string _userPermissions;

        #endregion

        #region Properties

        /// <summary>
        /// Passed to the report as the TablixVisibility parameter. SetParameters overwrites it with
        /// the first ';' segment of DataSetFunctions on every call where that property is not
        /// empty.
        /// </summary>
        private string TablixVisibility { get; set; } = "All";

        #endregion

        #region Constructor

        public StaffTimesControl()
        {
            // The license is registered before InitializeComponent creates the SfComboBox
            // controls.
            SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY");
            Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CurrentCulture;
            // The UI culture is made to match the formatting culture, so resource lookups follow
            // the same culture as dates and numbers.
            Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.CurrentCulture;
            // Points the SfListView resource strings at this assembly's resources under the base
            // name "SfListView".
            SR.SetResources(typeof(StaffTimesControl).Assembly, "SfListView");
            InitializeComponent();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Holds the same Employee instances that are bound to EmployeesComboBox. This lets
        /// SetParameters add found items to CheckedItems and have them match bound entries.
        /// </summary>
        private List<Employee> EmployeeList { get; set; }

        /// <summary>
        /// Ascending years bound to YearsComboBox. SetParameters takes its maximum as the default
        /// year.
        /// </summary>
        private List<int> YearList { get; set; }

        /// <summary>
        /// Months sorted by number and bound to MonthsComboBox. SetParameters looks up checked
        /// items here by number.
        /// </summary>
        private List<WorkingMonth> MonthsList { get; set; }

        /// <inheritdoc cref="IStaffTimesControl.ReportPath" />
        public string ReportPath { get; set; }

        /// <inheritdoc cref="IStaffTimesControl.ShowToolBar" />
        public bool ShowToolBar { get; set; }

        /// <inheritdoc cref="IStaffTimesControl.DataSetFunctions" />
        public string DataSetFunctions { get; set; }

        /// <inheritdoc cref="IStaffTimesControl.Database" />
        public Database Database { get; set; }

        #endregion
        #region Report Functions

        /// <inheritdoc cref="IStaffTimesControl.RefreshReport" />
        public void RefreshReport()
        {
            // No exception escapes to the COM host; every failure ends as a label message plus a
            // log entry.
            try
            {
                // initialize property parameter
                if (!InitializeStaffTimes())
                    return;

                // initialize report
                InitializeReport();

                // When InitializeReport stopped early (wrong extension, missing file, query or
                // parameter error), the viewer stays in its reset state and only the error label
                // shows.
                if (_isReportInitialized)
                {
                    // refresh report
                    reportViewer.RefreshReport();
                }

                // handle never resizing of components
                SetControlPositions();
            }
            catch (Exception exception)
            {
                // Appends the message to the visible error label, next to the log entry written
                // below.
                ShowErrorLog(exception.Message);
                _logger.Error(exception.Message);
            }
        }

        #endregion
        
        /// <inheritdoc cref="IStaffTimesControl.ConnectionString" />
        public string ConnectionString { get; set; }

        /// <inheritdoc cref="IStaffTimesControl.UserName" />
        public string UserName { get; set; }

        /// <inheritdoc cref="ReportServerUrl" />
        public string ReportServerUrl { get; set; }

        /// <inheritdoc cref="IStaffTimesControl.DataSetNames" />
        public string DataSetNames { get; set; }

        /// <inheritdoc cref="IStaffTimesControl.RefreshTime" />
        public int RefreshTime { get; set; }

        /// <summary>
        /// initialize property StaffTimes
        /// </summary>
        /// <returns><c>true</c> if properties of StaffTimes were able
        /// to initialize; <c>false</c> otherwise</returns>
        private bool InitializeStaffTimes()
        {
            // The order matters. Every later query needs the connection string, the list queries
            // pass _userTenants, and GetReadCondition uses the permissions, so each step must
            // succeed before the next runs.
            if (!PrepareConnectionString())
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

            // Fills the combo boxes before ReportPath is checked, so the filters are populated
            // even when the report path is still missing.
            if (!InitializeParameters())
            {
                 return false;
            }

            // Only null or whitespace is rejected here; the extension and file existence are
            // checked in InitializeReport.
            if (string.IsNullOrWhiteSpace(ReportPath))
            {
                ShowErrorLog("ReportPath property ist not set.");
                _logger.Warn("ReportPath property ist not set.");
                return false;
            }

            return true;
        }

        /// <summary>
        /// initialize report and refresh report
        /// </summary>
        private void InitializeReport()
        {
            // prepare report viewer
            reportViewer.Reset();
            // Removing the handler before adding it leaves exactly one subscription, however many
            // refreshes run.
            reportViewer.Hyperlink -= ReportViewer_Hyperlink;
            reportViewer.Hyperlink += ReportViewer_Hyperlink;
            // All viewer buttons are hidden; only the toolbar itself follows the ShowToolBar
            // property below.
            reportViewer.ShowBackButton = false;
            reportViewer.ShowDocumentMapButton = false;
            reportViewer.ShowFindControls = false;
            reportViewer.ShowPageNavigationControls = false;
            reportViewer.ShowRefreshButton = false;
            reportViewer.ShowProgress = false;
            reportViewer.ShowZoomControl = false;
            reportViewer.ShowStopButton = false;
            reportViewer.ShowToolBar = ShowToolBar;

            // initialize report state
            _isReportInitialized = false;

            // check report file
            if (ReportPath.Substring(ReportPath.Length - 5).ToLower() != ".rdlc")
            {
                // Reached when the last five characters, lowercased, are not ".rdlc". For example,
                // "Times.RDLC" passes and "Times.rdl" does not.
                ShowErrorLog("Wrong Report file: '" + ReportPath + "'. Expected file extension is 'rdlc'.");
                _logger.Warn("Wrong Report file: '" + ReportPath + "'. Expected file extension is 'rdlc'.");
                return;
            }
            // A relative ReportPath is resolved against the process's current directory.
            if (!File.Exists(ReportPath))
            {
                ShowErrorLog("Report file not found: " + ReportPath);
                _logger.Warn("Report file not found: " + ReportPath);
                return;
            }

            // Any failure in this block leaves _isReportInitialized false, so RefreshReport does
            // not refresh the viewer.
            try
            {
                // set report path
                reportViewer.LocalReport.EnableHyperlinks = true;
                // Lets the report show images referenced by path or URL, not just embedded ones.
                reportViewer.LocalReport.EnableExternalImages = true;
                reportViewer.LocalReport.ReportPath = ReportPath;
                // Local mode renders the RDLC in-process from the data sources added below, with
                // no report server.
                reportViewer.ProcessingMode = ProcessingMode.Local;

                // clear data sources
                reportViewer.LocalReport.DataSources.Clear();

                // set report parameters
                SetParameters();

                // pass report parameter
                reportViewer.LocalReport.SetParameters(new[]
                {
                    new ReportParameter("HideCharts", HideChartsComboBox.SelectedValue.ToString()),
                    new ReportParameter("TablixVisibility", TablixVisibility)
                });

                // set data source
                var employeeIds = string.Join(",", EmployeesComboBox.CheckedItems.Cast<Employee>().Select(x => x.Id?.Replace("'", "''")));
                // Checked items are joined by commas with no spaces, so years 2023 and 2024 become
                // "2023,2024". The employee ids above have single quotes doubled because they end
                // up inside a quoted SQL literal.
                var years = string.Join(",", YearsComboBox.CheckedItems.Cast<int>().Select(x => x.ToString()));
                // Months are passed as numbers, so October to December becomes "10,11,12".
                var months = string.Join(",", MonthsComboBox.CheckedItems.Cast<WorkingMonth>().Select(x => x.Number.ToString()));

                // ReportDataSource names are matched against the dataset names defined in the
                // RDLC.
                ReportDataSource staffTimesOverview = new ReportDataSource("StaffTimesOverview");
                // The call text becomes, for example, dbo.ufnStaffTimes_Overview('12,15', '2024',
                // '11,12', 6). GetDataSet always returns at least one table, so Tables[0] exists
                // even when access is denied or the query fails.
                staffTimesOverview.Value = GetDataSet($"dbo.ufnStaffTimes_Overview('{employeeIds}', '{years}', '{months}', {_userTenants})").Tables[0];
                ReportDataSource staffWorkingTimeSummary = new ReportDataSource("StaffWorkingTimeSummary");
                staffWorkingTimeSummary.Value = GetDataSet($"dbo.ufnStaffTimes_WorkingTimeSummary('{employeeIds}', '{years}', '{months}', {_userTenants})").Tables[0];

                reportViewer.LocalReport.DataSources.Add(staffTimesOverview);
                reportViewer.LocalReport.DataSources.Add(staffWorkingTimeSummary);

            }
            catch (Exception exception)
            {
                // write error in log file
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return;
            }

            // set update status
            _isReportInitialized = true;
        }

        /// <summary>
        /// Binds the four combo boxes and returns early once the three filter boxes have data
        /// sources. Later refreshes therefore keep the loaded lists and the user's checked items.
        /// </summary>
        private bool InitializeParameters()
        {
            if (EmployeesComboBox.DataSource != null
                && YearsComboBox.DataSource != null 
                && MonthsComboBox.DataSource != null)
            {
                return true;
            }

            try
            {
                // Employees are sorted by display name, years ascending and months by number. Each
                // Get*List call reports its own errors and returns an empty list rather than
                // throwing.
                EmployeeList = GetEmployeeList().OrderBy(x => x.FullName).ToList();
                YearList = GetYearList().OrderBy(x => x).ToList();
                MonthsList = GetMonthsList().OrderBy(x => x.Number).ToList();
                
                EmployeesComboBox.DataSource = EmployeeList;
                // Caps how many entries the dropdown shows before it scrolls.
                EmployeesComboBox.MaxDropDownItems = 20;
                EmployeesComboBox.DisplayMember = "FullName";
                EmployeesComboBox.ValueMember = "Id";
                // "; " separates the selected tokens shown in each box.
                EmployeesComboBox.DelimiterChar = "; ";

                YearsComboBox.DataSource = YearList;
                YearsComboBox.MaxDropDownItems = 20;
                YearsComboBox.DelimiterChar = "; ";

                MonthsComboBox.DataSource = MonthsList;
                MonthsComboBox.MaxDropDownItems = 12;
                MonthsComboBox.DisplayMember = "Name";
                MonthsComboBox.ValueMember = "Number";
                MonthsComboBox.DelimiterChar = "; ";

                // The Value of each entry becomes the HideCharts report parameter through
                // ToString: false ("show charts") gives "False", true ("hide charts") gives
                // "True".
                List<Visibility> visibilities = new List<Visibility>
                {
                    new Visibility("Diagramme anzeigen", false),
                    new Visibility("Diagramme ausblenden", true)
                };
                HideChartsComboBox.DataSource = visibilities;
                HideChartsComboBox.DisplayMember = "Name";
                HideChartsComboBox.ValueMember = "Value";
                // DropDownList mode blocks free text, so the selected value is always one of the
                // two entries.
                HideChartsComboBox.DropDownStyle = DropDownStyle.DropDownList;

                return true;
            }
            catch (Exception exception)
            {
                // write error in log file
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return false;
            }
        }

        /// <summary>
        /// Applies preselections from DataSetFunctions, formatted
        /// "visibility;employeeIds;years;months", and then fills in defaults for any box left
        /// empty. For example, "All;12,15;2024;1,2" sets TablixVisibility to "All", checks
        /// employees "12" and "15", year 2024 if it is listed, and January and February.
        /// </summary>
        private void SetParameters()
        {
           
            if (!string.IsNullOrEmpty(DataSetFunctions))
            {
                string[] dataSetFunctions = DataSetFunctions.Split(';');
                if (dataSetFunctions.Length > 0)
                {
                    // The first segment is applied on every call, even when the filter boxes
                    // already hold the user's checks.
                    TablixVisibility = dataSetFunctions[0];
                    string[] employees = dataSetFunctions.Length > 1 ? dataSetFunctions[1].Split(',') : null;
                    string[] years = dataSetFunctions.Length > 2 ? dataSetFunctions[2].Split(',') : null;
                    string[] months = dataSetFunctions.Length > 3 ? dataSetFunctions[3].Split(',') : null;

                    // Preselection only runs when nothing is checked. In practice it applies on
                    // the first refresh, or after the user unchecks everything, and choices made
                    // in the dropdown survive later refreshes.
                    if (employees != null && employees.Length > 0 && EmployeesComboBox.CheckedItems.Count == 0)
                    {
                        foreach (string employeeId in employees)
                        {
                            // Ids are compared exactly, so " 15" does not match "15", and an
                            // unknown id is skipped without a message.
                            var employee = EmployeeList.FirstOrDefault(e => e.Id == employeeId);
                            if (employee != null)
                            {
                                EmployeesComboBox.CheckedItems.Add(employee);
                            }
                        }
                    }

                    if (years != null && years.Length > 0 && YearsComboBox.CheckedItems.Count == 0)
                    {
                        foreach (var yearVal in years)
                        {
                            // A year is checked only if it parses as an integer and appears in
                            // YearList from the database.
                            if (int.TryParse(yearVal, out int year) && YearList.Contains(year))
                            {
                                YearsComboBox.CheckedItems.Add(year);
                            }
                        }
                    }

                    if (months != null && months.Length > 0 && MonthsComboBox.CheckedItems.Count == 0)
                    {
                        foreach (var monthVal in months)
                        {
                            // Month numbers that do not parse, or are not in MonthsList, are
                            // skipped.
                            if (int.TryParse(monthVal, out int monthNumber))
                            {
                                var month = MonthsList.FirstOrDefault(m => m.Number == monthNumber);
                                if (month != null)
                                {
                                    MonthsComboBox.CheckedItems.Add(month);
                                }
                            }
                        }
                    }
                }
            }

            // By default every employee whose IsRetired flag is false is checked.
            if (EmployeesComboBox.CheckedItems.Count == 0)
            {
                foreach (var employee in EmployeeList.Where(e => !e.IsRetired))
                {
                    EmployeesComboBox.CheckedItems.Add(employee);
                }
            }

            if (YearsComboBox.CheckedItems.Count == 0)
            {
                // On an empty YearList, Max throws. The exception reaches InitializeReport's
                // catch, which shows it, and the report is not initialized.
                YearsComboBox.CheckedItems.Add(YearList.Max());
            }

            if (MonthsComboBox.CheckedItems.Count == 0)
            {
                // Checks the current month and the two before it (i = -2, -1, 0) and adds each
                // month's year. For example, in January 2025 months 11, 12 and 1 are checked, and
                // 2024 is added next to the default latest year. The Contains check prevents
                // checking a year twice.
                for (int i = -2; i < 1; i++)
                {
                    int year = DateTime.Now.AddMonths(i).Year;
                    int monthNumber = DateTime.Now.AddMonths(i).Month;
                    var month = MonthsList.FirstOrDefault(m => m.Number == monthNumber);
                    if (month != null)
                    {
                        MonthsComboBox.CheckedItems.Add(month);

                        if (!YearsComboBox.CheckedItems.Contains(year))
                        {
                            YearsComboBox.CheckedItems.Add(year);
                        }
                    }
                }
            }

            // Selects the first entry ("show charts") when nothing is selected, because
            // InitializeReport calls SelectedValue.ToString() afterwards.
            if (HideChartsComboBox.SelectedValue == null)
            {
                HideChartsComboBox.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Runs a table-valued function call given as text, such as "dbo.f('1', '2024', '3', 6)".
        /// If the user may not read what the function references, it returns an empty table. If the
        /// function reports a base table with a generated read condition, it joins that table and
        /// applies the condition. Otherwise it selects all rows. The result always holds at least
        /// one table.
        /// </summary>
        private DataSet GetDataSet(string udf)
        {
            DataSet dataSet = new DataSet();

            try
            {
                // The function name is the text before the first "(", e.g.
                // "dbo.ufnStaffTimes_Overview". Text without "(" makes Substring throw, and the
                // catch below turns that into an empty table.
                string functionName = udf.Substring(0, udf.IndexOf("(", StringComparison.Ordinal));
                if (string.IsNullOrEmpty(udf) ||
                    !HasReadPermission(functionName))
                {
                    // A denied check gives the report a single empty table, so it renders without
                    // rows instead of failing.
                    dataSet.Tables.Add("EmptyTable");
                    return dataSet;
                }

                // Only the first TableName value the function returns is used, so rows coming from
                // several tables are filtered against one of them.
                string tableName = GetTableName(udf);
                string strReadCondition = string.Empty;
                if (!string.IsNullOrEmpty(tableName))
                {
                    strReadCondition = GetReadCondition(tableName);
                }

                string statement;
                if (!string.IsNullOrEmpty(strReadCondition))
                {
                    // Function rows are linked to their base-table rows through RecordOID =
                    // __Org_RecordOID. The generated condition is appended directly after "WHERE
                    // 1=1 ", so its text has to continue that clause, e.g. starting with AND.
                    statement = "SELECT * FROM " + udf + " ft INNER JOIN dbo." + tableName + " t ON ft.RecordOID = t.__Org_RecordOID WHERE 1=1 " + strReadCondition;
                }
                else
                {
                    statement = "SELECT * FROM " + udf;
                }

                // SqlDataAdapter.Fill opens the closed connection itself and closes it again after
                // filling.
                using (SqlConnection sqlConnection = new SqlConnection(ConnectionString))
                {
                    SqlDataAdapter dataAdapter = new SqlDataAdapter(new SqlCommand(statement, sqlConnection));
                    dataAdapter.Fill(dataSet);
                }
            }
            catch (Exception exception)
            {
                // write error in log file
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
            }

            // Ensures callers can always index Tables[0], even after a failed query.
            if (dataSet.Tables.Count == 0)
            {
                dataSet.Tables.Add("EmptyTable");
            }
            return dataSet;
        }

        private List<int> GetYearList()
        {
            List<int> yearList = new List<int>();
            DataSet dataSet = new DataSet();

            try
            {
                // The tenant mask is sent as a quoted string argument, e.g. ('6'). A NULL
                // WorkingYear makes Field<int> throw, and the catch then returns the years read so
                // far, which is none.
                string strSql = string.Format("SELECT WorkingYear FROM [dbo].[ufnStaffTimes_Years] ('{0}')", _userTenants);

                using (SqlConnection sqlConnection = new SqlConnection(ConnectionString))
                {
                    SqlDataAdapter dataAdapter = new SqlDataAdapter(new SqlCommand(strSql, sqlConnection));
                    dataAdapter.Fill(dataSet);
                    if (dataSet.Tables.Count > 0)
                    {
                        yearList = dataSet.Tables[0]
                            .AsEnumerable()
                            .Select(r => r.Field<int>("WorkingYear")).ToList();
                    }
                    return yearList;
                }
            }
            catch (Exception exception)
            {
                // write error in log file
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
            }
            return yearList;
        }

        private List<WorkingMonth> GetMonthsList()
        {
            List<WorkingMonth> monthList = new List<WorkingMonth>();

            DataSet dataSet = new DataSet();

            try
            {
                // Reads month numbers and their display names for the user's tenants. A failure
                // shows the error and returns an empty list.
                string strSql = string.Format("SELECT WorkingMonth, WorkingMonthName FROM [dbo].[ufnStaffTimes_Months] ('{0}')", _userTenants);
                using (SqlConnection sqlConnection = new SqlConnection(ConnectionString))
                {
                    SqlDataAdapter dataAdapter = new SqlDataAdapter(new SqlCommand(strSql, sqlConnection));
                    dataAdapter.Fill(dataSet);

                    if (dataSet.Tables.Count > 0)
                    {
                        monthList = dataSet.Tables[0]
                            .AsEnumerable()
                            .Select(dataRow => new WorkingMonth(dataRow.Field<int>("WorkingMonth"))
                            {
                                Name = dataRow.Field<string>("WorkingMonthName")
                            }).ToList();
                    }
                }
                return monthList;
            }
            catch (Exception exception)
            {
                // write error in log file
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
            }
            return monthList;
        }

        private List<Employee> GetEmployeeList()
        {
            List<Employee> employeeList = new List<Employee>();

            DataSet dataSet = new DataSet();

            try
            {
                // IsRetired decides which employees SetParameters checks by default. A NULL in
                // that column throws in Field<bool>, and the catch then returns an empty list.
                string strSql = string.Format("SELECT FirstName, LastName, Id, IsRetired FROM [dbo].[ufnStaffTimes_Employees] ('{0}')", _userTenants);
                using (SqlConnection sqlConnection = new SqlConnection(ConnectionString))
                {
                    SqlDataAdapter dataAdapter = new SqlDataAdapter(new SqlCommand(strSql, sqlConnection));
                    dataAdapter.Fill(dataSet);

                    if (dataSet.Tables.Count > 0)
                    {
                        employeeList = dataSet.Tables[0]
                            .AsEnumerable()
                            .Select(dataRow => new Employee( dataRow.Field<string>("Id"))
                            {
                                FirstName = dataRow.Field<string>("FirstName"), LastName = dataRow.Field<string>("LastName"),
                                IsRetired = dataRow.Field<bool>("IsRetired")
                            }).ToList();
                    }
                }
                return employeeList;
            }
            catch (Exception exception)
            {
                // write error in log file
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
            }
            return employeeList;
        }
        
        // A failure is shown and logged by GetDataSet, which then returns an empty table.
        private string GetTableName(string sqlFunction)
        {
            // GROUP BY reduces the rows to one per distinct table name; ExecuteScalar returns the
            // first of them, or null when the function returns no rows.
            string statement = "SELECT TableName FROM " + sqlFunction + " GROUP BY TableName";
            using (SqlConnection sqlConnection = new SqlConnection(ConnectionString))
            {
                sqlConnection.Open();
                return new SqlCommand(statement, sqlConnection).ExecuteScalar()?.ToString();
            }
        }

        // A failure is shown and logged by GetDataSet, so no unfiltered query runs.
        private string GetReadCondition(string tableName)
        {
            // Asks the server-side org.GenerateSQLReadCondition function for a filter, passing the
            // values as parameters. Null arguments are sent as empty strings, and a NULL result
            // becomes null, which GetDataSet treats as "no filter".
            string statement = "SELECT [org].[GenerateSQLReadCondition] (@tableName, @userName, @userPermissions)";
            using (SqlConnection sqlConnection = new SqlConnection(ConnectionString))
            {
                sqlConnection.Open();
                SqlCommand command = new SqlCommand(statement, sqlConnection);
                command.Parameters.AddWithValue("@tableName", tableName ?? string.Empty);
                command.Parameters.AddWithValue("@userName", UserName ?? string.Empty);
                command.Parameters.AddWithValue("@userPermissions", _userPermissions ?? string.Empty);
                return command.ExecuteScalar()?.ToString();
            }
        }

        /// <summary>
        /// Prepare the given connection string by trimming unnecessary parts,
        /// e.g. 'provider' for usage with broader Microsoft stack.
        /// </summary>
        private bool PrepareConnectionString()
        {
            // A connection string set by the host takes priority and is used as given, without
            // removing the provider.
            if (!string.IsNullOrEmpty(ConnectionString))
            {
                return true;
            }
            try
            {
                if (Database != null && Database.TableType == OrgDbTableTypesEnum.SQLNative)
                {
                    // Only an SQLNative database supplies the connection string. Any other type,
                    // or no Database, returns false without an error message, and RefreshReport
                    // stops quietly.
                    ConnectionString = Database.ConnectionString;
                }
                else
                {
                    return false;
                }
                OleDbConnectionStringBuilder connectionString = new OleDbConnectionStringBuilder(ConnectionString);
                // SqlConnection rejects the OLE DB "Provider" keyword. For example,
                // "Provider=X;Data Source=srv;Initial Catalog=db" becomes "Data Source=srv;Initial
                // Catalog=db".
                connectionString.Remove("provider");
                ConnectionString = connectionString.ConnectionString;
                return true;
            }
            catch (Exception exception)
            {
                // write error in log file
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return false;
            }
        }

        private bool SetUserTenants()
        {
            // The mask is computed once. A user without tenants keeps 0, so the calculation runs
            // again on every refresh.
            if (_userTenants > 0)
            {
                return true;
            }
            
            try
            {
                if (Database != null)
                {
                    foreach (Tenant t in Database.Users.CurrentUser.Tenants)
                    {
                        // Each tenant sets the bit numbered by its SqlCookie; cookies 1 and 2 give
                        // 2 + 4 = 6. A cookie of 31 or more overflows Int32 in Convert.ToInt32,
                        // and the method then reports failure.
                        _userTenants += Convert.ToInt32(Math.Pow(2, t.SqlCookie));
                    }
                }
                else
                {
                    // Without a Database the mask is 2, which is bit 1 on its own.
                    _userTenants = 2;
                }

                return true;
            }
            catch (Exception exception)
            {
                // write error in log file
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return false;
            }
        }

        /// <summary>
        /// fetch user permissions of database member user
        /// </summary>
        private bool SetUserPermissions()
        {
            // Without a Database there is nothing to fetch. _userPermissions stays null and
            // UserName keeps whatever the host set.
            if (!string.IsNullOrEmpty(_userPermissions) ||
                Database == null)
            {
                return true;
            }
            try
            {
                // The database user's name replaces any UserName the host set, and it is what
                // GetReadCondition sends.
                UserName = Database.Users.CurrentUser.Name;
                foreach (Permission userPermission in Database.Users.CurrentUser.get_Permissions(OrgDbMemberPermissionsEnum.PermissionsFunctionalRole))
                {
                    // Builds a string such as "Admin;Sales;". A user with no functional-role
                    // permissions leaves it null, so the lookup repeats on the next refresh.
                    _userPermissions = _userPermissions + userPermission.Name + ";";
                }
                return true;
            }
            catch (Exception exception)
            {
                // write error in log file
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return false;
            }
        }

        /// <summary>
        /// Data is released only if both checks pass. CanReadFields runs only when CanReadEntities
        /// returned true.
        /// </summary>
        private bool HasReadPermission(string sqlFunctionName)
        {
            try
            {
                return CanReadEntities(sqlFunctionName) && CanReadFields(sqlFunctionName);
            }
            catch (Exception exception)
            {
                // write error in log file
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return false;
            }
        }

        /// <summary>
        /// Denies access when the function name is empty or no referenced objects are found.
        /// Without a Database it allows access. Otherwise it denies access only when a referenced
        /// name that is a known table has CanRead false; names that are not in Database.Tables are
        /// ignored.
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
                // write error in log file
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Return a list of distinct table names a given sql function references.
        /// </summary>
        /// <param name="sqlFunctionName">the SQL Server User-Defined function to check</param>
        /// <returns>a list of entity names</returns>
        private List<string> GetEntityList(string sqlFunctionName)
        {
            var entityList = new List<string>();
            DataSet dataSet = new DataSet();

            try
            {
                // With class 'OBJECT', sys.dm_sql_referenced_entities lists the objects the
                // function references. GROUP BY keeps one row per name.
                string statement = "SELECT referenced_entity_name FROM sys.dm_sql_referenced_entities (@functionName, 'OBJECT') GROUP BY referenced_entity_name";

                using (SqlConnection sqlConnection = new SqlConnection(ConnectionString))
                {
                    SqlCommand command = new SqlCommand(statement, sqlConnection);
                    command.Parameters.AddWithValue("@functionName", sqlFunctionName ?? string.Empty);
                    SqlDataAdapter dataAdapter = new SqlDataAdapter(command);
                    dataAdapter.Fill(dataSet);
                    if (dataSet.Tables.Count > 0)
                    {
                        entityList = dataSet.Tables[0]
                            .AsEnumerable()
                            .Select(r => r.Field<string>("referenced_entity_name")).ToList();
                    }
                    return entityList;
                }
            }
            catch (Exception)
            {
                // nothing
            }
            // After a failed lookup the list is empty, which CanReadEntities treats as no read
            // right.
            return entityList;
        }

        /// <summary>
        /// Check whether all fields a given sql function references can be read.
        /// </summary>
        /// <param name="sqlFunctionName">the SQL Server User-Defined function to check</param>
        /// <returns><c>true</c> if all referenced fields can be read; <c>false</c> otherwise</returns>
        private bool CanReadFields(string sqlFunctionName)
        {
            // Denies access when the name is empty or the function references no qualifying
            // columns. Otherwise it denies only a column that exists in Database and has CanRead
            // false. Unknown tables or columns are skipped.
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

                foreach (var tuple in entityFieldList)
                {
                    string entity, column;
                    (entity,column) = tuple;
                    if (Database.Tables.IsItem(entity) &&
                        Database.Tables[entity].Fields.IsItem(column) &&
                        !Database.Tables[entity].Fields[column].CanRead)
                    {
                        return false;
                    }
                }
            }
            catch (Exception exception)
            {
                // write error in log file
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Return a list of distinct { table name, field name } tuples a given sql function references.
        /// </summary>
        /// <param name="sqlFunctionName">the SQL Server User-Defined function to check</param>
        /// <returns>a list of { entity, column } tuples</returns>
        private List<Tuple<string, string>> GetEntityFieldList(string sqlFunctionName)
        {
            var entityFieldList = new List<Tuple<string, string>>();
            DataSet dataSet = new DataSet();

            try
            {
                // Rows with a referenced_minor_name are column references. In LIKE each underscore
                // matches any one character, so '__Org_%' excludes every name with "Org" in
                // positions three to five followed by at least one more character, which includes
                // the __Org_ system columns.
                string statement = "SELECT referenced_entity_name, referenced_minor_name FROM sys.dm_sql_referenced_entities (@functionName, 'OBJECT') WHERE referenced_minor_name IS NOT NULL AND referenced_minor_name NOT LIKE '__Org_%'";

                using (SqlConnection sqlConnection = new SqlConnection(ConnectionString))
                {
                    SqlCommand command = new SqlCommand(statement, sqlConnection);
                    command.Parameters.AddWithValue("@functionName", sqlFunctionName ?? string.Empty);
                    SqlDataAdapter dataAdapter = new SqlDataAdapter(command);
                    dataAdapter.Fill(dataSet);
                    if (dataSet.Tables.Count > 0)
                    {
                        entityFieldList = dataSet.Tables[0]
                            .AsEnumerable()
                            .Select(r => Tuple.Create(r.Field<string>("referenced_entity_name"),
                                r.Field<string>("referenced_minor_name")))
                            .ToList();
                    }
                    return entityFieldList;
                }
            }
            catch (Exception exception)
            {
                // write error in log file
                ShowErrorLog(exception.Message);
                _logger.Error(exception);
            }
            // After a failure the list is empty, which CanReadFields treats as no read right.
            return entityFieldList;
        }

        /// <summary>
        /// This method sets the text of the label "errorOutput" to the passed message
        /// and shows it (and the button to clear errors) if it is hidden, or adds the message
        /// as a newline to the control's text if it is already visible.
        /// </summary>
        private void ShowErrorLog(string message)
        {
            // Messages accumulate, one per line, until the clear button empties the label. The
            // label's TextChanged handler makes the label and the button visible.
            labelErrorOutput.Text += message + Environment.NewLine;
        }

        /// <summary>
        /// Places each filter box 5 px right of its label. For example, a label at Left 10 with
        /// Width 60 puts its box at 75. The OK button goes 5 px after the months box, and the chart
        /// dropdown 35 px after the OK button.
        /// </summary>
        private void SetControlPositions()
        {
            EmployeesComboBox.Left = labelEmployees.Left + labelEmployees.Width + 5;
            EmployeesComboBox.Top = 1;
            YearsComboBox.Left = labelYears.Left + labelYears.Width + 5;
            YearsComboBox.Top = 1;
            MonthsComboBox.Left = labelMonths.Left + labelMonths.Width + 5;
            MonthsComboBox.Top = 1;

            OkButton.Left = MonthsComboBox.Left + MonthsComboBox.Width + 5;
            OkButton.Top = 0;

            HideChartsComboBox.Left = OkButton.Left + OkButton.Width + 35;
            HideChartsComboBox.Top = 1;
        }

        private void ReportViewer_Hyperlink(object sender, HyperlinkEventArgs e)
        {
            e.Cancel = true;
            if (!Uri.TryCreate(e.Hyperlink, UriKind.Absolute, out Uri uri) ||
                (uri.Scheme != Uri.UriSchemeHttp &&
                 uri.Scheme != Uri.UriSchemeHttps &&
                 uri.Scheme != Uri.UriSchemeMailto))
            {
                ShowErrorLog("Hyperlink not opened: " + e.Hyperlink);
                _logger.Warn("Hyperlink not opened: " + e.Hyperlink);
                return;
            }
            Process.Start(uri.AbsoluteUri);
        }

        #region Events

        private void labelErrorOutput_TextChanged(object sender, EventArgs e)
        {
            // Both controls follow whether there is any text, so clearing the text hides them
            // again.
            bool visible = labelErrorOutput.Text.Length > 0;

            labelErrorOutput.Visible = visible;
            buttonClearErrorLog.Visible = visible;
        }

        private void buttonClearErrorLog_VisibleChanged(object sender, EventArgs e)
        {
            if (!buttonClearErrorLog.Visible)
            {
                return;
            }

            // The button gets a fixed position each time it becomes visible, overriding the layout
            // from the resources.
            buttonClearErrorLog.Left = 11;
            buttonClearErrorLog.Top = 23;
        }

        private void labelErrorOutput_VisibleChanged(object sender, EventArgs e)
        {
            if (!labelErrorOutput.Visible)
            {
                return;
            }

            // The error label gets a fixed position each time it becomes visible, below the clear
            // button.
            labelErrorOutput.Left = 9;
            labelErrorOutput.Top = 52;
        }

        private void buttonClearErrorLog_Click(object sender, EventArgs e)
        {
            labelErrorOutput.Text = string.Empty;
        }

        private void OkButton_Click(object sender, EventArgs e)
        {
            RefreshReport();
        }

        private void HideChartsComboBox_SelectedValueChanged(object sender, EventArgs e)
        {
            // Before the first successful report this does nothing. InitializeReport sets the flag
            // to false before SetParameters selects the default entry, so that selection does not
            // start a nested refresh.
            if (_isReportInitialized)
            {
                RefreshReport();
            }
        }

        #endregion

        #region Designer

        /// <summary>
        /// Child controls created by InitializeComponent.
        /// </summary>
        private IContainer components;
        private ReportViewer reportViewer;
        private Label labelErrorOutput;
        private Button buttonClearErrorLog;
        private SfComboBox EmployeesComboBox;
        private SfComboBox YearsComboBox;
        private SfComboBox MonthsComboBox;
        private Button OkButton;
        private SfComboBox HideChartsComboBox;
        private Label labelEmployees;
        private Label labelYears;
        private Label labelMonths;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the child controls. ApplyResources sets their sizes, positions and texts from the
        /// localized resources, and the BeginInit/EndInit pairs wrap the combo-box setup. The
        /// report viewer is added last, so it is at the back of the z-order and the filter controls
        /// and error label sit on top of it.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(StaffTimesControl));
            reportViewer = new ReportViewer();
            labelErrorOutput = new Label();
            buttonClearErrorLog = new Button();
            EmployeesComboBox = new SfComboBox();
            YearsComboBox = new SfComboBox();
            MonthsComboBox = new SfComboBox();
            OkButton = new Button();
            HideChartsComboBox = new SfComboBox();
            labelEmployees = new Label();
            labelYears = new Label();
            labelMonths = new Label();
            ((ISupportInitialize)EmployeesComboBox).BeginInit();
            ((ISupportInitialize)YearsComboBox).BeginInit();
            ((ISupportInitialize)MonthsComboBox).BeginInit();
            ((ISupportInitialize)HideChartsComboBox).BeginInit();
            SuspendLayout();
            // 
            // reportViewer
            // 
            resources.ApplyResources(reportViewer, "reportViewer");
            reportViewer.BackColor = Color.FromArgb(231, 231, 239);
            reportViewer.BorderStyle = BorderStyle.None;
            reportViewer.DocumentMapWidth = 44;
            reportViewer.LocalReport.EnableHyperlinks = true;
            reportViewer.Name = "reportViewer";
            reportViewer.ServerReport.BearerToken = null;
            reportViewer.ShowToolBar = false;
            // 
            // labelErrorOutput
            // 
            resources.ApplyResources(labelErrorOutput, "labelErrorOutput");
            labelErrorOutput.BackColor = Color.Transparent;
            labelErrorOutput.Name = "labelErrorOutput";
            labelErrorOutput.TextChanged += labelErrorOutput_TextChanged;
            labelErrorOutput.VisibleChanged += labelErrorOutput_VisibleChanged;
            // 
            // buttonClearErrorLog
            // 
            resources.ApplyResources(buttonClearErrorLog, "buttonClearErrorLog");
            buttonClearErrorLog.BackColor = Color.FromArgb(231, 231, 239);
            buttonClearErrorLog.Name = "buttonClearErrorLog";
            buttonClearErrorLog.UseVisualStyleBackColor = false;
            buttonClearErrorLog.VisibleChanged += buttonClearErrorLog_VisibleChanged;
            buttonClearErrorLog.Click += buttonClearErrorLog_Click;
            // 
            // EmployeesComboBox
            // 
            resources.ApplyResources(EmployeesComboBox, "EmployeesComboBox");
            EmployeesComboBox.AllowSelectAll = true;
            EmployeesComboBox.ComboBoxMode = ComboBoxMode.MultiSelection;
            EmployeesComboBox.DropDownPosition = PopupRelativeAlignment.Bottom;
            EmployeesComboBox.Name = "EmployeesComboBox";
            EmployeesComboBox.Style.DropDownStyle.BorderColor = Color.FromArgb(100, 100, 100);
            EmployeesComboBox.Style.TokenStyle.CloseButtonBackColor = Color.FromArgb(255, 255, 255);
            EmployeesComboBox.Style.TokenStyle.Font = null;
            EmployeesComboBox.TabStop = false;
            // 
            // YearsComboBox
            // 
            resources.ApplyResources(YearsComboBox, "YearsComboBox");
            YearsComboBox.AllowSelectAll = true;
            YearsComboBox.ComboBoxMode = ComboBoxMode.MultiSelection;
            YearsComboBox.DropDownPosition = PopupRelativeAlignment.Bottom;
            YearsComboBox.Name = "YearsComboBox";
            YearsComboBox.Style.DropDownStyle.BorderColor = Color.FromArgb(100, 100, 100);
            YearsComboBox.Style.TokenStyle.CloseButtonBackColor = Color.FromArgb(255, 255, 255);
            YearsComboBox.Style.TokenStyle.Font = null;
            YearsComboBox.TabStop = false;
            // 
            // MonthsComboBox
            // 
            resources.ApplyResources(MonthsComboBox, "MonthsComboBox");
            MonthsComboBox.AllowSelectAll = true;
            MonthsComboBox.ComboBoxMode = ComboBoxMode.MultiSelection;
            MonthsComboBox.DropDownPosition = PopupRelativeAlignment.Bottom;
            MonthsComboBox.Name = "MonthsComboBox";
            MonthsComboBox.Style.DropDownStyle.BorderColor = Color.FromArgb(100, 100, 100);
            MonthsComboBox.Style.TokenStyle.CloseButtonBackColor = Color.FromArgb(255, 255, 255);
            MonthsComboBox.Style.TokenStyle.Font = null;
            MonthsComboBox.TabStop = false;
            // 
            // OkButton
            // 
            resources.ApplyResources(OkButton, "OkButton");
            OkButton.Name = "OkButton";
            OkButton.UseVisualStyleBackColor = true;
            OkButton.Click += OkButton_Click;
            // 
            // HideChartsComboBox
            // 
            resources.ApplyResources(HideChartsComboBox, "HideChartsComboBox");
            HideChartsComboBox.DropDownPosition = PopupRelativeAlignment.Bottom;
            HideChartsComboBox.Name = "HideChartsComboBox";
            HideChartsComboBox.Style.TokenStyle.CloseButtonBackColor = Color.FromArgb(255, 255, 255);
            HideChartsComboBox.TabStop = false;
            HideChartsComboBox.SelectedValueChanged += HideChartsComboBox_SelectedValueChanged;
            // 
            // labelEmployees
            // 
            resources.ApplyResources(labelEmployees, "labelEmployees");
            labelEmployees.BackColor = Color.FromArgb(248, 248, 248);
            labelEmployees.Name = "labelEmployees";
            // 
            // labelYears
            // 
            resources.ApplyResources(labelYears, "labelYears");
            labelYears.BackColor = Color.FromArgb(248, 248, 248);
            labelYears.Name = "labelYears";
            // 
            // labelMonths
            // 
            resources.ApplyResources(labelMonths, "labelMonths");
            labelMonths.BackColor = Color.FromArgb(248, 248, 248);
            labelMonths.Name = "labelMonths";
            // 
            // StaffTimesControl
            // 
            resources.ApplyResources(this, "$this");
            AutoScaleMode = AutoScaleMode.Dpi;
            BackColor = Color.FromArgb(231, 231, 239);
            Controls.Add(labelMonths);
            Controls.Add(labelYears);
            Controls.Add(labelEmployees);
            Controls.Add(HideChartsComboBox);
            Controls.Add(OkButton);
            Controls.Add(MonthsComboBox);
            Controls.Add(YearsComboBox);
            Controls.Add(EmployeesComboBox);
            Controls.Add(buttonClearErrorLog);
            Controls.Add(labelErrorOutput);
            Controls.Add(reportViewer);
            Name = "StaffTimesControl";
            ((ISupportInitialize)EmployeesComboBox).EndInit();
            ((ISupportInitialize)YearsComboBox).EndInit();
            ((ISupportInitialize)MonthsComboBox).EndInit();
            ((ISupportInitialize)HideChartsComboBox).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion
    }
}
