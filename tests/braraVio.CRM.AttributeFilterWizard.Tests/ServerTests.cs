using System;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using braraVio.CRM.AttributeFilterWizard.UI.Resources.Localization;
using braraVio.CRM.AttributeFilterWizard.UI.ViewModels;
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

    // 041's tree over the data layer that Initialize set up, behind the licence check (the stand-in holds
    // none): a database that is not on SQL Server gives the one warning node. TreeViewModel's constructor
    // makes 124's TableManager first, whose OLE DB connection Mono lacks, so the tree is built without it.
    [Fact]
    public void Tree_OfADatabaseNotOnSqlServer_IsTheWarningThatItNeedsOne()
    {
        var app = new ApplicationClass();
        app.OpenDatabase(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "crm.odb"), "ADMIN", "secret");
        new braraVio.CRM.AttributeFilterWizard.Server().Initialize(app);
        DataLayer.HasLicense = true;

        var tree = (TreeViewModel)FormatterServices.GetUninitializedObject(typeof(TreeViewModel));
        typeof(TreeViewModel).GetMethod("BuildTree", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(tree, new object[] { false });

        var node = Assert.Single(tree.Items);
        Assert.Equal(Strings.Note_SqlDatabaseRequired, node.Name);
        Assert.False(node.IsValid);
        app.Quit();
    }
}
