Imports System.IO
Imports braraVio.Calendar.Model
Imports braraVio.Calendar.Service
Imports braraVio.Interop.DbServer

Public Class CalendarServiceTests
    Implements IDisposable

    Private ReadOnly _file As String = Path.Combine(Path.GetTempPath(), "calendar-" & Guid.NewGuid().ToString("N") & ".odb")
    Private ReadOnly _database As Database

    Public Sub New()
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "calendar.odb"), _file)
        _database = New Server().Open(_file, "ADMIN", "secret")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Close()
        File.Delete(_file)
    End Sub

    <Fact>
    Public Sub GetEntries_ReadsTheRangeFromBothTablesWithTheUsersColours()
        Dim service As New CalendarService()

        Dim entries As IList(Of Entry) = service.GetEntries(_database, New DateTime(2024, 12, 16), New DateTime(2024, 12, 22))

        Assert.Equal({"Besprechung Schmidt", "Rückruf Weber"}, entries.Select(Function(e) e.Subject).OrderBy(Function(s) s).ToArray())
        Dim activity As Entry = entries.Single(Function(e) e.TableName = "Aktivitaeten")
        Assert.Equal(New DateTime(2024, 12, 17, 14, 0, 0), activity.StartDate)
        Assert.True(activity.Done)
        Assert.Equal("MUELLER", activity.Responsible)
        Assert.Equal(255, service.GetUserColor(activity.Responsible, _database))
        Assert.Equal(16711680, service.GetUserColor("ADMIN", _database))
    End Sub

    <Fact>
    Public Sub GetEntries_FiltersByResponsibleUsers()
        Dim entries As IList(Of Entry) = New CalendarService().GetEntries(_database, New List(Of String) From {"MUELLER"}, New DateTime(2024, 12, 16), New DateTime(2024, 12, 22))

        Assert.Equal("Rückruf Weber", entries.Single().Subject)
    End Sub

    <Fact>
    Public Sub UpdateEntry_WritesSubjectAndTimesToTheRecord()
        Dim service As New CalendarService()
        Dim entry As Entry = service.GetEntry(_database, "calA_Termine", "{1b2c3d4e-5f60-4718-8293-a4b5c6d7e8f9}")
        entry.Subject = "Besprechung verschoben"
        entry.StartDate = New DateTime(2024, 12, 18, 9, 0, 0)
        entry.EndDate = New DateTime(2024, 12, 18, 9, 30, 0)

        service.UpdateEntry(_database, entry)

        Dim reread As Entry = service.GetEntry(_database, "calA_Termine", entry.RecordOid)
        Assert.Equal("Besprechung verschoben", reread.Subject)
        Assert.Equal(New DateTime(2024, 12, 18, 9, 0, 0), reread.StartDate)
    End Sub

    <Fact>
    Public Sub GetEntries_WithoutDatabase_Throws()
        Assert.Throws(Of NullReferenceException)(Function() New CalendarService().GetEntries(Nothing, New DateTime(2024, 12, 16), New DateTime(2024, 12, 22)))
    End Sub

End Class
