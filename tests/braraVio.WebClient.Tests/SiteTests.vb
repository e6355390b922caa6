Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' The web client's jobs through the served site: the login and its licence check, then, behind the
''' check, the frameset, a form page of the address layout, and the dialogs opened from the links of the
''' pages: the calendar on 066, the alarm list, SendSms on the Confidence Center stand-in, TechInfo,
''' the country choice, and the attributes dialog on address attributes added to the served copy's database.
''' </summary>
<Collection("site")>
Public Class SiteTests

    ''' <summary>
    ''' The "site" collection fixture, shared with the other classes of the collection; the database
    ''' edits made here stay for their tests.
    ''' </summary>
    Private ReadOnly _site As TestSite

    Public Sub New(site As TestSite)
        _site = site
    End Sub

    Private Function Login(user As String, password As String) As String
        ' A new client means no earlier session plays a part; the login page must offer the CRM
        ' template as a database.
        Dim client As HttpClient = _site.NewClient()
        Dim page As String = TestSite.GetPage(client, "login.aspx")
        Assert.Contains("<option value=""Templates/CRM"">", page)
        Return TestSite.PostBack(client, "login.aspx", page, New Dictionary(Of String, String) From {
            {"cboDatabase", "Templates/CRM"}, {"txtUsername", user}, {"txtPassword", password}, {"btnLogin", "Anmelden"}})
    End Function

    Private Shared Function ErrorMessage(page As String) As String
        ' Returns the decoded text of the error label, or empty when the page has no such label.
        Return Net.WebUtility.HtmlDecode(Regex.Match(page, "<span id=""lblErrorMessage""[^>]*>([^<]*)</span>").Groups(1).Value)
    End Function

    <Fact>
    Public Sub Login_IsRefusedForWantOfTheWebClientLicence()
        ' With the right password the login still fails, because the web client's add-on licence
        ' is missing.
        Dim page As String = Login("ADMIN", "secret")

        Assert.Equal("Die AddOn-Lizenz ""OSWEBCL"" wurde nicht gefunden. Bitte wenden Sie sich an Ihren Datenbank-Administrator.", ErrorMessage(page))
    End Sub

    <Fact>
    Public Sub Login_WithAWrongPassword_IsRefusedByTheDatabase()
        ' A wrong password is refused earlier, by the database, with its own message.
        Dim page As String = Login("ADMIN", "falsch")

        Assert.Equal("Die Datenbank konnte nicht geöffnet werden: Wrong password (Das Kennwort ist falsch.)", ErrorMessage(page))
    End Sub

    <Fact>
    Public Sub Frameset_IsBuiltFromTheWorkspaceOfConfigXml()
        Dim page As String = TestSite.GetPage(_site.LoggedInClient(), "generateFrames.aspx?WorkspaceGroup=Kontakte&Layout=Adressen")

        ' The frameset gives 205 pixels to the navigation bar and the rest to the bars and the
        ' layout's frame from config.xml.
        Assert.Contains("<frameset cols=""205,*""><frame src=""navibar.aspx"" name=""__OSWEBCL_Navibar""", page)
        Assert.Contains("<frame src=""tablenavibar.aspx?activeTable=Adressen"" name=""__OSWEBCL_TableNavibar""", page)
        Assert.Contains("<frame scrolling=""no"" name=""Adressen"" src=""generateFramePage.aspx?active=true&layout=Adressen&view=FormControls&Workspace=Adressen"" />", page)
    End Sub

    <Fact>
    Public Sub FormPage_IsFilledFromTheRecordAndSavesAChangedField()
        Dim client As HttpClient = _site.LoggedInClient()
        Const url As String = "generateFramePage.aspx?active=true&layout=Adressen&view=FormControls&Workspace=Adressen"
        Dim page As String = TestSite.GetPage(client, url)
        ' Keys each text box by its fieldId, so ToDictionary fails the test if two boxes share
        ' one; group 1 is the shown value and group 2 the posted name.
        Dim boxes As Dictionary(Of String, Match) = Regex.Matches(page, "<input type=""text"" value=""([^""]*)"" maxlength=""\d+"" name=""([^""]+)"" id=""[^""]+"" fieldId=""(\w+)""").Cast(Of Match)().ToDictionary(Function(m) m.Groups(3).Value)
        Assert.Equal({"Schmidt", "Peter", "Hamburg"}, {"Name", "Vorname", "Ort"}.Select(Function(f) boxes(f).Groups(1).Value).ToArray())
        Assert.Contains("<td>Weber</td><td>Julia</td><td>Köln</td>", page)

        ' Posts Name and Vorname unchanged and Ort as Bremen, with Ort's input name between ##
        ' marks in changedFields.
        Dim ort As String = boxes("Ort").Groups(2).Value
        Dim saved As String = TestSite.PostBack(client, url, page, New Dictionary(Of String, String) From {
            {boxes("Name").Groups(2).Value, "Schmidt"}, {boxes("Vorname").Groups(2).Value, "Peter"}, {ort, "Bremen"},
            {"changedFields", "##" & ort & "##"}, {"btnSaveDS", "Speichern"}})

        ' The answer shows the new value, and the file reloaded from disk holds it on the record
        ' with that oid.
        Assert.Contains("value=""Bremen""", saved)
        Dim record As XElement = XDocument.Load(Path.Combine(_site.Root, "App_Data", "crm.odb")).Descendants("record").First(Function(r) CStr(r.Attribute("oid")) = "{6f1c2b3a-0d4e-4f5a-9b6c-7d8e9f0a1b2c}")
        Assert.Equal("Bremen", record.Elements("value").Single(Function(v) CStr(v.Attribute("field")) = "Ort").Value)
    End Sub

    <Fact>
    Public Sub FormPage_OfAnUnknownLayout_StaysEmptyAndSaysThatItsFileIsMissing()
        Dim page As String = TestSite.GetPage(_site.LoggedInClient(), "generateFramePage.aspx?layout=Unbekannt&view=FormControls&Workspace=Adressen")

        ' For a layout without a file, the page binds no field, has an empty title and alerts that
        ' the file is missing.
        Assert.DoesNotContain("fieldId=", page)
        Assert.Contains("<span id=""lblPageTitle""></span>", page)
        Assert.Contains("alert(""Die Layout-Datei \""Unbekannt.xml\"" wurde nicht gefunden."")", page)
    End Sub

    <Fact>
    Public Sub FormPage_SavedWithoutATable_SaysThatNoTableIsSelected()
        Dim client As HttpClient = _site.LoggedInClient()
        ' The workspace is in no group of config.xml, so the layout's table is not opened.
        Const url As String = "generateFramePage.aspx?layout=Adressen&view=FormControls&Workspace=Unbekannt"

        Dim saved As String = TestSite.PostBack(client, url, TestSite.GetPage(client, url), New Dictionary(Of String, String) From {{"btnSaveDS", "Speichern"}})

        Assert.Contains("alert(""Fehler beim speichern des Datensatzes:\r\nEs ist keine Tabelle ausgewählt."")", saved)
    End Sub

    <Fact>
    Public Sub FormPage_OfALayoutOutsideTheTemplate_IsRefused()
        ' The layout name climbs out of the template's folder through encoded slashes; the page
        ' refuses it with an alert and sends the top window to the login.
        Dim page As String = TestSite.GetPage(_site.LoggedInClient(), "generateFramePage.aspx?layout=..%2F..%2F..%2Fweb&view=FormControls&Workspace=Adressen")

        Assert.Contains("alert(""The requested layout does not exist."");top.location.href='login.aspx';", page)
    End Sub

    <Fact>
    Public Sub Calendar_ListsTheWeeksEntriesOf066InTheUsersColours()
        Dim page As String = TestSite.OpenFromNavibar(_site.LoggedInClient(), "Kalender")

        ' Joins each entry's colour and decoded text with a space, so StartsWith checks the colour
        ' and EndsWith checks the subject.
        Dim entries As String() = Regex.Matches(page, "<li data-id=""[^""]+"" style=""color:([^;]+);""><span[^>]*>([^<]+)</span>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value & " " & Net.WebUtility.HtmlDecode(m.Groups(2).Value)).ToArray()
        ' The test expects exactly two entries, in this order, each in its user's colour, and a
        ' page count that agrees.
        Assert.Equal(2, entries.Length)
        Assert.EndsWith("Besprechung Schmidt", entries(0))
        Assert.StartsWith("#FF0000", entries(0))
        Assert.EndsWith("Rückruf Weber", entries(1))
        Assert.StartsWith("#0000FF", entries(1))
        Assert.Contains(">2 Termine<", page)
    End Sub

    <Fact>
    Public Sub AlarmList_ShowsTheUsersDueAlarms()
        Dim page As String = TestSite.OpenFromNavibar(_site.LoggedInClient(), "Alarmliste")

        ' The due alarm's row is red; the list shows one alarm, and the calendar's second entry is
        ' not among them.
        Assert.Contains("style=""color:Red;"">", page)
        Assert.Contains("<td>{4e5f6071-8293-4a4b-b5c6-d7e8f90a1b2c}</td><td>16.12.2024</td><td>N</td><td>Angebot nachfassen</td>", page)
        Assert.DoesNotContain("Rückruf Weber", page)
        Assert.Contains("id=""lblAlarmsCount"">1<", page)
    End Sub

    <Fact>
    Public Sub SendSms_HandsTheMessageToTheConfidenceCenter()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim form As String = Net.WebUtility.HtmlDecode(TestSite.GetPage(client, "generateFramePage.aspx?active=true&layout=Adressen&view=FormControls&Workspace=Adressen"))
        ' Reads the SMS button's window.open address from the decoded form; it carries the table,
        ' the record oid and the quoted, URL-encoded text.
        Dim url As String = Regex.Match(form, "value=""SMS"" onclick=""window.open\('([^']+)'").Groups(1).Value
        Assert.StartsWith("Library/Plugin/SendSms.aspx?table=Adressen&recordoid={6f1c2b3a-0d4e-4f5a-9b6c-7d8e9f0a1b2c}&txt=%22Ihr+Termin+steht.%22", url)
        Dim page As String = TestSite.GetPage(client, url)
        Assert.Contains("SMS an +49 170 1234567", page)

        ' Posts the message with its credentials, transport and send time.
        TestSite.PostBack(client, url, page, New Dictionary(Of String, String) From {
            {"sms_text", "Ihr Termin steht."}, {"sms_username", "demo"}, {"sms_passwd", "secret"}, {"sms_type", "256"}, {"sms_dt", "16.12.2024 10:00"}, {"sms_btn_ok", "Senden"}})

        ' The message is written as a file into the SMS folder; Single fails unless it is the only
        ' file there.
        Dim sms As XElement = XElement.Load(Directory.GetFiles(_site.SmsFolder).Single())
        Assert.Equal("+49 170 1234567", CStr(sms.Attribute("recipient")))
        Assert.Equal("256", CStr(sms.Attribute("transport")))
        Assert.Equal("Ihr Termin steht.", sms.Value)
    End Sub

    <Fact>
    Public Sub TechInfo_FromTheNavigationBar_ShowsWhoCreatedAndChangedTheRecord()
        Dim client As HttpClient = _site.LoggedInClient()
        Const url As String = "tablenavibar.aspx?activeTable=Adressen"
        ' What the form page's SetCurrentTable('Adressen') does: it names the table to the bar and updates its buttons.
        Dim bar As String = TestSite.PostBack(client, url, TestSite.GetPage(client, url), New Dictionary(Of String, String) From {{"selectedTable", "Adressen"}, {"btnUpdateButtons", "x"}})
        ' The bar is matched undecoded, so the postback's quotes appear as &#39;; the captured
        ' digits are the Info item's argument.
        Dim info As String = Regex.Match(bar, "__doPostBack\(&#39;tbBraravio&#39;,&#39;(\d+)&#39;\)"" title="""">Info<").Groups(1).Value
        ' Clicks Info, then decodes the answer so that its window.open address can be matched.
        bar = Net.WebUtility.HtmlDecode(TestSite.PostBack(client, url, bar, New Dictionary(Of String, String) From {{"selectedTable", "Adressen"}, {"__EVENTTARGET", "tbBraravio"}, {"__EVENTARGUMENT", info}}))

        Dim page As String = TestSite.GetPage(client, Regex.Match(bar, "window.open\('([^']+)'").Groups(1).Value)

        ' The dialog names the table in its title and shows who created the record and when it was
        ' last changed.
        Assert.Matches("<title>\s*Technische Informationen Adressen\s*</title>", page)
        Assert.Contains("id=""tech1_lblCreatedByValue"">MUELLER<", page)
        Assert.Contains("id=""tech1_lblModifyDateValue"">02.12.2024 15:45:00<", page)
    End Sub

    <Fact>
    Public Sub ChooseCountry_SavesTheChosenCountryOnTheAddress()
        Dim client As HttpClient = _site.LoggedInClient()
        Const url As String = "Library/Plugin/ChooseCountry.aspx?table=Adressen&recordoid=%7B6f1c2b3a-0d4e-4f5a-9b6c-7d8e9f0a1b2c%7D"
        Dim page As String = TestSite.GetPage(client, url)
        ' At first, the record's current country is the selected row.
        Assert.Matches("<tr class=""selected""[^>]*>\s*<td>Deutschland</td>", page)

        ' Clicks the row at index 2, then confirms with OK in a second post; the record is then
        ' expected to hold CH in Land.
        page = TestSite.PostBack(client, url, page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "choose1$gvCountries"}, {"__EVENTARGUMENT", "RowClick$2"}})
        TestSite.PostBack(client, url, page, New Dictionary(Of String, String) From {{"choose1$btnOk", "OK"}})

        Dim record As XElement = XDocument.Load(Path.Combine(_site.Root, "App_Data", "crm.odb")).Descendants("record").First(Function(r) CStr(r.Attribute("oid")) = "{6f1c2b3a-0d4e-4f5a-9b6c-7d8e9f0a1b2c}")
        Assert.Equal("CH", record.Elements("value").Single(Function(v) CStr(v.Attribute("field")) = "Land").Value)
    End Sub

    <Fact>
    Public Sub Merkmale_ListsTheValuesByTheirTextWithTheFirstSelected()
        Dim file As String = Path.Combine(_site.Root, "App_Data", "crm.odb")
        Dim database As XDocument = XDocument.Load(file)
        ' Adds empty address attribute tables, with one attribute and two values, to the served
        ' database; they stay there for later tests.
        database.Root.Element("tables").Add(
            <table name="Adressmerkmale"/>,
            <table name="MerkmalgruppeAdressen"><field name="Gruppe" type="BSTR"/></table>,
            <table name="MerkmallisteAdressen"><field name="Merkmal" type="BSTR"/><index name="Merkmal" field="Merkmal"/>
                <record oid="l1"><value field="Merkmal">Bonität</value></record></table>,
            <table name="WerteMerkmalAdressen"><field name="ID" type="BSTR"/><field name="Wert" type="BSTR"/>
                <record oid="w1"><value field="ID">B1</value><value field="Wert">gut</value></record>
                <record oid="w2"><value field="ID">B2</value><value field="Wert">mittel</value></record></table>)
        database.Save(file)

        Dim page As String = TestSite.GetPage(_site.LoggedInClient(), "Library/Plugin/Merkmale.aspx?table=Adressmerkmale")

        ' Each value is listed by its text, with its ID as the option value, and the first value
        ' is selected.
        Assert.Matches("<select name=""merkmal1\$lstValue""[^>]*>\s*<option value=""B1"" selected=""selected"">\s*gut\s*</option><option value=""B2"">\s*mittel\s*</option>", page)
    End Sub

    ''' <summary>Contact attributes in the served copy's database (added once for the tests that share the site), with one stored entry.</summary>
    Private Function AddContactAttributes() As String
        Dim file As String = Path.Combine(_site.Root, "App_Data", "crm.odb")
        Dim database As XDocument = XDocument.Load(file)
        ' Adds the tables only when they are absent, so both tests that call this share one set in
        ' either order.
        If Not database...<table>.Any(Function(t) t.@name = "AnsprechpartnerMerkmale") Then
            database.Root.Element("tables").Add(
                <table name="AnsprechpartnerMerkmale"><field name="ID" type="LONG"/><field name="Gruppe" type="BSTR"/><field name="Merkmal" type="BSTR"/><field name="Wert" type="BSTR"/><field name="Beschreibung" type="BSTR"/>
                    <record oid="a1"><value field="ID">7</value><value field="Gruppe">Freizeit</value><value field="Merkmal">Hobby</value><value field="Wert">Lesen</value><value field="Beschreibung">seit 2010</value></record></table>,
                <table name="MerkmalgruppeAnsprechpartner"><field name="Gruppe" type="BSTR"/><record oid="g1"><value field="Gruppe">Freizeit</value></record></table>,
                <table name="MerkmallisteAnsprechpartner"><field name="Merkmal" type="BSTR"/><index name="Merkmal" field="Merkmal"/>
                    <record oid="h1"><value field="Merkmal">Hobby</value></record></table>,
                <table name="WerteMerkmalAnsprechpartner"><field name="ID" type="BSTR"/><field name="Wert" type="BSTR"/>
                    <record oid="w1"><value field="ID">L1</value><value field="Wert">Lesen</value></record>
                    <record oid="w2"><value field="ID">S1</value><value field="Wert">Segeln</value></record></table>)
            database.Save(file)
        End If
        Return file
    End Function

    ''' <summary>The oid, ID, group, attribute and value of the contact attribute with the description.</summary>
    Private Shared Function ContactAttribute(file As String, description As String) As String()
        ' Single fails unless exactly one entry has the description, so each test stores its own
        ' description.
        Dim entry As XElement = XDocument.Load(file)...<table>.Single(Function(t) t.@name = "AnsprechpartnerMerkmale").<record>.Single(Function(r) r.<value>.Any(Function(v) v.@field = "Beschreibung" AndAlso v.Value = description))
        ' Returns five items: the oid, then ID, Gruppe, Merkmal and Wert, with an empty string for
        ' any missing value.
        Return {entry.@oid}.Concat({"ID", "Gruppe", "Merkmal", "Wert"}.Select(Function(f) If(entry.<value>.SingleOrDefault(Function(v) v.@field = f)?.Value, ""))).ToArray()
    End Function

    <Fact>
    Public Sub Merkmale_Edited_IsSavedOnTheEditedEntry()
        Dim file As String = AddContactAttributes()
        Dim client As HttpClient = _site.LoggedInClient()
        Const url As String = "Library/Plugin/Merkmale.aspx?table=AnsprechpartnerMerkmale&recordoid=a1"

        ' Edits entry a1 by choosing attribute h1, value S1 and a new description, then saves with
        ' Aktualisieren.
        TestSite.PostBack(client, url, TestSite.GetPage(client, url), New Dictionary(Of String, String) From {
            {"merkmal1$lstAttributes", "h1"}, {"merkmal1$lstValue", "S1"}, {"merkmal1$txtMemo", "seit 2012"}, {"merkmal1$btnOk", "Aktualisieren"}})

        ' The same oid, ID and group now hold the value's text, Segeln, and not its ID.
        Assert.Equal({"a1", "7", "Freizeit", "Hobby", "Segeln"}, ContactAttribute(file, "seit 2012"))
    End Sub

    <Fact>
    Public Sub Merkmale_New_WithAllGroupsShown_IsSavedWithoutAGroup()
        Dim file As String = AddContactAttributes()
        Dim client As HttpClient = _site.LoggedInClient()
        Const url As String = "Library/Plugin/Merkmale.aspx?table=AnsprechpartnerMerkmale"
        Dim page As String = TestSite.GetPage(client, url)
        ' A new entry starts with the empty Alle choice selected as its group.
        Assert.Matches("<option value="""" selected=""selected"">\s*&lt;Alle&gt;\s*</option>", page)

        TestSite.PostBack(client, url, page, New Dictionary(Of String, String) From {
            {"merkmal1$lstAttributes", "h1"}, {"merkmal1$lstValue", "L1"}, {"merkmal1$txtMemo", "Jolle"}, {"merkmal1$btnOk", "OK"}})

        ' Skip(2) drops the oid and ID: the new entry has no group, but it has the chosen
        ' attribute and the value's text.
        Assert.Equal({"", "Hobby", "Lesen"}, ContactAttribute(file, "Jolle").Skip(2))
        ' The entry without a group opens again for editing.
        Assert.DoesNotContain("Es ist ein Fehler aufgetreten", TestSite.GetPage(client, url & "&recordoid=" & ContactAttribute(file, "Jolle")(0)))
    End Sub

End Class
