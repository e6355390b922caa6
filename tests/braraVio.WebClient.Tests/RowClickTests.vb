Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' The site on a template whose address fields have defaults: Ort ('Nirgendwo', a text box), Newsletter (True, a check
''' box), Kundenart ('Firma', a radio list of Privat and Firma) and Rueckruf ('08:00:00', a time box). Weber holds Köln,
''' no newsletter, Privat and 14:30.
''' </summary>
Public Class DefaultsSite
    Inherits TestSite

    Public Sub New()
        Dim file As String = Path.Combine(Root, "App_Data", "crm.odb")
        Dim database As XDocument = XDocument.Load(file)
        Dim adressen As XElement = database...<table>.Single(Function(t) t.@name = "Adressen")
        ' Defaults are stored as quoted literals; the record that the row click opens differs from
        ' every default, so the form shows which value it used.
        adressen.<field>.Single(Function(f) f.@name = "Ort").@default = "'Nirgendwo'"
        adressen.<field>.Last().AddAfterSelf(<field name="Newsletter" type="BOOL" default="'True'"/>, <field name="Kundenart" type="BSTR" lookupValues="Kundenart" default="'Firma'"/>,
                                             <field name="Rueckruf" type="DATE" default="'08:00:00'"/>)
        ' That record holds false against True, Privat against Firma, and 14:30 against 08:00.
        adressen.<record>.Single(Function(r) r.<value>.Any(Function(v) v.@field = "Name" AndAlso v.Value = "Weber")).Add(
            <value field="Newsletter" type="bool">false</value>, <value field="Kundenart">Privat</value>, <value field="Rueckruf" type="date">1899-12-30T14:30:00</value>)
        database.Root.<variables>.Single().Add(<variable name="Kundenart"><item>Privat</item><item>Firma</item></variable>)
        database.Save(file)

        file = Path.Combine(Root, "Templates", "CRM", "TableLayouts", "Adressen.xml")
        Dim layout As XDocument = XDocument.Load(file)
        Dim textBox As XElement = layout...<FormControl>.Single(Function(c) c.@Name = "txtOrt")
        ' Each clone of txtOrt keeps its other attributes and sits 60px below the previous one:
        ' 130px, 190px and 250px. Its name is the type followed by the field, as in
        ' CHECKBOXNewsletter.
        Dim top As Integer = 130
        For Each control As String() In {New String() {"CHECKBOX", "Newsletter"}, New String() {"RADIOBUTTONS", "Kundenart"}, New String() {"TIME", "Rueckruf"}}
            Dim created As New XElement(textBox)
            created.@Type = "ORGDATA_CONTROL_" & control(0)
            created.@Field = control(1)
            created.@Name = control(0) & control(1)
            created.@Top = top & "px"
            textBox.AddAfterSelf(created)
            top += 60
        Next
        layout.Save(file)
    End Sub

End Class

''' <summary>
''' A row click on the address form shows the clicked record's values, not the fields' defaults, and a save then keeps them.
''' </summary>
Public Class RowClickTests
    Implements IClassFixture(Of DefaultsSite)

    Private Const Form As String = "generateFramePage.aspx?active=true&layout=Adressen&view=FormControls&Workspace=Adressen"
    Private ReadOnly _site As DefaultsSite

    Public Sub New(site As DefaultsSite)
        _site = site
    End Sub

    ''' <summary>The attributes of each input of the page.</summary>
    Private Shared Function Inputs(page As String) As List(Of Dictionary(Of String, String))
        ' Turns each input tag into a map of its quoted, HTML-decoded attributes; a repeated
        ' attribute keeps its first value, and unquoted attributes are missed.
        Return Regex.Matches(page, "<input ([^>]*)>").Cast(Of Match)().Select(Function(input) Regex.Matches(input.Groups(1).Value, "(\w+)=""([^""]*)""").Cast(Of Match)() _
            .GroupBy(Function(a) a.Groups(1).Value).ToDictionary(Function(g) g.Key, Function(g) Net.WebUtility.HtmlDecode(g.First().Groups(2).Value))).ToList()
    End Function

    ''' <summary>What a browser posts of the page's form: its text boxes, checked boxes and buttons, selected options.</summary>
    Private Shared Function Browser(page As String) As Dictionary(Of String, String)
        Dim posted As New Dictionary(Of String, String)
        For Each input As Dictionary(Of String, String) In Inputs(page)
            Dim type As String = If(input.ContainsKey("type"), input("type"), "")
            ' Text boxes are always posted, while check boxes and radio buttons are posted only
            ' when checked; an input without a value posts "on".
            If type = "text" OrElse ((type = "checkbox" OrElse type = "radio") AndAlso input.ContainsKey("checked")) Then
                posted(input("name")) = If(input.ContainsKey("value"), input("value"), "on")
            End If
        Next
        ' Takes the first option marked selected inside each select. Singleline lets the match
        ' span lines, and the lookahead keeps it within one select; the pattern expects selected
        ' to come before value.
        For Each list As Match In Regex.Matches(page, "<select name=""([^""]+)""(?:(?!</select>).)*?<option selected=""selected"" value=""([^""]*)""", RegexOptions.Singleline)
            posted(list.Groups(1).Value) = Net.WebUtility.HtmlDecode(list.Groups(2).Value)
        Next
        Return posted
    End Function

    <Fact>
    Public Sub RowClick_ShowsTheRecordsValues_AndASaveKeepsThem()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, Form)
        Dim fields As Dictionary(Of String, String) = Browser(page)
        ' Posts a click on row 1 of radList together with the rest of the form, as a browser
        ' would.
        fields("__EVENTTARGET") = "radList"
        fields("__EVENTARGUMENT") = "RowClick$1"
        page = TestSite.PostBack(client, Form, page, fields)

        fields = Browser(page)
        ' Maps the fieldId of each bound text box to the name under which the form posts it.
        Dim boxes As Dictionary(Of String, String) = Inputs(page).Where(Function(i) i.ContainsKey("fieldId") AndAlso i("type") = "text").ToDictionary(Function(i) i("fieldId"), Function(i) i("name"))
        Assert.Equal({"Weber", "Köln", "14:30:00"}, {"Name", "Ort", "Rueckruf"}.Select(Function(f) fields(boxes(f))).ToArray())
        ' No box is checked, so Newsletter shows the record's false and not its default True.
        Assert.DoesNotMatch("<input [^>]*type=""checkbox""[^>]*checked=""checked""", page)
        Assert.Matches("checked=""checked"" /><label for=""[^""]+"">Privat<", page)
        ' Only Vorname is changed and listed between ## marks; all other fields go back as the
        ' form showed them.
        fields(boxes("Vorname")) = "Julia-Marie"
        fields("changedFields") = "##" & boxes("Vorname") & "##"
        fields("btnSaveDS") = "Speichern"
        TestSite.PostBack(client, Form, page, fields)

        Dim weber As XElement = _site.Records("Adressen").Single(Function(r) TestSite.Value(r, "Name") = "Weber")
        Dim stored = Function(field As String) TestSite.Value(weber, field)
        ' The time is parsed and reformatted so that only its time of day is compared.
        Assert.Equal({"Julia-Marie", "Köln", "Privat", "14:30:00"}, {stored("Vorname"), stored("Ort"), stored("Kundenart"), DateTime.Parse(stored("Rueckruf")).ToString("HH:mm:ss")})
        Assert.False(CBool(stored("Newsletter")))
    End Sub

End Class
