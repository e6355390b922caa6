Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' The site on a template whose address form has radio buttons in three columns for a LONG field (Bonitaet) whose
''' list holds words (gut, mittel, schlecht): a word chosen there cannot be stored in the field, so its save fails.
''' </summary>
Public Class RadioColumnsSite
    Inherits TestSite

    Public Sub New()
        Dim file As String = Path.Combine(Root, "App_Data", "crm.odb")
        Dim database As XDocument = XDocument.Load(file)
        database...<table>.Single(Function(t) t.@name = "Adressen").<field>.Last().AddAfterSelf(<field name="Bonitaet" type="LONG" lookupValues="Bonitaet"/>)
        database.Root.<variables>.Single().Add(<variable name="Bonitaet"><item>gut</item><item>mittel</item><item>schlecht</item></variable>)
        database.Save(file)

        file = Path.Combine(Root, "Templates", "CRM", "TableLayouts", "Adressen.xml")
        Dim layout As XDocument = XDocument.Load(file)
        Dim textBox As XElement = layout...<FormControl>.Single(Function(c) c.@Name = "txtOrt")
        Dim radios As New XElement(textBox)
        radios.@Type = "ORGDATA_CONTROL_RADIOBUTTONS"
        radios.@Field = "Bonitaet"
        radios.@Name = "rbBonitaet"
        radios.@Top = "130px"
        radios.@CustomOptions = "Columns=3;Rows=1"
        textBox.AddAfterSelf(radios)
        layout.Save(file)
    End Sub

End Class

''' <summary>
''' A save of the address form: one that fails ends its transaction, so what the session changes next is written.
''' </summary>
Public Class RecordSaveTests
    Implements IClassFixture(Of RadioColumnsSite)

    Private Const Form As String = "generateFramePage.aspx?active=true&layout=Adressen&view=FormControls&Workspace=Adressen"
    Private ReadOnly _site As RadioColumnsSite

    Public Sub New(site As RadioColumnsSite)
        _site = site
    End Sub

    Private Function Names() As String()
        Return XDocument.Load(Path.Combine(_site.Root, "App_Data", "crm.odb"))...<table>.Single(Function(t) t.@name = "Adressen").<record>.Select(Function(r) r.<value>.Single(Function(v) v.@field = "Name").Value).ToArray()
    End Function

    <Fact>
    Public Sub FailedSave_ThenDelete_TheDeleteIsWritten()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, Form)
        Dim schlecht As String = Regex.Match(page, "type=""radio"" name=""Bonitaet"" value=""([^""]+)"" /><label[^>]*>schlecht<").Groups(1).Value

        page = TestSite.PostBack(client, Form, page, New Dictionary(Of String, String) From {{"Bonitaet", schlecht}, {"btnSaveDS", "Speichern"}})
        Assert.Contains("alert(""Fehler beim speichern des Datensatzes:", page)
        TestSite.PostBack(client, Form, page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "menuPage"}, {"__EVENTARGUMENT", "delete"}})

        Assert.Equal({"Weber"}, Names())
    End Sub

End Class
