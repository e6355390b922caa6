using System;
using System.IO;
using braraVio.Interop.Data;
using Xunit;
using DataLayer = braraVio.CRM.AttributeFilterWizard.DbServer.Server;

public class ServerTests
{
    [Fact]
    public void Initialize_HandsTheSessionToTheDataLayer_WhichSeesNoSqlDatabaseAndNoLicence()
    {
        var app = new ApplicationClass();
        app.OpenDatabase(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "crm.odb"), "ADMIN", "secret");

        new braraVio.CRM.AttributeFilterWizard.Server().Initialize(app);

        Assert.Same(app, DataLayer.OrgApplication);
        Assert.Same(app.Database, DataLayer.OrgDB);
        Assert.Equal(1, DataLayer.TenantNumber);
        Assert.False(DataLayer.IsSqlDb);
        Assert.False(DataLayer.HasLicense);
        app.Quit();
    }
}
