using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using braraVio.Interop.DbServer;
using braraVio.Tests.Shared;
using Xunit;

namespace braraVio.CRM.StaffTimes.Tests
{
    /// <summary>
    /// The staff-times control as the CRM sets it up: the database of the current user, the report
    /// (and, here, the SQL connection string: Mono has no OLE DB to take it from the database's),
    /// then RefreshReport. The user's tenants become the tenant mask and the user's functional roles
    /// the permission list that the SQL read condition is asked with; SQL Server itself is not here,
    /// so the queries end in the control's error label.
    /// </summary>
    public class StaffTimesControlTests : IClassFixture<Display>
    {
        private static void OnUiThread(Action test) => UiThread.Run(test, TimeSpan.FromMinutes(2), "RefreshReport did not finish.");

        private static T Private<T>(object control, string name)
            => (T)control.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(control);

        private static StaffTimesControl Refresh(string databaseFile, string connectionString = null)
        {
            var db = new ServerClass().Open(databaseFile, "ADMIN", "secret");
            var control = new StaffTimesControl { Database = db, ReportPath = Path.GetFullPath("StaffTimes.rdlc"), ConnectionString = connectionString };
            control.RefreshReport();
            db.Close();
            return control;
        }

        [Fact]
        public void TheUsersTenantsAndRolesGoIntoTheMaskAndTheReadCondition() => OnUiThread(() =>
        {
            var control = Refresh("crm-sql.odb", "Data Source=127.0.0.1,1;Initial Catalog=crm;User ID=crm;Password=crm;Connect Timeout=1");

            // Tenants Intern and Filiale are the second and third: bits 1 and 2.
            Assert.Equal(6, Private<int>(control, "_userTenants"));
            Assert.Equal("ADMIN", control.UserName);
            Assert.Equal("Sales;Controlling;", Private<string>(control, "_userPermissions"));
            Assert.NotEmpty(Private<Label>(control, "labelErrorOutput").Text);
        });

        [Fact]
        public void ADatabaseThatIsNotOnSqlServerIsRefused() => OnUiThread(() =>
        {
            var control = Refresh("crm.odb");

            Assert.Null(control.ConnectionString);
            Assert.Equal(0, Private<int>(control, "_userTenants"));
            Assert.Null(control.UserName);
            Assert.Empty(Private<Label>(control, "labelErrorOutput").Text);
        });
    }
}
