Imports System.IO
Imports braraVio.AddOns.TaskManager.Model
Imports braraVio.AddOns.TaskManager.Model.Exceptions
Imports braraVio.AddOns.TaskManager.Repository
Imports braraVio.Interop.DbServer
Imports Xunit

Public Class RepositoryTests

    ' A copy of the example database for each test, opened as ADMIN.
    Private Shared Function OpenCopy() As Database
        ' A unique file name per test, so no two tests share a database.
        Dim copy As String = Path.Combine(Path.GetTempPath(), "ostm-" & Guid.NewGuid().ToString("N") & ".odb")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "crm.odb"), copy)
        Return New ServerClass().Open(copy, "ADMIN", "secret")
    End Function

    <Fact>
    Public Sub Task_IsInsertedReadUpdatedAndDeleted_AndAStaleCopyIsRefused()
        Dim db As Database = OpenCopy()
        Dim repository As New DbServerTaskRepository(db)
        ' The current user of the session opened as ADMIN, used here as both the responsible user
        ' and the creator.
        Dim admin As Model.User = New DbUserRepository(db).GetCurrentUser()

        ' The first constructor argument is the responsible user and the second the creator, as
        ' the delegation test below shows.
        Dim task As New Task(admin, admin) With {.Subject = "Angebot nachfassen", .EndDate = New Date(2030, 3, 14)}
        ' Insert gives the task the Id that all later reads use.
        repository.Insert(task)

        ' Another session reads what the first one wrote.
        Dim other As Database = db.NewSession()
        Dim read As ITask = New DbServerTaskRepository(other).GetById(task.Id)
        Assert.Equal("Angebot nachfassen", read.Subject)
        Assert.Equal("ADMIN", read.Responsible.Name)
        Assert.Equal(New Date(2030, 3, 14), read.EndDate.Value)

        ' Read before the other session saves, so this copy carries the older version.
        Dim stale As ITask = repository.GetById(task.Id)
        read.Subject = "Angebot nachgefasst"
        Call New DbServerTaskRepository(other).Update(read)
        Assert.Equal("Angebot nachgefasst", repository.GetById(task.Id).Subject)

        ' The copy read before the other session's save is refused by the version check.
        stale.Subject = "Angebot verworfen"
        ' The version check throws instead of overwriting the other session's change.
        Assert.Throws(Of TaskChangedByAnotherUserException)(Sub() repository.Update(stale))

        repository.Delete(repository.GetById(task.Id))
        ' GetById returns Nothing for a deleted Id instead of throwing.
        Assert.Null(repository.GetById(task.Id))
    End Sub

    <Fact>
    Public Sub TaskForAnotherUser_IsReadBackAsDelegatedByItsCreator()
        Dim db As Database = OpenCopy()
        Dim users As New DbUserRepository(db)
        ' The responsible user differs from the creator, which makes the read-back task delegated.
        Dim task As New Task(users.GetUserByName("MEIER"), users.GetCurrentUser()) With {.Subject = "Muster anfragen"}
        Dim repository As New DbServerTaskRepository(db)
        repository.Insert(task)
        Assert.True(repository.GetById(task.Id).IsDelegated)
    End Sub

    <Fact>
    Public Sub GroupTask_IsReadBackWithTheGroupsMembers_AndTheCategoriesComeFromTheListVariable()
        Dim db As Database = OpenCopy()
        Dim users As New DbUserRepository(db)
        Dim admin As Model.User = users.GetCurrentUser()
        Dim task As New Task(admin, admin) With {.Subject = "Messe vorbereiten", .ResponsibleGroup = users.GetGroupByName("Vertrieb")}
        Call New DbServerTaskRepository(db).Insert(task)

        ' Read through a new session, so the group and its members come from the database.
        Dim read As ITask = New DbServerTaskRepository(db.NewSession()).GetById(task.Id)
        Assert.Equal("Vertrieb", read.ResponsibleGroup.Name)
        ' The group's members in the order the example database gives them.
        Assert.Equal(New String() {"ADMIN", "MEIER"}, read.ResponsibleGroup.Users.Select(Function(u) u.Name).ToArray())
        ' The categories are not stored on the task: GetCategoryList reads them from a persisted
        ' list variable through DbPersistVarRepository.
        Assert.Equal(New String() {"Vertrieb", "Service"}, task.GetCategoryList(New DbPersistVarRepository(db)).Select(Function(c) c.Name).ToArray())
    End Sub

    <Fact>
    Public Sub RecurringTask_GetsOneOpenOccurrence_AndTheNextOneWhenItIsDone()
        Dim db As Database = OpenCopy()
        Dim admin As Model.User = New DbUserRepository(db).GetCurrentUser()
        ' Daily, every 1 day, from the start date: the first occurrence ends on the start date
        ' itself.
        Dim definition As New Task(admin, admin) With {
            .Subject = "Wochenbericht", .IsRecurring = True,
            .RepeatPeriod = New Repeat With {.RepeatType = RepeatType.Daily, .RepeatEvery = 1, .RepeatStartDate = New Date(2030, 3, 14)},
            .RepeatInfo = New RepeatInfo()}
        Call New DbServerTaskRepository(db).Insert(definition)

        ' Making the repository creates the open occurrence, once.
        Dim created As New DbServerTaskRepository(db)
        ' A second repository must not add another occurrence; Single checks there is still
        ' exactly one.
        Dim repository As New DbServerTaskRepository(db)
        Dim occurrences = repository.GetAll().Where(Function(t) t.RecurringParentId = definition.Id).ToList()
        Dim first As ITask = Assert.Single(occurrences)
        Assert.Equal(New Date(2030, 3, 14), first.EndDate.Value)

        ' Completing the occurrence makes Update create the next one, one day later.
        first.DoneInPercent = 100
        repository.Update(first)
        Dim open As ITask = Assert.Single(repository.GetAll().Where(Function(t) t.RecurringParentId = definition.Id AndAlso t.DoneInPercent < 100))
        Assert.Equal(New Date(2030, 3, 15), open.EndDate.Value)
        ' The definition's RepetitionsCount counts the occurrences created so far: 2 after the
        ' second one.
        Assert.Equal(2, repository.GetById(definition.Id).RepeatInfo.RepetitionsCount)
    End Sub

    <Fact>
    Public Sub RecurringTasks_EachKeepOneOpenOccurrence_WhenAnEarlierOneIsMissingItsOwn()
        Dim db As Database = OpenCopy()
        Dim admin As Model.User = New DbUserRepository(db).GetCurrentUser()
        Dim repository As New DbServerTaskRepository(db)
        Dim definitions As New List(Of Task)
        For Each subject As String In {"Wochenbericht", "Kassenbuch"}
            Dim definition As New Task(admin, admin) With {
                .Subject = subject, .IsRecurring = True,
                .RepeatPeriod = New Repeat With {.RepeatType = RepeatType.Daily, .RepeatEvery = 1, .RepeatStartDate = New Date(2030, 3, 14)},
                .RepeatInfo = New RepeatInfo()}
            repository.Insert(definition)
            definitions.Add(definition)
        Next

        ' Making a repository creates the open occurrences; then the first one is completed as 094's
        ' OneNote add-in does it (DoneInPercent 100, Status 5), so it lacks an open one at the next start.
        repository = New DbServerTaskRepository(db)
        Dim tasks As Table = db.Tables("OSTM_Tasks")
        ' On this index the key is the definition's id followed by "0"; Assert.True checks the
        ' open occurrence is found before it is changed.
        tasks.Indexes.SetActiveIndex("RecurringParentIdDone")
        Assert.True(tasks.Find(definitions(0).Id.ToString() & "0"))
        ' Written straight to the table, past the repository, so no next occurrence is created for
        ' it.
        tasks.Fields("DoneInPercent").Value = 100
        tasks.Fields("Status").Value = 5
        tasks.Write()

        ' The new repository's start must add the missing open occurrence for the first definition
        ' without adding a second one for the other.
        repository = New DbServerTaskRepository(db)
        For Each definition As Task In definitions
            Assert.Single(repository.GetAll().Where(Function(t) t.RecurringParentId = definition.Id AndAlso t.DoneInPercent < 100))
        Next
    End Sub

    <Fact>
    Public Sub Alarms_AreReadFromTheAlarmPropertyOfATable()
        ' The task manager's own session of the client's database, beside the client.
        Dim client As New braraVio.Interop.Data.ApplicationClass()
        ' The client gets an already opened database; the alarm repository works on a session of
        ' its own beside it.
        client.UseDatabase(OpenCopy())
        Dim db As Database = client.Database.NewSession()
        Dim alarms As New DbAlarmRepository(db, client)
        ' Joined into one string, so a failure shows every creation exception and every invalid
        ' alarm expression at once.
        Assert.Equal("", String.Join(" | ", alarms.RepositoryCreationExceptions.Select(Function(e) e.ToString())))
        Assert.Equal("", String.Join(" | ", alarms.InvalidAlarms.Select(Function(a) a.TableName & ":" & a.InvalidExpression.ToString())))

        Dim all As IList(Of IAlarm) = alarms.GetAll()
        ' Two alarms in all in the example database's tables.
        Assert.Equal(2, all.Count)

        ' The user's filter keeps the appointment ADMIN is responsible for.
        Dim admin As Model.User = New DbUserRepository(db).GetCurrentUser()
        ' Of the two, the filter by responsible user keeps only one.
        Dim mine As IAlarm = Assert.Single(alarms.GetAlarms(New Filter With {.ShowForResponsibleUser = admin}))
        Assert.Equal("Messe vorbereiten", mine.Subject)
        Assert.Equal(New Date(2030, 3, 14, 10, 0, 0), mine.EndDate.Value)
        ' The creator is another user than the responsible one.
        Assert.Equal("MEIER", mine.CreatedBy.Name)
        Assert.Equal("Termine", mine.LinkedRecord.TableName)
    End Sub

    <Fact>
    Public Sub Reminder_ListsTheAlarmWhoseWarningTimeHasJustCome()
        ' Due in 14 minutes with a 15-minute warning: the warning came a minute ago, inside the 3-minute check period
        ' (the file defines no MinutesToTime, so 100 counts a minute as 0.00069 days).
        Dim db As Database = OpenCopy()
        Dim termine As Table = db.Tables("Termine")
        ' The appointment's date is moved relative to the moment the test runs, so the reminder
        ' window holds on every run.
        termine.FindOid("0a1b2c3d4e5f4a6b7c8d9e0f1a2b3c4d")
        termine.Fields("Datum").Value = Date.Now.AddMinutes(14)
        termine.Write()

        ' Nothing in place of the client application is enough to read and check alarms here.
        Dim alarms As New DbAlarmRepository(db, Nothing)
        Dim admin As Model.User = New DbUserRepository(db).GetCurrentUser()
        Dim due As IAlarm = Assert.Single(alarms.GetAlarms(New Filter With {.ShowForResponsibleUser = admin, .ShowRemindTasksOnly = True}))
        Assert.Equal("Messe vorbereiten", due.Subject)

        ' Due in 30 minutes: its warning is still to come.
        termine.Fields("Datum").Value = Date.Now.AddMinutes(30)
        termine.Write()
        ' The same repository object sees the new date: 30 minutes away with a 15-minute warning
        ' leaves the warning 15 minutes ahead.
        Assert.Empty(alarms.GetAlarms(New Filter With {.ShowForResponsibleUser = admin, .ShowRemindTasksOnly = True}))
    End Sub

    <Fact>
    Public Sub AGroupWithoutMembers_FiltersTasksAndAlarmsWithoutError()
        Dim db As Database = OpenCopy()
        ' As the user picks the group in the task manager's filter, in place of the current user.
        Dim filter As New Filter With {.ShowForResponsibleUser = New DbUserRepository(db).GetCurrentUser(), .ShowForResponsibleGroup = New Group("Messe", New List(Of Model.User)())}
        ' Both repositories must return an empty result rather than throw for a group with no
        ' members.
        Assert.Empty(New DbAlarmRepository(db, Nothing).GetAlarms(filter))
        Assert.Empty(New DbServerTaskRepository(db).GetTasks(filter))
    End Sub

    <Fact>
    Public Sub Alarm_IsCompleted()
        Dim db As Database = OpenCopy()
        Dim alarms As New DbAlarmRepository(db, Nothing)
        Dim alarm As IAlarm = alarms.GetAll().Single(Function(a) a.Subject = "Messe vorbereiten")
        alarm.DoneInPercent = 100
        ' Update writes the completion back to the appointment record's Erledigt field.
        alarms.Update(alarm)

        ' Checked through a new session, so the change must have been written to the database.
        Dim termine As Table = db.NewSession().Tables("Termine")
        Assert.True(termine.FindOid("0a1b2c3d4e5f4a6b7c8d9e0f1a2b3c4d"))
        Assert.True(termine.Fields("Erledigt").Value)
    End Sub

End Class
