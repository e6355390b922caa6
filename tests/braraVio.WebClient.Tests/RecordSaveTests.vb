Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' The site on a template whose address form has radio buttons in columns for a text field (Status: aktiv, inaktiv;
''' Schmidt aktiv) and for a LONG field (Bonitaet) whose list holds words (gut, mittel, schlecht): a word chosen there
''' cannot be stored in the field, so its save fails.
''' </summary>
Public Class RadioColumnsSite
    Inherits TestSite

    Public Sub New()
        Dim file As String = Path.Combine(Root, "App_Data", "crm.odb")
        Dim database As XDocument = XDocument.Load(file)
        Dim adressen As XElement = database...<table>.Single(Function(t) t.@name = "Adressen")
        adressen.<field>.Last().AddAfterSelf(<field name="Status" type="BSTR" lookupValues="Status"/>, <field name="Bonitaet" type="LONG" lookupValues="Bonitaet"/>)
        adressen.<record>.Single(Function(r) r.<value>.Any(Function(v) v.@field = "Name" AndAlso v.Value = "Schmidt")).Add(<value field="Status">aktiv</value>)
        database.Root.<variables>.Single().Add(<variable name="Status"><item>aktiv</item><item>inaktiv</item></variable>,
                                               <variable name="Bonitaet"><item>gut</item><item>mittel</item><item>schlecht</item></variable>)
        database.Save(file)

        file = Path.Combine(Root, "Templates", "CRM", "TableLayouts", "Adressen.xml")
        Dim layout As XDocument = XDocument.Load(file)
        Dim textBox As XElement = layout...<FormControl>.Single(Function(c) c.@Name = "txtOrt")
        For Each field As String() In {New String() {"Status", "130px", "Columns=2;Rows=1"}, New String() {"Bonitaet", "190px", "Columns=3;Rows=1"}}
            Dim radios As New XElement(textBox)
            radios.@Type = "ORGDATA_CONTROL_RADIOBUTTONS"
            radios.@Field = field(0)
            radios.@Name = "rb" & field(0)
            radios.@Top = field(1)
            radios.@CustomOptions = field(2)
            textBox.AddAfterSelf(radios)
        Next
        layout.Save(file)
    End Sub

End Class

''' <summary>
''' A save of the address form: radio buttons in columns save the word chosen for a text field; a save that fails ends
''' its transaction, so what the session changes next is written.
''' </summary>
Public Class RecordSaveTests
    Implements IClassFixture(Of RadioColumnsSite)

    Private Const Form As String = "generateFramePage.aspx?active=true&layout=Adressen&view=FormControls&Workspace=Adressen"
    Private ReadOnly _site As RadioColumnsSite

    Public Sub New(site As RadioColumnsSite)
        _site = site
    End Sub

    ''' <summary>The posted value of the field's radio button that shows the text.</summary>
    Private Shared Function Radio(page As String, field As String, text As String) As String
        Return Regex.Match(page, "type=""radio"" name=""" & field & """ value=""([^""]+)""(?: checked=""checked"")? /><label[^>]*>" & text & "<").Groups(1).Value
    End Function

    <Fact>
    Public Sub RadioButtonsInColumns_OfATextField_SaveTheChosenWord()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, Form)
        Dim name As String = Regex.Match(page, "value=""([^""]*)"" maxlength=""\d+"" name=""[^""]+"" id=""[^""]+"" fieldId=""Name""").Groups(1).Value

        page = TestSite.PostBack(client, Form, page, New Dictionary(Of String, String) From {{"Status", Radio(page, "Status", "inaktiv")}, {"btnSaveDS", "Speichern"}})

        Assert.DoesNotContain("alert(", page)
        Assert.Equal("inaktiv", TestSite.Value(_site.Records("Adressen").Single(Function(r) TestSite.Value(r, "Name") = name), "Status"))
    End Sub

    <Fact>
    Public Sub FailedSave_ThenDelete_TheDeleteIsWritten()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, Form)

        page = TestSite.PostBack(client, Form, page, New Dictionary(Of String, String) From {{"Bonitaet", Radio(page, "Bonitaet", "schlecht")}, {"btnSaveDS", "Speichern"}})
        Assert.Contains("alert(""Fehler beim speichern des Datensatzes:", page)
        TestSite.PostBack(client, Form, page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "menuPage"}, {"__EVENTARGUMENT", "delete"}})

        Assert.Equal({"Weber"}, _site.Records("Adressen").Select(Function(r) TestSite.Value(r, "Name")).ToArray())
    End Sub

End Class
