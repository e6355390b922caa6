Imports System.IO
Imports System.Xml.Linq
Imports braraVio.Calendar.Model
Imports braraVio.Calendar.Service
Imports braraVio.Interop.DbServer

''' <summary>
''' xUnit builds a new instance for each test, so every test gets its own copy of the calendar
''' database, and updates made by one test never reach another.
''' </summary>
Public Class CalendarServiceTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID in the name keeps parallel runs from sharing one file in the temp folder.
    ''' </summary>
    Private ReadOnly _file As String = Path.Combine(Path.GetTempPath(), "calendar-" & Guid.NewGuid().ToString("N") & ".odb")
    Private ReadOnly _database As Database

    Public Sub New()
        ' The copy shipped beside the assembly stays untouched, and File.Copy cannot collide with
        ' an existing target because the name is unique.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "calendar.odb"), _file)
        _database = New Server().Open(_file, "ADMIN", "secret")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing comes before the delete so the file is removed only after the session on it has
        ' ended.
        _database.Close()
        File.Delete(_file)
    End Sub

    <Fact>
    Public Sub GetEntries_ReadsTheRangeFromBothTablesWithTheUsersColours()
        Dim service As New CalendarService()

        Dim entries As IList(Of Entry) = service.GetEntries(_database, New DateTime(2024, 12, 16), New DateTime(2024, 12, 22))

        ' The subjects are sorted before the comparison, so the order in which the service merges
        ' the two tables does not matter.
        Assert.Equal({"Besprechung Schmidt", "Rückruf Weber"}, entries.Select(Function(e) e.Subject).OrderBy(Function(s) s).ToArray())
        ' Single fails unless exactly one of the entries comes from the activities table.
        Dim activity As Entry = entries.Single(Function(e) e.TableName = "Aktivitaeten")
        Assert.Equal(New DateTime(2024, 12, 17, 14, 0, 0), activity.StartDate)
        Assert.True(activity.Done)
        Assert.Equal("MUELLER", activity.Responsible)
        ' GetUserColor reads a stored value per user name, and the responsible user and ADMIN must
        ' yield different ones.
        Assert.Equal(255, service.GetUserColor(activity.Responsible, _database))
        Assert.Equal(16711680, service.GetUserColor("ADMIN", _database))
    End Sub

    <Fact>
    Public Sub GetEntries_FiltersByResponsibleUsers()
        ' With one user in the list, only the entry whose Responsible matches that user remains of
        ' the range's two.
        Dim entries As IList(Of Entry) = New CalendarService().GetEntries(_database, New List(Of String) From {"MUELLER"}, New DateTime(2024, 12, 16), New DateTime(2024, 12, 22))

        Assert.Equal("Rückruf Weber", entries.Single().Subject)
    End Sub

    <Fact>
    Public Sub UpdateEntry_WritesSubjectAndTimesToTheRecord()
        Dim service As New CalendarService()
        ' GetEntry locates a record by table name and record oid, here that of an appointments
        ' record.
        Dim entry As Entry = service.GetEntry(_database, "calA_Termine", "{1b2c3d4e-5f60-4718-8293-a4b5c6d7e8f9}")
        entry.Subject = "Besprechung verschoben"
        entry.StartDate = New DateTime(2024, 12, 18, 9, 0, 0)
        entry.EndDate = New DateTime(2024, 12, 18, 9, 30, 0)

        ' Rereading through a second GetEntry, not the same object, proves that the values reached
        ' the record.
        service.UpdateEntry(_database, entry)

        Dim reread As Entry = service.GetEntry(_database, "calA_Termine", entry.RecordOid)
        Assert.Equal("Besprechung verschoben", reread.Subject)
        Assert.Equal(New DateTime(2024, 12, 18, 9, 0, 0), reread.StartDate)
    End Sub

    <Fact>
    Public Sub GetEntries_ComparesTheBoundsWithTheirTimeOfDay()
        ' An afternoon range on the 17th holds the call from 14:00 to 14:30.
        Dim entries As IList(Of Entry) = New CalendarService().GetEntries(_database, New DateTime(2024, 12, 17, 14, 15, 0), New DateTime(2024, 12, 17, 18, 0, 0))

        ' The lower bound lies inside the call, yet the call is returned, so an entry that
        ' overlaps the range is kept even when it starts before it; the meeting of the same day is
        ' not.
        Assert.Equal("Rückruf Weber", entries.Single().Subject)
    End Sub

    <Fact>
    Public Sub UpdateEntry_WritesATaskToTheTasksFields()
        ' The database file is XML, so a tasks table with one record is added by editing it, after
        ' the session on it is closed.
        _database.Close()
        Dim doc As XDocument = XDocument.Load(_file)
        doc.Root.Element("tables").Add(XElement.Parse(
            "<table name=""OSTM_Tasks""><field name=""ID"" type=""LONG"" counter=""true"" /><field name=""StartDate"" type=""DATE"" />" &
            "<field name=""EndDate"" type=""DATE"" /><field name=""Subject"" type=""BSTR"" /><field name=""Description"" type=""BSTR"" />" &
            "<field name=""Responsible"" type=""BSTR"" /><field name=""AngelegtDurch"" type=""BSTR"" /><index name=""ID"" field=""ID"" />" &
            "<record oid=""{4e5f6071-8293-4a4b-b5c6-d7e8f90a1b2c}""><value field=""ID"">1</value><value field=""StartDate"">2024-12-18T08:00:00</value>" &
            "<value field=""EndDate"">2024-12-18T09:00:00</value><value field=""Subject"">Angebot schreiben</value><value field=""Description""></value>" &
            "<value field=""Responsible"">ADMIN</value><value field=""AngelegtDurch"">ADMIN</value></record></table>"))
        doc.Save(_file)
        ' A new session reads the edited file, and it is closed before the asserts.
        Dim database As Database = New Server().Open(_file, "ADMIN", "secret")
        Dim service As New CalendarService()
        Dim entry As Entry = service.GetEntry(database, "OSTM_Tasks", "{4e5f6071-8293-4a4b-b5c6-d7e8f90a1b2c}")
        entry.Subject = "Angebot verschickt"
        entry.Responsible = "MUELLER"

        ' For the tasks table, UpdateEntry must write Subject and Responsible into that table's
        ' own fields.
        service.UpdateEntry(database, entry)

        Dim reread As Entry = service.GetEntry(database, "OSTM_Tasks", entry.RecordOid)
        database.Close()
        Assert.Equal("Angebot verschickt", reread.Subject)
        Assert.Equal("MUELLER", reread.Responsible)
    End Sub

    <Fact>
    Public Sub GetEntries_WithoutDatabase_Throws()
        ' A Nothing database surfaces as NullReferenceException from inside the service, with no
        ' argument check first.
        Assert.Throws(Of NullReferenceException)(Function() New CalendarService().GetEntries(Nothing, New DateTime(2024, 12, 16), New DateTime(2024, 12, 22)))
    End Sub

End Class
