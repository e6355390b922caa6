Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' The calendar page's work on an appointment (ctl_Calendar on 066) through the served site, on a site of
''' its own: the details of a clicked appointment, the advanced edit form opened from the edit link with its
''' Update, and a posted move; the details of an id that is not in the week, and the Update of an appointment
''' that is no longer in the week.
''' </summary>
Public Class CalendarTests
    Implements IClassFixture(Of TestSite)

    ''' <summary>
    ''' Every request in these tests goes to this one page, and each postback is built from the page
    ''' that the previous request returned.
    ''' </summary>
    Private Const Url As String = "Library/Plugin/Calendar.aspx"
    ''' <summary>
    ''' This is the oid of an appointment record in the site's crm.odb. The edit test and the move
    ''' test change this record and read it back by this oid.
    ''' </summary>
    Private Const Termin As String = "{1b2c3d4e-5f60-4718-8293-a4b5c6d7e8f9}"
    ''' <summary>
    ''' This is the oid of a record that the calendar shows as a clickable entry. Its details name
    ''' "Aktivitäten" as their table.
    ''' </summary>
    Private Const Aktivitaet As String = "{2c3d4e5f-6071-4829-93a4-b5c6d7e8f901}"
    ''' <summary>
    ''' IClassFixture gives every test in this class the same TestSite, so they all share one
    ''' database file. A test that needs a field in a given state writes that state itself before it
    ''' logs in.
    ''' </summary>
    Private ReadOnly _site As TestSite
    Private ReadOnly _file As String

    Public Sub New(site As TestSite)
        _site = site
        ' This is the database file of the served site. It is plain XML, so the tests can both
        ' prepare it and check it with LINQ to XML.
        _file = Path.Combine(site.Root, "App_Data", "crm.odb")
    End Sub

    ''' <summary>
    ''' Reloads the file on each call, so it reads what the site last saved. Single throws if no
    ''' record has the oid, or if more than one does.
    ''' </summary>
    Private Function Record(oid As String) As XElement
        Return XDocument.Load(_file)...<record>.Single(Function(r) r.@oid = oid)
    End Function

    ''' <summary>
    ''' Single requires the field to occur exactly once among the record's values.
    ''' </summary>
    Private Function Value(oid As String, field As String) As String
        Return Record(oid).<value>.Single(Function(v) v.@field = field).Value
    End Function

    ''' <summary>What a click on the appointment does (ShowAppointmentDetails): the hidden field takes its id, the hidden button posts.</summary>
    Private Shared Function ShowDetails(client As HttpClient, page As String, id As String) As String
        ' Sets the two fields that the click handler sets in the browser and posts the page. The
        ' other form fields come from the page passed in.
        Return TestSite.PostBack(client, Url, page, New Dictionary(Of String, String) From {{"orgCalA$appointmentId", id}, {"orgCalA$btnAppointmentDetails", "Details"}})
    End Function

    ''' <summary>
    ''' Returns the text of the span orgCalA_lblApp plus the label, or an empty string when no such
    ''' span exists. HtmlDecode turns entities back into characters such as ü, so the result
    ''' compares with plain strings.
    ''' </summary>
    Private Shared Function Detail(page As String, label As String) As String
        Return Net.WebUtility.HtmlDecode(Regex.Match(page, "<span id=""orgCalA_lblApp" & label & """>([^<]*)</span>").Groups(1).Value)
    End Function

    ''' <summary>Follows the appointment's edit link (a postback of the scheduler) to the advanced edit form.</summary>
    Private Shared Function OpenForm(client As HttpClient, page As String, id As String) As String
        ' Finds the li element whose data-id is the oid. The oid is escaped because its braces
        ' would otherwise be read as regex syntax. The lazy match then runs to the first
        ' __doPostBack call of a link labelled Bearbeiten and captures its target and argument,
        ' which sit between HTML-encoded quotes (&#39;). Without RegexOptions.Singleline, the li
        ' element and its link must be on one line.
        Dim link As Match = Regex.Match(page, "<li data-id=""" & Regex.Escape(id) & """.*?__doPostBack\(&#39;([^&]+)&#39;,&#39;([^&]+)&#39;\)"">Bearbeiten<")
        ' Posts the captured target and argument just as the browser's __doPostBack would post
        ' them.
        Return TestSite.PostBack(client, Url, page, New Dictionary(Of String, String) From {{"__EVENTTARGET", link.Groups(1).Value}, {"__EVENTARGUMENT", link.Groups(2).Value}})
    End Function

    <Fact>
    Public Sub Details_OfAClickedAppointment_AreShown()
        Dim database As XDocument = XDocument.Load(_file)
        ' The title is written to the file before the client logs in. That way the Tablename
        ' detail shows "Aktivitäten".
        database...<table>.Single(Function(t) t.@name = "Aktivitaeten").@staticTitle = "Aktivitäten"
        database.Save(_file)
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, Url)
        ' Checks that the appointment is rendered with its click handler carrying its oid before
        ' the click is simulated.
        Assert.Contains("<span onclick=""ShowAppointmentDetails(&#39;" & Aktivitaet & "&#39;)"">", page)

        page = ShowDetails(client, page, Aktivitaet)

        ' The six labels are read from one details page. The subject and the info both show
        ' "Rückruf Weber", and the start shows today's date at 14:00.
        Assert.Equal({"Rückruf Weber", Date.Today.ToString("dd.MM.yyyy") & " 14:00:00", "Aktivitäten", "Telefonat", "MUELLER", "Rückruf Weber"},
                     {"Subject", "Start", "Tablename", "Type", "Responsible", "Info"}.Select(Function(label) Detail(page, label)).ToArray())
    End Sub

    <Fact>
    Public Sub EditForm_ShowsTheStoredValuesAndItsUpdateWritesTheRecord()
        ' The appointment table's types, as the template's activities have them; not yet done (the move test sets it).
        Dim database As XDocument = XDocument.Load(_file)
        ' Pointing the Typ field at the lookup list Typ fills cboType from that list. The
        ' assertion on cboType then expects Telefonat followed by Besuch.
        database...<table>.Single(Function(t) t.@name = "calA_Termine").<field>.Single(Function(f) f.@name = "Typ").@lookupValues = "Typ"
        ' Erledigt starts as False, so the ticked chkDone posted below has to change it to True.
        database...<record>.Single(Function(r) r.@oid = Termin).<value>.Single(Function(v) v.@field = "Erledigt").Value = "False"
        database.Save(_file)
        Dim client As HttpClient = _site.LoggedInClient()

        ' Opens the form from a freshly fetched page of the current week.
        Dim form As String = OpenForm(client, TestSite.GetPage(client, Url), Termin)

        Assert.Contains("value=""Besprechung Schmidt"" name=""orgCalA$Form$txtSubject""", form)
        Assert.Matches("name=""orgCalA\$Form\$txtMemo""[^>]*>\s*Angebot durchgehen</textarea>", form)
        ' The info box shows two lines, separated by \r\n, inside the textarea.
        Assert.Matches("name=""orgCalA\$Form\$txtInfo""[^>]*>\s*Peter Schmidt\r\nHamburg</textarea>", form)
        Assert.Matches("<select name=""orgCalA\$Form\$cboType""[^>]*>\s*<option value=""Telefonat"">[^<]*</option><option value=""Besuch"">", form)
        Assert.Matches("<select name=""orgCalA\$Form\$cboResponsible""[^>]*>\s*<option value=""ADMIN"" selected=""selected"">", form)

        ' The form's date boxes take dd.MM.yyyy followed by a time.
        Dim day As String = Date.Today.ToString("dd.MM.yyyy")
        ' Each field of the form is posted explicitly. "on" is what a browser posts for a ticked
        ' check box, and btnUpdate is the button that triggers the save.
        Dim saved As String = TestSite.PostBack(client, Url, form, New Dictionary(Of String, String) From {
            {"orgCalA$Form$appointmentKind", "rdbAppointment1"}, {"orgCalA$Form$txtSubject", "Besprechung Schmidt und Weber"},
            {"orgCalA$Form$dtStart", day & " 12:00"}, {"orgCalA$Form$dtEnd", day & " 13:00"}, {"orgCalA$Form$cboType", "Besuch"},
            {"orgCalA$Form$cboResponsible", "MUELLER"}, {"orgCalA$Form$cboCreator", "ADMIN"}, {"orgCalA$Form$txtMemo", "Muster mitnehmen"},
            {"orgCalA$Form$chkDone", "on"}, {"orgCalA$Form$btnUpdate", "Speichern"}})

        ' The response to the Update shows the details of the saved appointment.
        Assert.Equal({"Besprechung Schmidt und Weber", "Besuch", "MUELLER", "Muster mitnehmen"}, {"Subject", "Type", "Responsible", "Memo"}.Select(Function(label) Detail(saved, label)).ToArray())
        ' Only the first 19 characters of Datum (yyyy-MM-ddTHH:mm:ss) are compared, so anything
        ' stored after the seconds is ignored. The 12:00 entered on the form must come back as
        ' T12:00:00.
        Assert.Equal({"Besprechung Schmidt und Weber", "Besuch", "True", "MUELLER", "Muster mitnehmen", Date.Today.ToString("yyyy-MM-dd") & "T12:00:00"},
                     {Value(Termin, "Betreff"), Value(Termin, "Typ"), Value(Termin, "Erledigt"), Value(Termin, "Verantwortlich"), Value(Termin, "Memo"), Value(Termin, "Datum").Substring(0, 19)})
    End Sub

    <Fact>
    Public Sub Move_ChangesOnlyStartAndEnd()
        ' Done, as the stand-in writes a boolean, so that a move which drops it shows.
        Dim database As XDocument = XDocument.Load(_file)
        database...<record>.Single(Function(r) r.@oid = Termin).<value>.Single(Function(v) v.@field = "Erledigt").Value = "True"
        database.Save(_file)
        ' The snapshot is taken from the file after the write above, so it already holds Erledigt
        ' as True.
        Dim before As XElement = Record(Termin)
        Dim client As HttpClient = _site.LoggedInClient()
        Dim day As String = Date.Today.ToString("yyyy-MM-dd")

        ' The scheduler's move event is posted directly. Its argument holds "Move", the oid, the
        ' new start and the new end, separated by semicolons, with times in the form
        ' yyyy-MM-ddTHH:mm.
        TestSite.PostBack(client, Url, TestSite.GetPage(client, Url), New Dictionary(Of String, String) From {
            {"__EVENTTARGET", "orgCalA$schedule"}, {"__EVENTARGUMENT", "Move;" & Termin & ";" & day & "T08:00;" & day & "T09:30"}})

        Dim after As XElement = Record(Termin)
        ' The posted 08:00 and 09:30 must read back as T08:00:00 and T09:30:00.
        Assert.Equal({day & "T08:00:00", day & "T09:30:00"}, {"Datum", "DatumBis"}.Select(Function(f) after.<value>.Single(Function(v) v.@field = f).Value.Substring(0, 19)).ToArray())
        ' Every other value is compared as "field=value" in document order. A value that changed,
        ' went missing or moved would fail the test.
        Assert.Equal(before.<value>.Where(Function(v) v.@field <> "Datum" AndAlso v.@field <> "DatumBis").Select(Function(v) v.@field & "=" & v.Value).ToArray(),
                     after.<value>.Where(Function(v) v.@field <> "Datum" AndAlso v.@field <> "DatumBis").Select(Function(v) v.@field & "=" & v.Value).ToArray())
    End Sub

    <Fact>
    Public Sub Details_OfAnAppointmentNotInTheWeek_ShowTheError()
        Dim client As HttpClient = _site.LoggedInClient()

        ' This oid is not among the week's appointments, yet the click is posted with it as the
        ' browser would post any id.
        Dim page As String = ShowDetails(client, TestSite.GetPage(client, Url), "{4e5f6071-8293-4a4b-b5c6-d7e8f90a1b2c}")

        ' The page reports the failure through a script alert carrying the message.
        Assert.Contains("alert('appointment is null');", page)
    End Sub

    <Fact>
    Public Sub EntryCount_AfterTheNextWeekIsPicked_CountsThatWeek()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, Url)
        ' The current week holds two appointments.
        Assert.Contains("<span id=""orgCalA_lblAppEntries"">2 Termine</span>", page)

        ' Posting the calendar control with a date seven days ahead (yyyy-MM-dd) switches the page
        ' to the following week.
        page = TestSite.PostBack(client, Url, page, New Dictionary(Of String, String) From {
            {"__EVENTTARGET", "orgCalA$calendar"}, {"__EVENTARGUMENT", Date.Today.AddDays(7).ToString("yyyy-MM-dd")}})

        Assert.Contains("<span id=""orgCalA_lblAppEntries"">0 Termine</span>", page)
    End Sub

    <Fact>
    Public Sub Update_OfAnAppointmentNoLongerInTheWeek_SavesNothing()
        ' The whole record is kept as serialized XML, so any change to it would show.
        Dim before As String = Record(Aktivitaet).ToString()
        Dim client As HttpClient = _site.LoggedInClient()
        ' The edit form is opened while the appointment is still in the displayed week.
        Dim form As String = OpenForm(client, TestSite.GetPage(client, Url), Aktivitaet)
        ' The next week picked in the calendar beside the open form.
        form = TestSite.PostBack(client, Url, form, New Dictionary(Of String, String) From {
            {"orgCalA$Form$appointmentKind", "rdbAppointment1"}, {"__EVENTTARGET", "orgCalA$calendar"}, {"__EVENTARGUMENT", Date.Today.AddDays(7).ToString("yyyy-MM-dd")}})

        ' The Update is posted after the week was switched, so the appointment is no longer among
        ' those displayed. appointmentKind is posted again, as it is with every post of the form.
        Dim page As String = TestSite.PostBack(client, Url, form, New Dictionary(Of String, String) From {
            {"orgCalA$Form$appointmentKind", "rdbAppointment1"}, {"orgCalA$Form$txtSubject", "Rückruf verschoben"}, {"orgCalA$Form$cboType", "Besuch"}, {"orgCalA$Form$btnUpdate", "Speichern"}})

        ' The failed lookup surfaces as an alert. The record in the file is unchanged, down to its
        ' serialized text.
        Assert.Contains("alert('Object reference not set to an instance of an object');", page)
        Assert.Equal(before, Record(Aktivitaet).ToString())
    End Sub

End Class
