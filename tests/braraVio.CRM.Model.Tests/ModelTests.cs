/*
 * Tests model types. Hyperlink must build an HTML anchor with a braravio link, and RecordLink
 * equality must depend on table and ID only. RecordLinkService must move the application to a
 * record, or to the workspace that shows its table, on a temporary copy of crm.odb.
 * BackgroundTaskManager must post its completion through the current SynchronizationContext even
 * when the work throws.
 */
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Threading;
using System.Xml.Linq;
using braraVio.CRM.Model;
using braraVio.Interop.Data;
using Xunit;

public class ModelTests
{
    [Fact]
    public void Hyperlink_BuildsTheBraravioLinkWithoutTheOidsBraces()
    {
        var link = new Hyperlink("Adressen", "{6F9619FF-8B86-D011-B42D-00C04FC964FF}", "Müller GmbH") { WsGroup = "Vertrieb", Workspace = "Kunden" };

        // The braces around the OID are left out, and WsGroup and Workspace become the WSG and WS
        // query parameters.
        Assert.Equal("<a href=\"braravio://braravio/?Table=Adressen&OID=6F9619FF-8B86-D011-B42D-00C04FC964FF&WSG=Vertrieb&WS=Kunden\">Müller GmbH</a>", link.GetBraraVioUrl());
        // Without a workspace group or workspace, the query ends after the OID.
        Assert.Equal("<a href=\"braravio://braravio/?Table=Adressen&OID=42\">Nr. 42</a>", new Hyperlink("Adressen", "42", "Nr. 42").GetBraraVioUrl());
    }

    [Fact]
    public void RecordLink_IsEqualByTableAndIdOnly()
    {
        var link = new RecordLink("2", "Adressen", "Kunden", "Vertrieb");

        // The workspace and group arguments are ignored by ==. Equal hash codes keep equal links
        // together in hash-based collections.
        Assert.True(link == new RecordLink("2", "Adressen"));
        Assert.Equal(new RecordLink("2", "Adressen").GetHashCode(), link.GetHashCode());
        Assert.False(link == new RecordLink("2", "Kontakte"));
        // Equals with null returns false rather than throwing.
        Assert.False(link.Equals(null));
        Assert.True(new RecordLink("", "").IsEmpty);
    }

    [Fact]
    public void RecordLinkService_MovesTheClientToTheRecord()
    {
        string file = Path.Combine(Path.GetTempPath(), "recordlink-" + Guid.NewGuid().ToString("N") + ".odb");
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "crm.odb"), file);
        var app = new ApplicationClass();
        app.OpenDatabase(file, "ADMIN", "secret");
        app.Database.Tables["Adressen"].Indexes.SetActiveIndex("ID");
        var service = new RecordLinkService(app);

        // The ID "{2}" with braces still finds address 2, Schmidt AG, and the active index remains
        // ID.
        Assert.True(service.ShowInApplication(new RecordLink("{2}", "Adressen")));
        Assert.Equal("Adressen", app.ActiveTable.Name);
        Assert.Equal("Schmidt AG", app.ActiveTable.Fields["Name"].Value);
        Assert.Equal("ID", app.ActiveTable.Indexes.ActiveIndex.Name);

        // An unknown ID, an unknown table and the empty link each return false.
        Assert.False(service.ShowInApplication(new RecordLink("9", "Adressen")));
        Assert.False(service.ShowInApplication(new RecordLink("1", "Unbekannt")));
        Assert.False(service.ShowInApplication(RecordLink.EmptyRecordLink));
        app.Quit();
        File.Delete(file);
    }

    [Fact]
    public void RecordLinkService_OpensTheWorkspaceThatShowsTheTable()
    {
        string file = Path.Combine(Path.GetTempPath(), "recordlink-" + Guid.NewGuid().ToString("N") + ".odb");
        // The copied database's XML gets layouts, workspaces and a workspace group added before it
        // is saved and opened.
        var doc = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "crm.odb"));
        // The workspace "Kunden" holds a tabs frame (another table) above the frame that shows Adressen.
        doc.Root.Add(
            new XElement("layouts",
                new XElement("layout", new XAttribute("name", "Adressen"), new XAttribute("table", "Adressen")),
                new XElement("layout", new XAttribute("name", "Vorgaenge"), new XAttribute("table", "Vorgaenge"))),
            new XElement("workspaces",
                new XElement("workspace", new XAttribute("name", "Vorgaenge"),
                    new XElement("column", new XElement("frame", new XAttribute("layout", "Vorgaenge")))),
                new XElement("workspace", new XAttribute("name", "Kunden"),
                    new XElement("column",
                        new XElement("frame", new XElement("column", new XElement("frame", new XAttribute("layout", "Vorgaenge")))),
                        new XElement("frame", new XAttribute("layout", "Adressen"))))),
            new XElement("workspaceGroups",
                new XElement("workspaceGroup", new XAttribute("name", "Vertrieb"),
                    new XElement("workspace", new XAttribute("name", "Vorgaenge")),
                    new XElement("workspace", new XAttribute("name", "Kunden")))));
        doc.Save(file);
        var app = new ApplicationClass();
        app.OpenDatabase(file, "ADMIN", "secret");
        app.Database.Tables["Adressen"].Indexes.SetActiveIndex("ID");
        var service = new RecordLinkService(app);

        // Kunden becomes active, even though Vorgaenge comes first in the group and Kunden's first
        // frame nests another table. Only Kunden has a frame with the Adressen layout.
        Assert.True(service.ShowInApplication(new RecordLink("{2}", "Adressen")));
        Assert.Equal("Kunden", app.Workspaces.ActiveWorkspace?.Name);
        Assert.Equal("Adressen", app.ActiveTable.Name);
        app.Quit();
        File.Delete(file);
    }

    /// <summary>The UI thread's context: what is posted to it runs on the test's thread when it pumps.</summary>
    private sealed class UiContext : SynchronizationContext
    {
        /// <summary>
        /// A blocking collection lets the test wait, with a timeout, for the callback that is
        /// posted from another thread.
        /// </summary>
        public readonly BlockingCollection<Action> Posted = new BlockingCollection<Action>();
        /// <summary>
        /// Post only queues the callback, so it runs only when the test takes it and calls it.
        /// </summary>
        public override void Post(SendOrPostCallback d, object state) => Posted.Add(() => d(state));
    }

    [Fact]
    public void BackgroundTaskManager_CompletesATaskThatFailed()
    {
        // The previous context is restored in finally so the test's context does not stay on the
        // thread for later tests.
        var previous = SynchronizationContext.Current;
        var ui = new UiContext();
        SynchronizationContext.SetSynchronizationContext(ui);
        try
        {
            bool completed = false;
            // The work throws, and the test expects the completion callback to run anyway.
            BackgroundTaskManager.RunBackgroundTask<string>(() => throw new InvalidOperationException("no database"), result => completed = true);

            // Waits up to 30 seconds for the completion to be posted, then runs it on the test
            // thread as a UI thread's message pump would.
            Assert.True(ui.Posted.TryTake(out var completion, TimeSpan.FromSeconds(30)));
            completion();
            Assert.True(completed);
        }
        finally
        {
            SynchronizationContext.SetSynchronizationContext(previous);
        }
    }
}
