using System;
using System.IO;
using braraVio.CRM.Protocol;
using braraVio.Interop.Data;
using Xunit;

// The handler's navigation on the CRM client stand-in, as the COM server hands it a braravio:// link.
public class RepositoryTests : IDisposable
{
    /// <summary>
    /// A unique file name per test instance, so tests never share a database copy.
    /// </summary>
    private readonly string _file = Path.Combine(Path.GetTempPath(), "protocol-" + Guid.NewGuid().ToString("N") + ".odb");
    private readonly ApplicationClass _app = new ApplicationClass();
    private readonly Repository _repository = new Repository();
    private readonly TextWriter _error = Console.Error;

    public RepositoryTests()
    {
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "protocol.odb"), _file);
        _app.OpenDatabase(_file, "ADMIN", "secret");
        _repository.OrgData = _app;
    }

    public void Dispose()
    {
        Console.SetError(_error);
        _app.Quit();
        File.Delete(_file);
    }

    [Fact]
    public void NavigateToURL_MovesTheClientToTheLinkedRecord()
    {
        // The query carries Table and OID for the record, and WSG and WS for the workspace group
        // and workspace to activate.
        _repository.NavigateToURL("braravio://braravio/?Table=Adressen&OID=9a8b7c6d-5e4f-4a3b-9c2d-1e0f2a3b4c5d&WSG=Vertrieb&WS=Kunden");

        Assert.Equal("Adressen", _app.ActiveTable.Name);
        Assert.Equal("Schmidt AG", _app.ActiveTable.Fields["Name"].Value);
        Assert.Equal("Kunden", _app.Workspaces.ActiveWorkspace.Name);
        Assert.Equal("Vertrieb", _app.WorkspaceGroups.ActiveWorkspaceGroup.Name);

        // With the database's GUID before the query, and by the record's ID.
        _app.Database.Tables["Adressen"].Indexes.SetActiveIndex("ID");
        // Because the ID index was made active just before, OID=1 finds the address whose ID is 1,
        // which is Müller GmbH.
        _repository.NavigateToURL("braravio://0f8c2d5e-7a41-4b93-8e6c-3d2a1b4c5e6f/?Table=Adressen&OID=1");

        Assert.Equal("Müller GmbH", _app.ActiveTable.Fields["Name"].Value);
    }

    [Fact]
    public void NavigateToURL_TellsOfALinkItCannotFollow()
    {
        var error = new StringWriter();
        Console.SetError(error);

        // A scheme other than braravio is not followed, so no table becomes active.
        _repository.NavigateToURL("http://braravio/?Table=Adressen&OID=1");
        Assert.Null(_app.ActiveTable);
        // An unknown table is not followed either, and the error output names it in upper case, as
        // "Table: KUNDEN".
        _repository.NavigateToURL("braravio://braravio/?Table=Kunden&OID=1");
        Assert.Null(_app.ActiveTable);

        // Both refusals write to standard error, which the test has redirected to the
        // StringWriter.
        Assert.Contains("Invalid URL:", error.ToString());
        Assert.Contains("http://braravio/?Table=Adressen&OID=1", error.ToString());
        Assert.Contains("Table: KUNDEN", error.ToString());
    }
}
