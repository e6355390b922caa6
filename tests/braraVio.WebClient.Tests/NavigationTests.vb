Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>The navigation bar's Abmelden and its style menu, through the served site.</summary>
<Collection("site")>
Public Class NavigationTests

    ''' <summary>
    ''' Injected by xUnit from the "site" collection fixture, so this class shares one served site,
    ''' its files and its database with the other classes of that collection.
    ''' </summary>
    Private ReadOnly _site As TestSite

    Public Sub New(site As TestSite)
        _site = site
    End Sub

    <Fact>
    Public Sub Abmelden_EndsTheSessionAndShowsTheLogin()
        Dim client As HttpClient = _site.LoggedInClient()
        ' The bar is HTML-decoded first so that encoded quotes in its onclick attributes become
        ' the plain apostrophes the regex expects.
        Dim navibar As String = WebUtility.HtmlDecode(TestSite.GetPage(client, "navibar.aspx"))

        ' Takes the address from the onclick of the list item whose link reads Abmelden, and
        ' requests it as that click would.
        Dim response As HttpResponseMessage = client.GetAsync(Regex.Match(navibar, "<li onclick=""top.location.href='([^']+)'""[^>]*><a href=""#"">Abmelden<").Groups(1).Value).Result

        ' The test checks the redirect itself, so it expects the 302 and its Location rather than
        ' the login page behind it.
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        Assert.Equal("/login.aspx", response.Headers.Location.OriginalString)
        ' Requesting the bar again with the same client shows that the session is gone: the page
        ' sends an alert in place of the bar.
        Assert.Contains("alert('Sie sind nicht angemeldet oder Ihre Sitzung ist abgelaufen.')", TestSite.GetPage(client, "navibar.aspx"))
    End Sub

    <Fact>
    Public Sub StyleMenu_SwitchesTheBarToSmallIcons()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, "navibar.aspx")
        ' Before the switch, the bar shows the large icon with its label centred below it.
        Assert.Contains("<center><img border=""0"" src=""Library/Images/Icons/default_workspace.gif"" alt=""Adressen"" /><br />Adressen</center>", page)
        ' Reads the postback target and argument of the link labelled Kleine Symbole; for a link
        ' calling __doPostBack('a','b'), groups 1 and 2 give a and b.
        Dim item As Match = Regex.Match(WebUtility.HtmlDecode(page), "__doPostBack\('(\w+)','(\w+)'\)"">Kleine Symbole<")

        ' Posts them as __EVENTTARGET and __EVENTARGUMENT, as the link's script would.
        page = TestSite.PostBack(client, "navibar.aspx", page, New Dictionary(Of String, String) From {{"__EVENTTARGET", item.Groups(1).Value}, {"__EVENTARGUMENT", item.Groups(2).Value}})

        Assert.Contains("<img src=""Library/Images/Icons/default_workspace_small.gif"" alt="""" /><b>Adressen</b>", page)
        ' A fresh GET still has no centred icons, so the choice lasts beyond the postback's
        ' answer.
        Assert.DoesNotContain("<center>", TestSite.GetPage(client, "navibar.aspx"))
    End Sub

End Class

''' <summary>
''' The served site on a template of the tests' own: a workspace with a layout of the activities, a second due alarm of
''' ADMIN and a table of alarms without an Erledigt field.
''' </summary>
Public Class AlarmSite
    Inherits TestSite

    Public Sub New()
        ' Edits the served copy's database as XML once, before the tests of the class run.
        Dim file As String = Path.Combine(Root, "App_Data", "crm.odb")
        Dim database As XDocument = XDocument.Load(file)
        Dim activities As XElement = database...<table>.Single(Function(t) t.@name = "Aktivitaeten")
        ' The added activity is not done and has ADMIN responsible; the Mark test expects its
        ' Erledigt to change from false to True.
        activities.Add(<record oid="{7a1b2c3d-4e5f-4061-8293-a4b5c6d7e8f9}"><value field="Id">3</value><value field="Betreff">Vertrag senden</value><value field="Verantwortlich">ADMIN</value>
                           <value field="Erledigt">false</value><value field="Datum">2024-12-18T09:00:00</value></record>)
        ' The Wiedervorlagen table has an alarm property on its Alarm field but no Erledigt field,
        ' which is the case the failing Mark test depends on.
        database.Root.Element("tables").Add(
            <table name="Wiedervorlagen"><properties><property name="alarm_1">Alarm&#9;Wiedervorlagen->Betreff&#9;False</property></properties>
                <field name="Betreff" type="BSTR"/><field name="Alarm" type="BSTR"/><index name="Alarm" field="Alarm"/>
                <record oid="{8b2c3d4e-5f60-4172-93a4-b5c6d7e8f90a}"><value field="Betreff">Mahnung prüfen</value><value field="Alarm">ADMIN                         020241210080000000</value></record></table>)
        database.Save(file)

        Dim template As String = Path.Combine(Root, "Templates", "CRM")
        Dim config As XDocument = XDocument.Load(Path.Combine(template, "config.xml"))
        ' The added workspace has one full-size frame for the Aktivitaeten layout and table; the
        ' Show test expects the alarm's record to open there.
        config...<WorkSpaces>.Single().Add(
            <WorkSpace Title="Aktivitäten" TitlePrq="" CustomOptions="" Name="Aktivitaeten" Permission="" Icon="" IconSmall="">
                <WorkSpaceColumns><WorkSpaceColumn Width="100%"><WorkSpaceColumnFrames>
                    <WorkSpaceColumnFrame Height="100%" TableLayout="Aktivitaeten" Table="Aktivitaeten" FormDefaultHeight="120px"/>
                </WorkSpaceColumnFrames></WorkSpaceColumn></WorkSpaceColumns>
            </WorkSpace>)
        config.Save(Path.Combine(template, "config.xml"))
        ' The new layout is copied from the Adressen layout and saved under another name, so
        ' Adressen.xml stays unchanged.
        Dim layout As XDocument = XDocument.Load(Path.Combine(template, "TableLayouts", "Adressen.xml"))
        layout.Root.SetAttributeValue("TableLayout", "Aktivitaeten")
        layout.Root.SetAttributeValue("TableName", "Aktivitaeten")
        ' Only the controls and columns bound to Name are kept, and they are then rebound to
        ' Betreff.
        layout...<FormControl>.Where(Function(c) c.@Field <> "Name").Remove()
        layout...<Column>.Where(Function(c) c.@Field <> "Name").Remove()
        For Each control As XElement In layout...<FormControl>.Concat(layout...<Column>)
            control.@Field = "Betreff"
        Next
        layout.Save(Path.Combine(template, "TableLayouts", "Aktivitaeten.xml"))
    End Sub

End Class

''' <summary>The alarm list's button columns: mark sets the alarm's Erledigt, show opens the alarm's record in its layout.</summary>
Public Class AlarmCommandTests
    Implements IClassFixture(Of AlarmSite)

    Private Const AlarmList As String = "Library/Plugin/Alarm.aspx"
    ''' <summary>
    ''' One AlarmSite serves every test of this class, so a mark made by one test stays for the
    ''' others; each test works on a different row.
    ''' </summary>
    Private ReadOnly _site As AlarmSite

    Public Sub New(site As AlarmSite)
        _site = site
    End Sub

    ''' <summary>Posts the button column's command of the alarm's row, as its link does.</summary>
    Private Shared Function Command(client As HttpClient, page As String, name As String, subject As String) As String
        ' For each row with an onclick, this takes the rest of the line after the tag; because .
        ' stops at a line break, the row's cells must share that line.
        Dim rows As String() = Regex.Matches(page, "<tr onclick[^>]*>\s*(.*)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
        ' Single fails the test unless exactly one row has a cell holding exactly the subject.
        Dim row As String = rows.Single(Function(r) r.Contains("<td>" & subject & "</td>"))
        ' Takes the radAlarm argument that starts with the command name, as in mark$2 for name
        ' mark; the name is put into the pattern unescaped.
        Dim argument As String = Regex.Match(WebUtility.HtmlDecode(row), "__doPostBack\('radAlarm','(" & name & "\$\d+)'\)").Groups(1).Value
        Return TestSite.PostBack(client, AlarmList, page, New Dictionary(Of String, String) From {{"ddlUser", "ADMIN"}, {"__EVENTTARGET", "radAlarm"}, {"__EVENTARGUMENT", argument}})
    End Function

    <Fact>
    Public Sub Mark_SetsErledigtAndTheAlarmLeavesTheList()
        Dim client As HttpClient = _site.LoggedInClient()
        Dim page As String = TestSite.GetPage(client, AlarmList)
        Assert.Contains("<td>Vertrag senden</td>", page)

        page = Command(client, page, "mark", "Vertrag senden")

        ' The subject is gone while the other due alarm is still listed, so the list was refreshed
        ' and not just emptied.
        Assert.DoesNotContain("Vertrag senden", page)
        Assert.Contains("<td>Angebot nachfassen</td>", page)
        ' The database is reloaded from disk to confirm that the mark was written to the record
        ' with that oid.
        Dim record As XElement = XDocument.Load(Path.Combine(_site.Root, "App_Data", "crm.odb")).Descendants("record").Single(Function(r) r.@oid = "{7a1b2c3d-4e5f-4061-8293-a4b5c6d7e8f9}")
        Assert.Equal("True", record.<value>.Single(Function(v) v.@field = "Erledigt").Value)
    End Sub

    <Fact>
    Public Sub Mark_OnATableWithoutErledigt_SaysSo()
        Dim client As HttpClient = _site.LoggedInClient()

        Dim page As String = Command(client, TestSite.GetPage(client, AlarmList), "mark", "Mahnung prüfen")

        Assert.Contains("alert(""Das Feld \""Erledigt\"" wurde nicht in der Tabelle \""Wiedervorlagen\"" gefunden!"");", page)
        Assert.Contains("<td>Mahnung prüfen</td>", page)
    End Sub

    <Fact>
    Public Sub Show_OpensTheAlarmsRecordInItsLayout()
        Dim client As HttpClient = _site.LoggedInClient()

        Dim page As String = Command(client, TestSite.GetPage(client, AlarmList), "show", "Angebot nachfassen")

        ' The show command answers with a script that sends the top window to the frameset of the
        ' alarm's workspace.
        Dim address As String = Regex.Match(page, "top.location.href='([^']+)';").Groups(1).Value
        Assert.EndsWith("/generateFrames.aspx?WorkspaceGroup=Kontakte&Layout=Aktivitaeten", address)
        ' Loads that frameset as a browser would, and then the src of its frame named
        ' Aktivitaeten.
        Dim frameset As String = TestSite.GetPage(client, address)
        Dim form As String = TestSite.GetPage(client, Regex.Match(frameset, "<frame scrolling=""no"" name=""Aktivitaeten"" src=""([^""]+)""").Groups(1).Value)
        ' The Betreff box holds the alarm's subject, because AlarmSite rebound the layout from
        ' Name to Betreff.
        Assert.Matches("<input type=""text"" value=""Angebot nachfassen""[^>]*fieldId=""Betreff""", form)
    End Sub

End Class
