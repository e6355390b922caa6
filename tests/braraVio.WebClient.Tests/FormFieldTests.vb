Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' The address form's field kinds, on a template of this file's own: its copy of the site has an address layout with
''' a date, radio buttons in two columns and a document, a contact layout, and a database whose addresses hold those
''' fields (the level from the list Stufen) and whose contacts are details of their address. The date and the radio
''' buttons show the stored value and save the one entered, "Detaildatensatz löschen" releases a contact from its
''' address, and after a row click the document button's menu downloads the clicked record's document.
''' </summary>
Public Class FormFieldTests
    Implements IClassFixture(Of FormFieldTests.Site)

    Public Class Site
        Inherits TestSite

        Public Sub New()
            WriteLayout("Adressen", {Control("DATE", "Geburtstag", 10), Control("RADIOBUTTONS", "Stufe", 40, "Columns=2;Rows=2"), Control("DOCUMENT", "Angebot", 100)}, "Name", "Vorname")
            WriteLayout("Ansprechpartner", {}, "Name", "Vorname")

            Dim file As String = Path.Combine(Root, "App_Data", "crm.odb")
            Dim database As XDocument = XDocument.Load(file)
            Dim addresses As XElement = database...<table>.Single(Function(t) t.@name = "Adressen")
            addresses.<index>.Single().AddBeforeSelf(<field name="Geburtstag" type="DATE"/>, <field name="Stufe" type="LONG" lookupValues="Stufen"/>, <field name="Angebot" type="DOCUMENT"/>)
            addresses.<record>(0).Add(<value field="Geburtstag">1975-03-14T00:00:00</value>, <value field="Stufe">3</value>)
            addresses.<record>(1).Add(<value field="Stufe">2</value>, <value field="Angebot" type="document" name="angebot.txt"><%= Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("Angebot Weber")) %></value>)
            Dim contacts As XElement = database...<table>.Single(Function(t) t.@name = "Ansprechpartner")
            contacts.<field>.Last().AddAfterSelf(<field name="AdresseID" type="LONG"/>, <index name="AdresseID" field="AdresseID"/>)
            contacts.<record>.Single().Add(<value field="AdresseID">1</value>)
            contacts.Add(<record oid="{b2c3d4e5-f6a7-4b8c-9d0e-1f2a3b4c5d6e}"><value field="Name">Schmidt</value><value field="Vorname">Tom</value><value field="AdresseID">1</value></record>)
            database.Root.Add(<relations><relation name="AdresseAnsprechpartner" master="Adressen" detail="Ansprechpartner" masterIndex="ID" detailIndex="AdresseID"/></relations>)
            database.Root.<variables>.Single().Add(<variable name="Stufen"><item>1</item><item>2</item><item>3</item><item>4</item></variable>)
            database.Save(file)
        End Sub

        Private Sub WriteLayout(table As String, controls As XElement(), ParamArray columns As String())
            Dim layout As XElement =
                <TableLayout TableLayout=<%= table %> TableTitle=<%= table %> TableTitlePrq="" TableName=<%= table %> FormDefaultHeight="200" Options="" CustomOptions="">
                    <FormControls><%= controls %></FormControls>
                    <ListColumns><%= From c In columns Select <Column HeaderText=<%= c %> Field=<%= c %> ImageList="" Width="120px" Align="left" ParserRequest="" Name=<%= c %> CustomOptions="" FontPrq="" DefaultFont="True"/> %></ListColumns>
                </TableLayout>
            layout.Save(Path.Combine(Root, "Templates", "CRM", "TableLayouts", table & ".xml"))
        End Sub

        Private Shared Function Control(type As String, field As String, top As Integer, Optional customOptions As String = "") As XElement
            Return <FormControl Type=<%= "ORGDATA_CONTROL_" & type %> Field=<%= field %> Text=<%= field %> Name=<%= field %> Top=<%= top & "px" %> Left="100px" Width="200px" Height="50px" CustomOptions=<%= customOptions %>
                       Decimals="0" WordWrap="False" MacroName="" ParserRequest="" Align="left" Flat="True" Icon="" ImageList="" MaxLength="255" ToolTip="" IsDynamicArray="False"
                       ViewStateParserRequest="" FontPrq="" DynamicParserRequest="" ProgId="" LookupValues="" IsShortcut="False" DefaultFont="True"/>
        End Function
    End Class

    Private Const Url As String = "generateFramePage.aspx?active=true&layout=Adressen&view=FormControls&Workspace=Adressen"
    Private ReadOnly _site As Site

    Public Sub New(site As Site)
        _site = site
    End Sub

    Private Shared Function DateBox(page As String) As Match
        Return Regex.Match(page, "<input type=""text"" name=""([^""]+)"" value=""([^""]*)"" id=""[^""]+"" fieldId=""Geburtstag""")
    End Function

    ''' <summary>The level's radio buttons: their posted value, whether checked, their level.</summary>
    Private Shared Function Levels(page As String) As IEnumerable(Of Match)
        Return Regex.Matches(page, "type=""radio"" name=""Stufe"" value=""([^""]+)""( checked=""checked"")? /><label[^>]*>(\d)<").Cast(Of Match)()
    End Function

    Private Shared Function Checked(page As String) As Match
        Return Levels(page).Single(Function(m) m.Groups(2).Success)
    End Function

    Private Function Record(oid As String) As XElement
        Return XDocument.Load(Path.Combine(_site.Root, "App_Data", "crm.odb"))...<record>.Single(Function(r) r.@oid = oid)
    End Function

    Private Function Schmidt(field As String) As String
        Return Record("{6f1c2b3a-0d4e-4f5a-9b6c-7d8e9f0a1b2c}").<value>.Single(Function(v) v.@field = field).Value
    End Function

    <Fact>
    Public Sub DateField_ShowsTheStoredDateAndSavesTheEnteredOne()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, Url)
        Assert.Equal("14.03.1975", DateBox(page).Groups(2).Value)

        ' A browser posts the checked radio button with the form.
        Dim saved As String = TestSite.PostBack(client, Url, page, New Dictionary(Of String, String) From {
            {DateBox(page).Groups(1).Value, "24.12.1976"}, {"Stufe", Checked(page).Groups(1).Value}, {"btnSaveDS", "Speichern"}})

        Assert.Equal("24.12.1976", DateBox(saved).Groups(2).Value)
        Assert.StartsWith("1976-12-24T00:00:00", Schmidt("Geburtstag"))
    End Sub

    <Fact>
    Public Sub RadioButtonsInColumns_ShowTheStoredLevelAndSaveTheChosenOne()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, Url)
        Assert.Equal({"1", "2", "3", "4"}, Levels(page).Select(Function(m) m.Groups(3).Value).ToArray())
        Assert.Equal("3", Checked(page).Groups(3).Value)

        Dim saved As String = TestSite.PostBack(client, Url, page, New Dictionary(Of String, String) From {
            {"Stufe", Levels(page).Single(Function(m) m.Groups(3).Value = "2").Groups(1).Value}, {"btnSaveDS", "Speichern"}})

        Assert.Equal("2", Checked(saved).Groups(3).Value)
        Assert.Equal("2", Schmidt("Stufe"))
    End Sub

    <Fact>
    Public Sub DetailDelete_ReleasesTheContactFromItsAddress()
        Const contacts As String = "generateFramePage.aspx?layout=Ansprechpartner&view=FormControls&Workspace=Adressen"
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, contacts)
        Assert.Contains("<td>Schmidt</td><td>Eva</td>", page)

        TestSite.PostBack(client, contacts, page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "menuPage"}, {"__EVENTARGUMENT", "deletedetail"}})

        Dim eva As XElement = Record("{a1b2c3d4-e5f6-4a7b-8c9d-0e1f2a3b4c5d}")
        Assert.Empty(eva.<value>.Where(Function(v) v.@field = "AdresseID"))
        page = TestSite.GetPage(client, contacts)
        Assert.DoesNotContain("<td>Eva</td>", page)
        Assert.Contains("<td>Schmidt</td><td>Tom</td>", page)
    End Sub

    <Fact>
    Public Sub DocumentMenu_AfterARowClick_DownloadsTheClickedRecordsDocument()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, Url)
        Assert.Contains("<td>Weber</td>", page)

        page = TestSite.PostBack(client, Url, page, New Dictionary(Of String, String) From {
            {"__EVENTTARGET", "radList"}, {"__EVENTARGUMENT", "RowClick$1"}, {"Stufe", Checked(page).Groups(1).Value}})

        Dim download As String = Regex.Match(Net.WebUtility.HtmlDecode(page), "window\.open\('(Library/Plugin/DocumentManager\.aspx\?[^']+)'[^>]*><img[^>]*>Speichern unter\.\.\.<").Groups(1).Value
        Assert.Equal("Angebot Weber", TestSite.GetPage(client, download))
    End Sub

End Class
