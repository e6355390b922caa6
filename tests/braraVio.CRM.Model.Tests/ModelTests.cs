using System;
using System.IO;
using braraVio.CRM.Model;
using braraVio.Interop.Data;
using Xunit;

public class ModelTests
{
    [Fact]
    public void Hyperlink_BuildsTheBraravioLinkWithoutTheOidsBraces()
    {
        var link = new Hyperlink("Adressen", "{6F9619FF-8B86-D011-B42D-00C04FC964FF}", "Müller GmbH") { WsGroup = "Vertrieb", Workspace = "Kunden" };

        Assert.Equal("<a href=\"braravio://braravio/?Table=Adressen&OID=6F9619FF-8B86-D011-B42D-00C04FC964FF&WSG=Vertrieb&WS=Kunden\">Müller GmbH</a>", link.GetBraraVioUrl());
        Assert.Equal("<a href=\"braravio://braravio/?Table=Adressen&OID=42\">Nr. 42</a>", new Hyperlink("Adressen", "42", "Nr. 42").GetBraraVioUrl());
    }

    [Fact]
    public void RecordLink_IsEqualByTableAndIdOnly()
    {
        var link = new RecordLink("2", "Adressen", "Kunden", "Vertrieb");

        Assert.True(link == new RecordLink("2", "Adressen"));
        Assert.Equal(new RecordLink("2", "Adressen").GetHashCode(), link.GetHashCode());
        Assert.False(link == new RecordLink("2", "Kontakte"));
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

        Assert.True(service.ShowInApplication(new RecordLink("{2}", "Adressen")));
        Assert.Equal("Adressen", app.ActiveTable.Name);
        Assert.Equal("Schmidt AG", app.ActiveTable.Fields["Name"].Value);
        Assert.Equal("ID", app.ActiveTable.Indexes.ActiveIndex.Name);

        Assert.False(service.ShowInApplication(new RecordLink("9", "Adressen")));
        Assert.False(service.ShowInApplication(new RecordLink("1", "Unbekannt")));
        Assert.False(service.ShowInApplication(RecordLink.EmptyRecordLink));
        app.Quit();
        File.Delete(file);
    }
}
