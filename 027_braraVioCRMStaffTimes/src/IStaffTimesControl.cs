/*
 * COM contract for the staff-times control. The host supplies the database, report location,
 * connection, dataset details, user and refresh interval through write-only properties, and can
 * call RefreshReport.
 */
using braraVio.Interop.DbServer;
using System;
using System.Runtime.InteropServices;

namespace braraVio.CRM.StaffTimes {

    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [System.Runtime.InteropServices.Guid("81844CAC-8F71-47BE-A3E6-9536CD30A76B")]
    public interface IStaffTimesControl {

        /// <summary>
        /// DispId 0 is the COM default-member id, so late-bound clients treat Database as the
        /// object's default value.
        /// </summary>
        [DispId(0)]
        Database Database { set; }

        [DispId(1)]
        void RefreshReport();

        [DispId(2)]
        string ReportPath { set; }

        [DispId(3)]
        bool ShowToolBar { set; }

        [DispId(4)]
        string DataSetFunctions { set; }

        [DispId(5)]
        string ConnectionString { set; }

        [DispId(6)]
        string DataSetNames { set; }

        [DispId(7)]
        string ReportServerUrl { set; }

        [DispId(8)]
        int RefreshTime { set; }

        [DispId(9)]
        string UserName { set; }
    }
}
