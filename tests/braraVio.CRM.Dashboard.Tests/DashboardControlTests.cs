using System;
using System.Reflection;
using System.Windows.Forms;
using braraVio.Interop.DbServer;
using braraVio.Tests.Shared;
using Xunit;

namespace braraVio.CRM.Dashboard.Tests
{
    /// <summary>
    /// The dashboard control with the CRM's database: RefreshReport takes user name, tenant mask and
    /// permissions from the current user after it has the SQL connection string. Mono has no OLE DB
    /// to take that string apart, so the user's part is run by itself here.
    /// </summary>
    public class DashboardControlTests : IClassFixture<Display>
    {
        private static void OnUiThread(Action test) => UiThread.Run(test, TimeSpan.FromMinutes(2), "The dashboard did not finish.");

        private static T Private<T>(object control, string name)
            => (T)control.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(control);

        private static bool Step(object control, string method)
            => (bool)control.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, null);

        [Fact]
        public void TheUsersNameTenantsAndPermissionsGoIntoTheMaskAndTheReadCondition() => OnUiThread(() =>
        {
            var db = new ServerClass().Open("crm-sql.odb", "ADMIN", "secret");
            var control = new DashboardControl { Database = db, ReportPath = "Dashboard.rdlc" };

            Assert.True(Step(control, "SetUserName") && Step(control, "SetUserTenants") && Step(control, "SetUserPermissions"));

            Assert.Equal("ADMIN", control.UserName);
            Assert.Equal("Anna Admin", Private<string>(control, "_fullName"));
            // Tenants Intern and Filiale are the second and third: bits 1 and 2.
            Assert.Equal(6, Private<int>(control, "_userTenants"));
            Assert.Equal("Sales;Controlling;", Private<string>(control, "_userPermissions"));
            db.Close();
        });

        [Fact]
        public void ADatabaseThatIsNotOnSqlServerIsRefused() => OnUiThread(() =>
        {
            var db = new ServerClass().Open("crm.odb", "ADMIN", "secret");
            var control = new DashboardControl { Database = db, ReportPath = "Dashboard.rdlc", DataSetNames = "Today", DataSetFunctions = "dbo.ufnToday(@UserName,@UserTenants,@SelectedDate)" };

            control.RefreshReport();

            Assert.Null(control.ConnectionString);
            Assert.Null(control.UserName);
            Assert.Equal(0, Private<int>(control, "_userTenants"));
            Assert.Empty(Private<Label>(control, "labelErrorOutput").Text);
            db.Close();
        });
    }
}
