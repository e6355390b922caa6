Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' The site on a template whose address form has a lookup list (Kategorie), the users (Betreuer) and a radio
''' list (Status) on two tab pages beside its text boxes (Telefon1 added), and whose Adressen have an index on
''' Vorname: Schmidt (Kunde, MUELLER, aktiv) and Weber (Lieferant, ADMIN, inaktiv).
''' </summary>
Public Class FormSite
    Inherits TestSite

    Public Sub New()
        Dim file As String = Path.Combine(Root, "App_Data", "crm.odb")
        Dim database As XDocument = XDocument.Load(file)
        Dim adressen As XElement = database...<table>.Single(Function(t) t.@name = "Adressen")
        adressen.<field>.Last().AddAfterSelf(<field name="Telefon1" type="BSTR"/>, <field name="Kategorie" type="BSTR" lookupValues="Kategorie"/>,
                                             <field name="Betreuer" type="BSTR"/>, <field name="Status" type="BSTR" lookupValues="Status"/>)
        adressen.<index>.Last().AddAfterSelf(<index name="Vorname" field="Vorname"/>)
        For Each values As String() In {New String() {"Schmidt", "040 123", "Kunde", "MUELLER", "aktiv"}, New String() {"Weber", "0221 456", "Lieferant", "ADMIN", "inaktiv"}}
            adressen.<record>.Single(Function(r) r.<value>.Any(Function(v) v.@field = "Name" AndAlso v.Value = values(0))).Add(
                <value field="Telefon1"><%= values(1) %></value>, <value field="Kategorie"><%= values(2) %></value>,
                <value field="Betreuer"><%= values(3) %></value>, <value field="Status"><%= values(4) %></value>)
        Next
        database.Root.<variables>.Single().Add(<variable name="Kategorie"><item>Kunde</item><item>Lieferant</item></variable>,
                                               <variable name="Status"><item>aktiv</item><item>inaktiv</item></variable>)
        database.Save(file)

        file = Path.Combine(Root, "Templates", "CRM", "TableLayouts", "Adressen.xml")
        Dim layout As XDocument = XDocument.Load(file)
        Dim textBox As XElement = layout...<FormControl>.Single(Function(c) c.@Name = "txtVorname")
        Dim control = Function(type As String, field As String, top As String) As XElement
                          Dim created As New XElement(textBox)
                          created.@Type = "ORGDATA_CONTROL_" & type
                          created.@Field = field
                          created.@Name = type & field
                          created.@Top = top
                          Return created
                      End Function
        Dim tabs As XElement = control("TABSTRIP", "", "130px")
        tabs.Add(<Tabs>
                     <Tab Title="Allgemein" TitlePrq=""><FormControls><%= control("LOOKUPLIST", "Kategorie", "10px") %></FormControls></Tab>
                     <Tab Title="Betreuung" TitlePrq=""><FormControls><%= control("LOOKUPUSERS", "Betreuer", "10px") %><%= control("RADIOBUTTONS", "Status", "40px") %></FormControls></Tab>
                 </Tabs>)
        textBox.AddAfterSelf(control("TEXTBOX", "Telefon1", "160px"), tabs)
        layout.Save(file)
    End Sub

End Class

''' <summary>
''' The address form page of the web client and the navigation bar above it: the bar's index choice orders
''' the form's list; a row click or Markieren shows the record's lists, which a save then keeps; Neu empties
''' the form; Kopieren inserts the copy once.
''' </summary>
Public Class FormPageTests
    Implements IClassFixture(Of FormSite)

    Private Const Form As String = "generateFramePage.aspx?active=true&layout=Adressen&view=FormControls&Workspace=Adressen"
    Private ReadOnly _site As FormSite

    Public Sub New(site As FormSite)
        _site = site
    End Sub

    ''' <summary>The form's fields by field name as a browser shows them: text boxes, drop-downs (the selected option) and radio lists (the checked button).</summary>
    Private Shared Function Shown(page As String) As Dictionary(Of String, Match)
        Return Regex.Matches(page, "<input type=""text"" (?:value=""(?<value>[^""]*)"" )?maxlength=""\d+"" name=""(?<name>[^""]+)"" id=""[^""]+"" fieldId=""(?<field>\w+)""" &
                                   "|<select name=""(?<name>[^""]+)"" id=""[^""]+"" fieldId=""\w{3}_(?<field>\w+)""(?:(?!</select>).)*?<option selected=""selected"" value=""(?<value>[^""]*)""" &
                                   "|<table id=""rbl_\w+""[^>]* fieldId=""(?<field>\w+)""(?:(?!</table>).)*?name=""(?<name>[^""]+)"" value=""(?<value>[^""]*)"" checked=""checked""", RegexOptions.Singleline) _
                    .Cast(Of Match)().ToDictionary(Function(m) m.Groups("field").Value)
    End Function

    Private Shared Function Values(page As String, ParamArray fields As String()) As String()
        Dim fieldsShown As Dictionary(Of String, Match) = Shown(page)
        Return fields.Select(Function(f) If(fieldsShown.ContainsKey(f), Net.WebUtility.HtmlDecode(fieldsShown(f).Groups("value").Value), Nothing)).ToArray()
    End Function

    ''' <summary>Posts the form as the browser does: its fields as shown, with the given ones (a typed value, the event) over them.</summary>
    Private Shared Function Post(client As HttpClient, page As String, fields As IDictionary(Of String, String)) As String
        Dim posted As Dictionary(Of String, String) = Shown(page).Values.ToDictionary(Function(m) m.Groups("name").Value, Function(m) Net.WebUtility.HtmlDecode(m.Groups("value").Value))
        For Each field As KeyValuePair(Of String, String) In fields
            posted(field.Key) = field.Value
        Next
        Return TestSite.PostBack(client, Form, page, posted)
    End Function

    ''' <summary>Posts the form with a typed value saved (changedFields names its box, as the box's onchange does).</summary>
    Private Shared Function Save(client As HttpClient, page As String, field As String, value As String) As String
        Dim box As String = Shown(page)(field).Groups("name").Value
        Return Post(client, page, New Dictionary(Of String, String) From {{box, value}, {"changedFields", "##" & box & "##"}, {"btnSaveDS", "Speichern"}})
    End Function

    Private Function Addresses() As IEnumerable(Of XElement)
        Return XDocument.Load(Path.Combine(_site.Root, "App_Data", "crm.odb"))...<table>.Single(Function(t) t.@name = "Adressen").<record>
    End Function

    Private Shared Function Value(record As XElement, field As String) As String
        Return record.<value>.Where(Function(v) v.@field = field).Select(Function(v) v.Value).SingleOrDefault()
    End Function

    <Fact>
    Public Sub IndexChoice_OrdersTheList()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim list = Function() Regex.Matches(TestSite.GetPage(client, Form), "RowClick\$\d+&#39;\)"">\s*<td>([^<]*)</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        Dim names As List(Of String) = list()
        Assert.True(names.IndexOf("Schmidt") >= 0 AndAlso names.IndexOf("Schmidt") < names.IndexOf("Weber"))
        Const bar As String = "tablenavibar.aspx?activeTable=Adressen"
        ' What the form page's SetCurrentTable('Adressen') asks of the bar: the table's indexes in the index box.
        Dim page As String = TestSite.PostBack(client, bar, TestSite.GetPage(client, bar), New Dictionary(Of String, String) From {{"selectedTable", "Adressen"}, {"btnUpdateIndex", "Index"}})
        Dim index As String = Regex.Match(page, "<select name=""([^""]+\$cboIndex)""").Groups(1).Value

        TestSite.PostBack(client, bar, page, New Dictionary(Of String, String) From {{"selectedTable", "Adressen"}, {index, "Vorname"}, {"__EVENTTARGET", index}})

        names = list()
        Assert.True(names.IndexOf("Weber") >= 0 AndAlso names.IndexOf("Weber") < names.IndexOf("Schmidt"))
    End Sub

    <Fact>
    Public Sub RowClickAndMark_ThenSave_KeepTheRecordsLists()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, Form)
        Assert.Equal({"Schmidt", "Kunde", "MUELLER", "aktiv"}, Values(page, "Name", "Kategorie", "Betreuer", "Status"))

        page = Post(client, page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "radList"}, {"__EVENTARGUMENT", "RowClick$1"}})
        Assert.Equal({"Weber", "Lieferant", "ADMIN", "inaktiv"}, Values(page, "Name", "Kategorie", "Betreuer", "Status"))
        page = Post(client, page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "btnMarkDS"}})
        Assert.Equal({"Weber", "Lieferant", "ADMIN", "inaktiv"}, Values(page, "Name", "Kategorie", "Betreuer", "Status"))
        Save(client, page, "Telefon1", "0221 999")

        Dim weber As XElement = Addresses().Single(Function(r) Value(r, "Name") = "Weber")
        Assert.Equal({"0221 999", "Lieferant", "ADMIN", "inaktiv"}, {"Telefon1", "Kategorie", "Betreuer", "Status"}.Select(Function(f) Value(weber, f)).ToArray())
    End Sub

    <Fact>
    Public Sub New_EmptiesTheForm_AndTheSavedRecordHoldsOnlyWhatWasTyped()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = Post(client, TestSite.GetPage(client, Form), New Dictionary(Of String, String) From {{"__EVENTTARGET", "btnNewDS"}})
        Assert.Equal({"", "", ""}, Values(page, "Name", "Vorname", "Telefon1"))

        Save(client, page, "Name", "Neumann")

        Dim created As XElement = Addresses().Single(Function(r) Value(r, "Name") = "Neumann")
        Assert.Equal({"", "", ""}, {"Vorname", "Telefon1", "Betreuer"}.Select(Function(f) Value(created, f)).ToArray())
    End Sub

    <Fact>
    Public Sub Copy_SavedAndSavedAgain_InsertsOneRecord()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = Post(client, TestSite.GetPage(client, Form), New Dictionary(Of String, String) From {{"__EVENTTARGET", "menuPage"}, {"__EVENTARGUMENT", "copy"}})
        page = Save(client, page, "Name", "Kopie")

        Save(client, page, "Vorname", "Karl")

        Assert.Equal({"Karl"}, Addresses().Where(Function(r) Value(r, "Name") = "Kopie").Select(Function(r) Value(r, "Vorname")).ToArray())
    End Sub

End Class
