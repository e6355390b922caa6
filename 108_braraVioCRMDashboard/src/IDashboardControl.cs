using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.Reporting.WinForms;

namespace braraVio.CRM.Dashboard
{
    /// <summary>
    /// Dual interface so COM hosts can bind early through the vtable or late through IDispatch; the
    /// fixed Guid and DispIds are what compiled hosts call, so keep them unchanged.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("454DF131-1B0C-4C8C-8ABC-3A4FEA11ACEE")]
    [ComVisible(true)]
    public interface IDashboardControl
    {
        //This is the Report Server url. Used when you host the report
        //locally.
        //Example: http://localhost/ReportServer
        [DispId(0)]
        string ReportServerUrl
        {
            // Write-only: hosts can set but never read these values back.
            set;
        }

        //This is the Report Path. Starts with /. 
        //Example: /ATRReports/myreport
        [DispId(1)]
        string ReportPath
        {
            set;
        }

        //this is the connection used to get the data to the report
        //Example Server=SQLServerName;database=DatabaseName;uid=Username;Password=pwd
        [DispId(2)]
        string ConnectionString
        {
            set;
        }
        [DispId(3)]
        string DataSetNames{ set;}
        /// <summary>
        /// DataSetNames and DataSetFunctions are plain strings, so any pairing between them is a
        /// text convention, not enforced here.
        /// </summary>
        [DispId(4)]
        string DataSetFunctions{ set; }
        // the following is how often in seconds to refresh the report.
        [DispId(5)]
        int RefreshTime
        {
            set;
        }
        /// <summary>
        /// Lets the host force a refresh outside the RefreshTime interval.
        /// </summary>
        [DispId(6)]
        void RefreshReport();
        [DispId(7)]
        bool ShowToolBar
        {
            set;
        }
        [DispId(8)]
        string UserName
        {
            set;
        }
        [DispId(9)]
        Interop.DbServer.Database Database { set; }

    }

}
