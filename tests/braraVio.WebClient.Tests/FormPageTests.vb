Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' The site on a template whose address form has, beside its text boxes (Telefon1 added, with a default), a lookup list (Kategorie)
''' and two tab pages: the users (Betreuer) and a date (Geburtstag); a radio list (Status), radio buttons in two columns
''' (Stufe, from the list Stufen) and a document (Angebot). Its Adressen have an index on Vorname: Schmidt (Kunde,
''' MUELLER, aktiv, born 14.03.1975, level 3) and Weber (Lieferant, ADMIN, inaktiv, level 1, an offer); its contacts
''' are details of their address: Eva of Schmidt, Tom of Weber.
''' </summary>
Public Class FormSite
    Inherits TestSite

    ''' <summary>
    ''' The TestSite base constructor prepares the site first. This constructor then rewrites
    ''' crm.odb and the Adressen layout, before any test of the class uses the fixture.
    ''' </summary>
    Public Sub New()
        Dim file As String = Path.Combine(Root, "App_Data", "crm.odb")
        Dim database As XDocument = XDocument.Load(file)
        Dim adressen As XElement = database...<table>.Single(Function(t) t.@name = "Adressen")
        ' The new field definitions follow the last existing one. Telefon1 has the default '0000',
        ' which the text box test checks is not shown in place of a stored value. Stufe is a LONG
        ' whose choices come from the list Stufen.
        adressen.<field>.Last().AddAfterSelf(<field name="Telefon1" type="BSTR" default="'0000'"/>, <field name="Kategorie" type="BSTR" lookupValues="Kategorie"/>,
                                             <field name="Betreuer" type="BSTR"/>, <field name="Status" type="BSTR" lookupValues="Status"/>,
                                             <field name="Geburtstag" type="DATE"/>, <field name="Stufe" type="LONG" lookupValues="Stufen"/>, <field name="Angebot" type="DOCUMENT"/>)
        ' IndexChoice_OrdersTheList picks this index by its name, Vorname.
        adressen.<index>.Last().AddAfterSelf(<index name="Vorname" field="Vorname"/>)
        ' Each array holds, in order, Name, Telefon1, Kategorie, Betreuer, Status and Stufe. The
        ' record is found by Name, and Single requires exactly one record with that name.
        For Each values As String() In {New String() {"Schmidt", "040 123", "Kunde", "MUELLER", "aktiv", "3"}, New String() {"Weber", "0221 456", "Lieferant", "ADMIN", "inaktiv", "1"}}
            adressen.<record>.Single(Function(r) r.<value>.Any(Function(v) v.@field = "Name" AndAlso v.Value = values(0))).Add(
                <value field="Telefon1"><%= values(1) %></value>, <value field="Kategorie"><%= values(2) %></value>,
                <value field="Betreuer"><%= values(3) %></value>, <value field="Status"><%= values(4) %></value>, <value field="Stufe"><%= values(5) %></value>)
        Next
        ' The birthday goes to the first record in file order and the document to the second one.
        adressen.<record>(0).Add(<value field="Geburtstag">1975-03-14T00:00:00</value>)
        ' The document is stored as Base64 of the UTF-8 bytes of "Angebot Weber". The download
        ' test expects exactly this text back.
        adressen.<record>(1).Add(<value field="Angebot" type="document" name="angebot.txt"><%= Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("Angebot Weber")) %></value>)
        Dim contacts As XElement = database...<table>.Single(Function(t) t.@name = "Ansprechpartner")
        ' The AdresseID field and an index of the same name are added. The relation below names
        ' this index as its detailIndex.
        contacts.<field>.Last().AddAfterSelf(<field name="AdresseID" type="LONG"/>, <index name="AdresseID" field="AdresseID"/>)
        ' Single requires the table to hold exactly one contact at this point. That contact is
        ' linked to address 1.
        contacts.<record>.Single().Add(<value field="AdresseID">1</value>)
        contacts.Add(<record oid="{b2c3d4e5-f6a7-4b8c-9d0e-1f2a3b4c5d6e}"><value field="Name">Weber</value><value field="Vorname">Tom</value><value field="AdresseID">2</value></record>)
        ' The relation joins Adressen.ID to Ansprechpartner.AdresseID.
        ' DetailDelete_DeletesTheContactsOfTheAddress depends on it.
        database.Root.Add(<relations><relation name="AdresseAnsprechpartner" master="Adressen" detail="Ansprechpartner" masterIndex="ID" detailIndex="AdresseID"/></relations>)
        ' These variables are the lists that the lookupValues attributes name.
        database.Root.<variables>.Single().Add(<variable name="Kategorie"><item>Kunde</item><item>Lieferant</item></variable>,
                                               <variable name="Status"><item>aktiv</item><item>inaktiv</item></variable>,
                                               <variable name="Stufen"><item>1</item><item>2</item><item>3</item><item>4</item></variable>)
        database.Save(file)

        file = Path.Combine(Root, "Templates", "CRM", "TableLayouts", "Adressen.xml")
        Dim layout As XDocument = XDocument.Load(file)
        ' The new controls are copied from txtVorname, so they keep its attributes except those
        ' that control overwrites.
        Dim textBox As XElement = layout...<FormControl>.Single(Function(c) c.@Name = "txtVorname")
        ' The XElement copy constructor copies txtVorname, and the copy's type, field, name and
        ' top are then set. For example, control("DATE", "Geburtstag", "40px") yields Type
        ' ORGDATA_CONTROL_DATE and Name DATEGeburtstag at top 40px.
        Dim control = Function(type As String, field As String, top As String) As XElement
                          Dim created As New XElement(textBox)
                          created.@Type = "ORGDATA_CONTROL_" & type
                          created.@Field = field
                          created.@Name = type & field
                          created.@Top = top
                          Return created
                      End Function
        Dim levels As XElement = control("RADIOBUTTONS", "Stufe", "70px")
        ' Columns=2 and Rows=2 lay the four levels out as a two-by-two grid.
        levels.@CustomOptions = "Columns=2;Rows=2"
        ' The tab strip is bound to no field. Its own controls sit inside the Tabs element added
        ' below.
        Dim tabs As XElement = control("TABSTRIP", "", "220px")
        tabs.Add(<Tabs>
                     <Tab Title="Allgemein" TitlePrq=""><FormControls><%= control("LOOKUPUSERS", "Betreuer", "10px") %><%= control("DATE", "Geburtstag", "40px") %></FormControls></Tab>
                     <Tab Title="Betreuung" TitlePrq=""><FormControls><%= control("RADIOBUTTONS", "Status", "10px") %><%= levels %><%= control("DOCUMENT", "Angebot", "130px") %></FormControls></Tab>
                 </Tabs>)
        ' The new controls are inserted in this order directly after txtVorname, with the tab
        ' strip last.
        textBox.AddAfterSelf(control("TEXTBOX", "Telefon1", "160px"), control("LOOKUPLIST", "Kategorie", "190px"), tabs)
        layout.Save(file)
    End Sub

End Class

''' <summary>
''' The address form page of the web client and the navigation bar above it: the bar's index choice orders
''' the form's list; a text box shows the stored value, not its field's default; a row click or Markieren shows the
''' record's lists, which a save then keeps; Neu empties
''' the form; Kopieren inserts the copy once, and a row click after it leaves the copy, so a save updates the
''' clicked record; the date and the radio buttons in columns show the stored value and save the one entered;
''' "Detaildatensatz löschen" deletes the address's contacts; after a row click the document button's menu downloads
''' the clicked record's document.
''' </summary>
Public Class FormPageTests
    Implements IClassFixture(Of FormSite)

    ''' <summary>
    ''' Every form request in these tests goes to this address.
    ''' </summary>
    Private Const Form As String = "generateFramePage.aspx?active=true&layout=Adressen&view=FormControls&Workspace=Adressen"
    ''' <summary>
    ''' All tests share one FormSite, so a record that one test saves stays in the file for the
    ''' tests after it.
    ''' </summary>
    Private ReadOnly _site As FormSite

    Public Sub New(site As FormSite)
        _site = site
    End Sub

    ''' <summary>
    ''' The form's fields by field name as a browser shows them: text boxes and dates, drop-downs (the selected option),
    ''' radio lists and radio buttons (the checked button; its label is the value shown).
    ''' </summary>
    Private Shared Function Shown(page As String) As Dictionary(Of String, Match)
        ' The pattern has four alternatives. It matches text inputs (whose value may come before
        ' or after the name, and which may carry a maxlength), drop-downs with their selected
        ' option, radio-list tables with their checked input, and loose radio buttons whose name
        ' is the field, with their label. For drop-downs, the three characters and underscore
        ' before the field name in fieldId are skipped. Singleline lets the dot cross line breaks.
        ' The tempered (?:(?!</select>).)*? and (?:(?!</table>).)*? parts keep each match inside
        ' one list, so a list with nothing selected cannot borrow the next list's choice.
        ' ToDictionary throws if two matches share a field.
        Return Regex.Matches(page, "<input type=""text"" (?:value=""(?<value>[^""]*)"" )?(?:maxlength=""\d+"" )?name=""(?<name>[^""]+)"" (?:value=""(?<value>[^""]*)"" )?id=""[^""]+"" fieldId=""(?<field>\w+)""" &
                                   "|<select name=""(?<name>[^""]+)"" id=""[^""]+"" fieldId=""\w{3}_(?<field>\w+)""(?:(?!</select>).)*?<option selected=""selected"" value=""(?<value>[^""]*)""" &
                                   "|<table id=""rbl_\w+""[^>]* fieldId=""(?<field>\w+)""(?:(?!</table>).)*?name=""(?<name>[^""]+)"" value=""(?<value>[^""]*)"" checked=""checked""" &
                                   "|type=""radio"" name=""(?<name>(?<field>\w+))"" value=""(?<value>[^""]+)"" checked=""checked"" /><label[^>]*>(?<text>[^<]*)<", RegexOptions.Singleline) _
                    .Cast(Of Match)().ToDictionary(Function(m) m.Groups("field").Value)
    End Function

    Private Shared Function Values(page As String, ParamArray fields As String()) As String()
        Dim fieldsShown As Dictionary(Of String, Match) = Shown(page)
        ' A field that Shown did not find, such as radio buttons with none checked, yields
        ' Nothing. For loose radio buttons the label text is returned, because the label is what
        ' the browser shows.
        Return fields.Select(Function(f) If(fieldsShown.ContainsKey(f), Net.WebUtility.HtmlDecode(fieldsShown(f).Groups(If(fieldsShown(f).Groups("text").Success, "text", "value")).Value), Nothing)).ToArray()
    End Function

    ''' <summary>Posts the form as the browser does: its fields as shown, with the given ones (a typed value, the event) over them.</summary>
    Private Shared Function Post(client As HttpClient, page As String, fields As IDictionary(Of String, String)) As String
        ' Every shown field goes back under its form name with its decoded value, and the given
        ' fields then overwrite or add entries. Fields that Shown does not match are posted only
        ' when they are given.
        Dim posted As Dictionary(Of String, String) = Shown(page).Values.ToDictionary(Function(m) m.Groups("name").Value, Function(m) Net.WebUtility.HtmlDecode(m.Groups("value").Value))
        For Each field As KeyValuePair(Of String, String) In fields
            posted(field.Key) = field.Value
        Next
        Return TestSite.PostBack(client, Form, page, posted)
    End Function

    ''' <summary>Posts the form with a typed value saved (changedFields names its box, as the box's onchange does).</summary>
    Private Shared Function Save(client As HttpClient, page As String, field As String, value As String) As String
        ' The field name is mapped to its box's form name. changedFields wraps that name in ##
        ' marks, and btnSaveDS raises the save.
        Dim box As String = Shown(page)(field).Groups("name").Value
        Return Post(client, page, New Dictionary(Of String, String) From {{box, value}, {"changedFields", "##" & box & "##"}, {"btnSaveDS", "Speichern"}})
    End Function

    Private Function Schmidt(field As String) As String
        ' Reads Schmidt's stored value from the file through the fixture.
        Return TestSite.Value(_site.Records("Adressen").Single(Function(r) TestSite.Value(r, "Name") = "Schmidt"), field)
    End Function

    <Fact>
    Public Sub IndexChoice_OrdersTheList()
        Dim client As HttpClient = _site.LoggedInClient()
        ' Fetches the form anew on each call and lists the first cell of each row whose link ends
        ' in RowClick$n') (HTML-encoded), in page order.
        Dim list = Function() Regex.Matches(TestSite.GetPage(client, Form), "RowClick\$\d+&#39;\)"">\s*<td>([^<]*)</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        Dim names As List(Of String) = list()
        ' In the default order, Schmidt comes before Weber.
        Assert.True(names.IndexOf("Schmidt") >= 0 AndAlso names.IndexOf("Schmidt") < names.IndexOf("Weber"))
        Const bar As String = "tablenavibar.aspx?activeTable=Adressen"
        ' The bar's btnUpdateIndex: the table's indexes in the index box.
        Dim page As String = TestSite.PostBack(client, bar, TestSite.GetPage(client, bar), New Dictionary(Of String, String) From {{"selectedTable", "Adressen"}, {"btnUpdateIndex", "Index"}})
        ' The box is found by its name's suffix cboIndex, whatever prefix the page puts before it.
        Dim index As String = Regex.Match(page, "<select name=""([^""]+\$cboIndex)""").Groups(1).Value

        ' Choosing Vorname and naming the box as the event target is what an auto-posting
        ' drop-down sends.
        TestSite.PostBack(client, bar, page, New Dictionary(Of String, String) From {{"selectedTable", "Adressen"}, {index, "Vorname"}, {"__EVENTTARGET", index}})

        names = list()
        ' Ordered by Vorname, Weber comes before Schmidt.
        Assert.True(names.IndexOf("Weber") >= 0 AndAlso names.IndexOf("Weber") < names.IndexOf("Schmidt"))
    End Sub

    <Fact>
    Public Sub TextBox_ShowsTheStoredValue_NotTheFieldsDefault()
        Dim client As HttpClient = _site.LoggedInClient()

        Dim page As String = TestSite.GetPage(client, Form)

        ' The form opens on Schmidt and shows the stored "040 123", not the default '0000'.
        Assert.Equal({"Schmidt", "040 123"}, Values(page, "Name", "Telefon1"))
    End Sub

    <Fact>
    Public Sub RowClickAndMark_ThenSave_KeepTheRecordsLists()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, Form)
        ' The first record is shown before any click.
        Assert.Equal({"Schmidt", "Kunde", "MUELLER", "aktiv"}, Values(page, "Name", "Kategorie", "Betreuer", "Status"))

        ' RowClick$1 selects the second row of the default list, which is Weber, so the row
        ' numbers count from zero.
        page = Post(client, page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "radList"}, {"__EVENTARGUMENT", "RowClick$1"}})
        Assert.Equal({"Weber", "Lieferant", "ADMIN", "inaktiv", "1"}, Values(page, "Name", "Kategorie", "Betreuer", "Status", "Stufe"))
        ' Marking the record must leave the same lists shown.
        page = Post(client, page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "btnMarkDS"}})
        Assert.Equal({"Weber", "Lieferant", "ADMIN", "inaktiv", "1"}, Values(page, "Name", "Kategorie", "Betreuer", "Status", "Stufe"))
        Save(client, page, "Telefon1", "0221 999")

        Dim weber As XElement = _site.Records("Adressen").Single(Function(r) TestSite.Value(r, "Name") = "Weber")
        ' Besides the new telephone number, the stored lookup, user, status and level values are
        ' still those of Weber.
        Assert.Equal({"0221 999", "Lieferant", "ADMIN", "inaktiv", "1"}, {"Telefon1", "Kategorie", "Betreuer", "Status", "Stufe"}.Select(Function(f) TestSite.Value(weber, f)).ToArray())
    End Sub

    <Fact>
    Public Sub New_EmptiesTheForm_AndTheSavedRecordHoldsOnlyWhatWasTyped()
        Dim client As HttpClient = _site.LoggedInClient()
        ' Neu is posted as an event with no argument.
        Dim page As String = Post(client, TestSite.GetPage(client, Form), New Dictionary(Of String, String) From {{"__EVENTTARGET", "btnNewDS"}})
        ' Stufe is Nothing because no level button is checked, so Shown does not list it.
        Assert.Equal({"", "", "", "", Nothing}, Values(page, "Name", "Vorname", "Telefon1", "Geburtstag", "Stufe"))

        ' No level is checked, so the browser posts none.
        Save(client, page, "Name", "Neumann")

        Dim created As XElement = _site.Records("Adressen").Single(Function(r) TestSite.Value(r, "Name") = "Neumann")
        ' Fields left untouched are stored empty, including Telefon1, which does not get its
        ' field's default.
        Assert.Equal({"", "", ""}, {"Vorname", "Telefon1", "Betreuer"}.Select(Function(f) TestSite.Value(created, f)).ToArray())
    End Sub

    <Fact>
    Public Sub Copy_SavedAndSavedAgain_InsertsOneRecord()
        Dim client As HttpClient = _site.LoggedInClient()
        ' Kopieren is posted as the page menu's event with the argument "copy".
        Dim page As String = Post(client, TestSite.GetPage(client, Form), New Dictionary(Of String, String) From {{"__EVENTTARGET", "menuPage"}, {"__EVENTARGUMENT", "copy"}})
        ' The first save inserts the copy. The second save is posted from the page it returns and
        ' must update that same record.
        page = Save(client, page, "Name", "Kopie")

        Save(client, page, "Vorname", "Karl")

        ' Exactly one record named Kopie exists, and it carries the Vorname of the second save.
        Assert.Equal({"Karl"}, _site.Records("Adressen").Where(Function(r) TestSite.Value(r, "Name") = "Kopie").Select(Function(r) TestSite.Value(r, "Vorname")).ToArray())
    End Sub

    <Fact>
    Public Sub Copy_ThenRowClickAndSave_UpdatesTheClickedRecord()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = Post(client, TestSite.GetPage(client, Form), New Dictionary(Of String, String) From {{"__EVENTTARGET", "menuPage"}, {"__EVENTARGUMENT", "copy"}})
        ' A row click straight after Kopieren, on the second row, Weber.
        page = Post(client, page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "radList"}, {"__EVENTARGUMENT", "RowClick$1"}})
        Assert.Equal({"Weber"}, Values(page, "Name"))

        Save(client, page, "Telefon1", "0221 777")

        ' The array must equal exactly one element, so only one record named Weber may exist and
        ' it must hold the new number.
        Assert.Equal({"0221 777"}, _site.Records("Adressen").Where(Function(r) TestSite.Value(r, "Name") = "Weber").Select(Function(r) TestSite.Value(r, "Telefon1")).ToArray())
    End Sub

    <Fact>
    Public Sub DateField_ShowsTheStoredDateAndSavesTheEnteredOne()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, Form)
        ' The stored date, midnight on 14 March 1975, is shown as dd.MM.yyyy.
        Assert.Equal({"14.03.1975"}, Values(page, "Geburtstag"))

        page = Save(client, page, "Geburtstag", "24.12.1976")

        Assert.Equal({"24.12.1976"}, Values(page, "Geburtstag"))
        ' Only the start is compared, so whatever is stored after the seconds does not matter.
        Assert.StartsWith("1976-12-24T00:00:00", Schmidt("Geburtstag"))
    End Sub

    <Fact>
    Public Sub RadioButtonsInColumns_ShowTheStoredLevelAndSaveTheChosenOne()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, Form)
        ' Group 1 captures each button's posted value and group 2 its label digit. These may
        ' differ, which is why the save posts the value of the button labelled 2.
        Dim levels As MatchCollection = Regex.Matches(page, "type=""radio"" name=""Stufe"" value=""([^""]+)""(?: checked=""checked"")? /><label[^>]*>(\d)<")
        Assert.Equal({"1", "2", "3", "4"}, levels.Cast(Of Match)().Select(Function(m) m.Groups(2).Value).ToArray())
        ' The checked button's label is 3, Schmidt's stored level.
        Assert.Equal({"3"}, Values(page, "Stufe"))

        ' The button's value is posted under the field name Stufe, together with the save button.
        page = Post(client, page, New Dictionary(Of String, String) From {{"Stufe", levels(1).Groups(1).Value}, {"btnSaveDS", "Speichern"}})

        Assert.Equal({"2"}, Values(page, "Stufe"))
        Assert.Equal("2", Schmidt("Stufe"))
    End Sub

    <Fact>
    Public Sub DetailDelete_DeletesTheContactsOfTheAddress()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, Form)
        Assert.Equal({"Schmidt"}, Values(page, "Name"))

        page = Post(client, page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "menuPage"}, {"__EVENTARGUMENT", "deletedetail"}})

        ' Eva, linked to Schmidt through AdresseID 1, is deleted, while Weber's contact Tom
        ' remains.
        Assert.Equal({"Tom"}, _site.Records("Ansprechpartner").Select(Function(r) TestSite.Value(r, "Vorname")).ToArray())
        ' After the delete, the form still shows Schmidt.
        Assert.Equal({"Schmidt"}, Values(page, "Name"))
    End Sub

    <Fact>
    Public Sub DocumentMenu_AfterARowClick_DownloadsTheClickedRecordsDocument()
        Dim client As HttpClient = _site.LoggedInClient()

        Dim page As String = Post(client, TestSite.GetPage(client, Form), New Dictionary(Of String, String) From {{"__EVENTTARGET", "radList"}, {"__EVENTARGUMENT", "RowClick$1"}})

        ' The page is decoded first, so the &#39; marks inside the handler become plain quotes.
        ' The match then captures the relative address that window.open receives in the "Speichern
        ' unter..." menu item.
        Dim download As String = Regex.Match(Net.WebUtility.HtmlDecode(page), "window\.open\('(Library/Plugin/DocumentManager\.aspx\?[^']+)'[^>]*><img[^>]*>Speichern unter\.\.\.<").Groups(1).Value
        ' The body of the download is the stored document's text, as seeded in FormSite.
        Assert.Equal("Angebot Weber", TestSite.GetPage(client, download))
    End Sub

End Class
