' Stores and loads tasks in a database table, mapping each record's fields to and from Task
' objects and back again. Single records are reached through FindById, which moves the shared
' table cursor onto the record so that ReadTask, Write or Delete can act on it. Bulk reads fetch
' every column in one GetValues call, and the order of GetFieldsArray must match the FieldPosition
' enum. All writes pass through WriteTaskValues, which compares the stored Version with the task's
' Version before Insert or Write. Recurring definitions get their next instance created both on
' construction and when an instance reaches 100 percent in Update.
Imports System.IO
Imports System.Xml.Serialization
Imports log4net
Imports braraVio.AddOns.TaskManager.Model
Imports braraVio.Interop.DbServer

''' <summary>
''' Provides access to tasks in braraVio database 
''' </summary>
Public Class DbServerTaskRepository
    Implements ITaskRepository

    ''' <summary>
    ''' Creates new instance of the <see cref="DbServerTaskRepository"/> with optional database record link service
    ''' </summary>
    ''' <param name="database">Database</param>
    ''' <param name="dbRecordLinkService">Database record link service</param>
    Public Sub New(database As Database, dbRecordLinkService As IRecordLinkService)
        ' The steps below run in a fixed order: both tables, then the user repository, then the
        ' recurring check. CheckCreateRecurringTasks needs _taskTable, and through
        ' PrqRepeatCondition and ReadTask it also needs _dbUserRepository.
        If _logger.IsDebugEnabled Then _logger.Debug("Creating DbServerTaskRepository")

        ' A null database is rejected before any field is assigned, so no half-built instance can
        ' exist.
        If (database Is Nothing) Then
            _logger.Error("Exception at creating DbServerTaskRepository instance: database is null")
            Throw New ArgumentNullException("database", "database is null.")
        End If

        _database = database
        ' The link service may be Nothing. ReadTask then leaves IsRecordLinkEnabled at whatever
        ' the Task constructor gave it.
        _dbRecordLinkService = dbRecordLinkService

        Try
            ' Any failure while looking up the table is turned into an ArgumentNullException named
            ' "table". Callers therefore see that exception type, not the lookup's own.
            _taskTable = _database.Tables(Definitions.TableName)
        Catch e As Exception
            _logger.ErrorFormat("table {0} not exist.", Definitions.TableName)
            Throw New ArgumentNullException("table", String.Format("table {0} not exist.", Definitions.TableName))
        End Try

        Try
            ' Construction fails unless the task template table also exists in the database.
            _taskTemplateTable = _database.Tables(Definitions.TaskTemplatesTableName)
        Catch e As Exception
            _logger.ErrorFormat("table {0} not exist.", Definitions.TaskTemplatesTableName)
            Throw New ArgumentNullException("table", String.Format("table {0} not exist.", Definitions.TaskTemplatesTableName))
        End Try

        Try
            If _logger.IsDebugEnabled Then _logger.Info("Get DbUserRepository")
            ' Created before the recurring check, because the current user and group lookups used
            ' while reading tasks go through it.
            _dbUserRepository = New DbUserRepository(database)
        Catch e As Exception
            _logger.Error("Exception at getting DbUserRepository", e)
            Throw
        End Try

        Try
            If _logger.IsDebugEnabled Then _logger.Info("Check and create recurring tasks")
            ' Constructing the repository can write to the database: it may insert missing
            ' recurring instances and update their definitions. Any exception here aborts
            ' construction.
            CheckCreateRecurringTasks()
        Catch e As Exception
            _logger.Error("Exception at checking and creating recurring tasks", e)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("Created DbServerTaskRepository")
    End Sub
    ''' <summary>
    ''' Creates new instance of the <see cref="DbServerTaskRepository"/>
    ''' </summary>
    ''' <param name="database">Database</param>
    Public Sub New(database As Database)
        ' Same as the two-argument constructor with no link service, so linked records are read
        ' without an IsRecordLinkEnabled check.
        Me.New(database, Nothing)
    End Sub

    ''' <summary>
    ''' Deletes all tasks
    ''' </summary>
    Public Sub DeleteAll() Implements ITaskRepository.DeleteAll
        If _logger.IsDebugEnabled Then _logger.Debug("Deleting all tasks...")

        Try
            ' The parser request "true" matches every record, so DeleteRecords empties the task
            ' table.
            _taskTable.DeleteRecords(_database.Parser.CreateRequest("true"))
        Catch e As Exception
            _logger.Error("Exception at deleting all tasks", e)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("All tasks deleted.")
    End Sub

    ''' <summary>
    ''' Returns tasks count
    ''' </summary>
    Public Function Count() As Integer Implements ITaskRepository.Count
        If _logger.IsDebugEnabled Then _logger.Debug("Getting tasks count...")

        Try
            ' RecCount is the whole table's record count, with no filter or permission applied.
            Return _taskTable.RecCount
        Catch e As Exception
            _logger.Error("Exception at getting tasks count", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Deletes the task
    ''' </summary>
    ''' <param name="task">Task</param>
    Public Sub Delete(task As ITask) Implements ITaskRepository.Delete
        If _logger.IsDebugEnabled Then _logger.Debug("Deleting task...")

        ' A null task is rejected before any cursor movement.
        If (task Is Nothing) Then
            _logger.Error("task is null")
            Throw New ArgumentNullException("task", "task is null.")
        End If

        Try
            ' A task that was never stored has no record, so only its dirty flag is reset.
            If (Not task.IsNew) Then
                ' Deleting an unfinished instance of a recurring series also deletes the series
                ' definition and detaches its remaining instances. A completed instance
                ' (DoneInPercent of 100 or more) is removed on its own.
                If task.DoneInPercent < 100 Then


                    If task.RecurringParentId <> Nothing AndAlso task.RecurringParentId <> Guid.Empty Then
                        ' FindById leaves the cursor on the parent record, and Delete acts on
                        ' whatever record is current.
                        If (FindById(task.RecurringParentId, False)) Then _taskTable.Delete()

                        ' Each pass finds the first record still keyed to the parent, blanks its
                        ' RecurringParentID and writes it. That drops the record out of the key,
                        ' so the next Find moves on, and the loop ends once no record carries the
                        ' parent ID. The task being deleted is among them.
                        _taskTable.Indexes.SetActiveIndex("RecurringParentID")
                        While _taskTable.Find(task.RecurringParentId.ToString)

                            _taskTable.Fields("RecurringParentID").Value = String.Empty
                            _taskTable.Write()

                        End While
                    End If
                End If

                ' FindById switches the active index back to ID before seeking, undoing the
                ' RecurringParentID index set above.
                If (FindById(task.Id, False)) Then _taskTable.Delete()
            End If

            ' The caller's object no longer reports pending changes once its record is gone.
            ResetDirtyFlag(task)
        Catch e As Exception
            _logger.Error("Exception at deleting task", e)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("Task deleted.")
    End Sub

    ''' <summary>
    ''' Return all tasks
    ''' </summary>
    Public Function GetAll() As IList(Of ITask) Implements ITaskRepository.GetAll
        ' Passing Nothing makes GetAll read every record, with no parser condition.
        Return GetAll(Nothing)
    End Function
    ''' <summary>
    ''' Return tasks by specified request conditions
    ''' </summary>
    Public Function GetAll(prqCondition As ParserRequest) As IList(Of ITask)
        If _logger.IsDebugEnabled Then _logger.Debug("Getting tasks...")

        Try
            Dim tasks As List(Of ITask) = New List(Of ITask)()

            ' An empty table returns an empty list without calling GetValues.
            If _taskTable.RecCount > 0 Then
                ' The array's order defines the row order of the returned matrix. ReadTask indexes
                ' it by FieldPosition, so the two must stay aligned.
                Dim valueArray As Object() = GetFieldsArray.ToArray
                Dim taskArray(,) As Object
                Dim trs As Session

                ' When Tools.TransactingDbSession returns a session, the read is refused and
                ' OpenTransactionException carries that session's user name.
                trs = Tools.TransactingDbSession(_database)

                If Not trs Is Nothing Then
                    Throw New OpenTransactionException(trs.User.Name)
                End If

                If (prqCondition Is Nothing) Then
                    ' Judging by how the result is used, the first dimension is the field
                    ' (FieldPosition) and the second is the record.
                    taskArray = _taskTable.GetValues(valueArray, , OrgDbGetValuesEnum.OrgDbGetValues_MultiDim Or OrgDbGetValuesEnum.OrgDbGetValues_Offsets)
                Else
                    taskArray = _taskTable.GetValues(valueArray, , OrgDbGetValuesEnum.OrgDbGetValues_MultiDim Or OrgDbGetValuesEnum.OrgDbGetValues_Offsets, prqCondition)
                End If

                ' UBound of dimension 2 is the highest record index and ReadTask loops up to it
                ' inclusively. Three matching records give UBound 2 and iterations 0, 1 and 2.
                tasks = ReadTask(taskArray, UBound(taskArray, 2))
            End If

            Return tasks
        Catch e As Exception
            _logger.Error("Get all tasks exception", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns task by Id
    ''' </summary>
    ''' <param name="id">Id</param>
    Public Function GetById(id As Guid) As ITask Implements ITaskRepository.GetById
        If _logger.IsDebugEnabled Then _logger.Debug("Getting task by ID ...")

        Try
            ' A missing ID returns Nothing instead of throwing. On success the cursor stays on the
            ' record that ReadTask() then reads.
            If (Not FindById(id, False)) Then Return Nothing

            Return ReadTask()
        Catch e As Exception
            _logger.Error("Get task by ID exception", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Creates a new task
    ''' </summary>
    ''' <param name="task">Task</param>
    Public Sub Insert(task As ITask) Implements ITaskRepository.Insert
        If _logger.IsDebugEnabled Then _logger.Debug("Adding new task...")

        If (task Is Nothing) Then
            _logger.Error("Task is null.")
            Throw New ArgumentNullException("task", "task is null.")
        End If

        ' A task that is not new already has a record, so it must go through Update instead.
        If (Not task.IsNew) Then
            _logger.ErrorFormat("Cannot add task with Id '{0}' because task already exists.", task.Id)
            Throw New InvalidOperationException(String.Format("Cannot insert task with Id '{0}' because task already exists.", task.Id))
        End If

        Try
            With _taskTable
                ' Starting from the default record means any column WriteTaskValues does not set
                ' keeps the table's default value.
                .Record = .DefaultRecord

                WriteTaskValues(task)

                .Insert()

                ' The ID is read back from the inserted record, so the stored value becomes the
                ' task's Id through the reflective setter.
                SetTaskId(task, New Guid(CStr(_taskTable.Fields("ID").Value)))

                ' After insert the task matches its record, so it is marked clean.
                ResetDirtyFlag(task)
            End With
        Catch e As Exception
            _logger.Error("Insert task exception", e)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("New task added.")
    End Sub

    ''' <summary>
    ''' Returns tasks by specified filter
    ''' </summary>
    ''' <param name="filter">Filter</param>
    Public Function GetTasks(filter As Filter) As IList(Of ITask) Implements ITaskRepository.GetTasks
        If _logger.IsDebugEnabled Then _logger.Debug("Getting tasks by specification...")

        Try
            ' A null filter returns Nothing, not an empty list, so callers must check for it.
            If (filter Is Nothing) Then Return Nothing

            Dim specification As Specifications.CompositeTaskSpecification = filter.GetSpecification

            ' Filtering happens in two stages. The parser request built from the filter narrows
            ' the records in the database, then the filter's specification is applied to each
            ' loaded task in memory. PrqConditionFromFilter returns Object, which is converted to
            ' ParserRequest when GetAll is called.
            Return (From task As ITask In (GetAll(PrqConditionFromFilter(filter))) Where specification.IsSatisfiedBy(task) Select task).ToList
        Catch e As Exception
            _logger.Error("Exception at getting tasks by specification", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns tasks by specified specification
    ''' </summary>
    ''' <param name="specification">Specification</param>
    Public Function GetTasks(specification As Specifications.CompositeTaskSpecification) As IList(Of ITask) Implements ITaskRepository.GetTasks
        If _logger.IsDebugEnabled Then _logger.Debug("Getting tasks by specification...")

        Try
            ' A null specification means no filtering, so every task is returned.
            If (specification Is Nothing) Then Return GetAll()

            ' Every task is loaded and the specification is applied in memory; no database
            ' condition is used here.
            Return (From task In GetAll() Where specification.IsSatisfiedBy(task) Select task).ToList
        Catch e As Exception
            _logger.Error("Exception at getting tasks by specification", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Counts tasks by specified specification
    ''' </summary>
    ''' <param name="specification">Specification</param>
    Public Function GetCountForSpecification(specification As Specifications.CompositeTaskSpecification) As Integer Implements ITaskRepository.GetCountForSpecification
        If _logger.IsDebugEnabled Then _logger.Debug("Getting tasks count for specification")

        Try
            ' The count is taken from the fully loaded and filtered list, so its cost equals that
            ' of GetTasks.
            Return GetTasks(specification).Count()
        Catch e As Exception
            _logger.Error("Exception at getting tasks count for specification", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Updates the task
    ''' </summary>
    ''' <param name="task">Task</param>
    Public Sub Update(task As ITask) Implements ITaskRepository.Update
        If _logger.IsDebugEnabled Then _logger.Debug("Saving task...")

        If (task Is Nothing) Then
            _logger.Error("task is null.")
            Throw New ArgumentNullException("task", "task is null.")
        End If



        Try
            ' Throws TaskNotFoundException when the record is missing. WriteTaskValues repeats the
            ' lookup and runs the version check on the same record.
            FindById(task.Id, True)

            WriteTaskValues(task)
            ' Write stores the field values into the record the cursor is on. Nothing may move the
            ' cursor between WriteTaskValues and this call.
            _taskTable.Write()

            ' The dirty flag is cleared only after a successful Write, so a failed save leaves the
            ' task marked as changed.
            ResetDirtyFlag(task)


            'If recurring, and is done, then create next task
            If task.DoneInPercent = 100 Then

                'if recurring child
                If task.RecurringParentId <> Nothing AndAlso task.RecurringParentId <> Guid.Empty Then

                    ' GetById moves the cursor. That is harmless here because the finished task
                    ' has already been written.
                    Dim parentTask As ITask = Me.GetById(task.RecurringParentId)

                    'Parent deleted
                    If parentTask Is Nothing Then Exit Sub

                    ' Uses the same lookup as CheckCreateRecurringTasks: the key is the parent ID
                    ' followed by "0". A new instance is created only when no record has that key,
                    ' which stops duplicates while such a record exists.
                    _taskTable.Indexes.SetActiveIndex("RecurringParentIdDone")
                    Dim found As Boolean = _taskTable.Find(parentTask.Id.ToString & "0", OrgDbNavEnum.OrgDbSeekFirst)

                    If Not found Then

                        If _logger.IsDebugEnabled Then _logger.Debug("Creating recurring task...")

                        ' CreateRecurringTask calls Insert and then Update on the parent. That
                        ' nested Update creates more instances only if the parent itself is at 100
                        ' percent and has a recurring parent.
                        CreateRecurringTask(parentTask)
                    End If

                End If

            End If
        Catch e As Exception
            _logger.Error("Exception at saving task", e)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("Task saved.")
    End Sub

    ''' <summary>
    ''' Sets the task as read
    ''' </summary>
    ''' <param name="taskId">Task ID</param>
    Public Sub SetAsRead(taskId As Guid) Implements ITaskRepository.SetAsRead
        If _logger.IsDebugEnabled Then _logger.Debug("Setting task as read...")

        ' GetById both checks that the task exists and leaves the cursor on its record. The write
        ' below therefore changes only UnRead, without the Version check or increment that
        ' WriteTaskValues performs.
        If (GetById(taskId) Is Nothing) Then
            _logger.ErrorFormat("Task with ID {0} not found.", taskId.ToString)
            ' A missing task is reported as ArgumentNullException for taskId, the same as
            ' SetAsUnRead.
            Throw New ArgumentNullException("taskId", String.Format("Task with ID {0} not found.", taskId.ToString))
        End If

        Try
            _taskTable.Fields("UnRead").Value = False
            _taskTable.Write()
        Catch e As Exception
            _logger.Error("Exception at setting task as read", e)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("Task is set as read.")
    End Sub

    ''' <summary>
    ''' Sets the task as unread
    ''' </summary>
    ''' <param name="taskId">Task ID</param>
    Public Sub SetAsUnRead(taskId As Guid) Implements ITaskRepository.SetAsUnRead
        If _logger.IsDebugEnabled Then _logger.Debug("Setting task as unread...")

        ' Same positioning and error rule as SetAsRead, but stores True.
        If (GetById(taskId) Is Nothing) Then
            _logger.ErrorFormat("Task with ID {0} not found.", taskId.ToString)
            Throw New ArgumentNullException("taskId", String.Format("Task with ID {0} not found.", taskId.ToString))
        End If

        Try
            _taskTable.Fields("UnRead").Value = True
            _taskTable.Write()
        Catch e As Exception
            _logger.Error("Exception at setting task as unread", e)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("Task is set as unread.")
    End Sub

#Region "Private"
    ''' <summary>
    ''' One logger for the type, shared by all instances.
    ''' </summary>
    Private Shared ReadOnly _logger As ILog = LogManager.GetLogger(GetType(DbServerTaskRepository))
    Private _database As Database
    ''' <summary>
    ''' The single cursor and active index of this table are shared state. FindById, the recurring
    ''' checks and the writes all move them, and several methods rely on the position left by the
    ''' previous call, so calls on one instance must not interleave.
    ''' </summary>
    Private _taskTable As Table
    Private _taskTemplateTable As Table
    Private _dbUserRepository As DbUserRepository
    Private _dbRecordLinkService As IRecordLinkService

    ''' <summary>
    ''' Each value is the row index of a column in the matrix returned by GetValues. The order must
    ''' equal the order of calls in GetFieldsArray, so adding a column means adding it at the same
    ''' position in both.
    ''' </summary>
    Private Enum FieldPosition
        ID
        Subject
        Description
        Responsible
        CreatedBy
        DoneInPercent
        StartDate
        EndDate
        Importance
        Status
        TaskType
        LinkedRecordId
        LinkedRecordTable
        LinkedRecordDescription
        ResponsibleGroup
        DoneBy
        Version
        Category
        NotNotifyTaskCompletion
        UnRead
        Remind
        RemindTime
        Duration
        DeletePermission
        IsRecurring
        RecurringParentID
        RecurringPeriod
        RecurringData
        ModifiziertAm
    End Enum

    ''' <summary>
    ''' The list position comes only from the order of the calls, and it must equal expectedPosition
    ''' for ReadTask to read the right row.
    ''' </summary>
    Private Sub AddRequestToList(requests As List(Of Object), request As Object, expectedPosition As FieldPosition)
        requests.Add(request)
    End Sub

    ''' <summary>
    ''' Builds a parser expression over OSTM_Tasks fields from the filter flags and returns it as a
    ''' request. If no clause is produced, the request is "False" and matches no record.
    ''' </summary>
    Private Function PrqConditionFromFilter(filter As Filter) As Object
        If _logger.IsDebugEnabled Then _logger.Debug("Creating parser request from filter settings...")

        If (filter Is Nothing) Then Return Nothing

        Dim statusCompleted As String = Status.Completed
        Dim statusAccepted As String = Status.Accepted
        Dim expression As String = ""
        Dim expressionPart As String = ""

        ' The time is captured once so that every date bound in the expression uses the same
        ' moment.
        Dim dateNow = DateTime.Now

        Try

            ' The reminder condition takes precedence over the upcoming-tasks window. At 14:05:30
            ' the bound is RemindTime at or before today's date at 14, 5, 30.
            If filter.ShowRemindTasksOnly Then
                expression = "OSTM_Tasks->Remind = " & filter.ShowRemindTasksOnly.ToString & " And " &
                                                "OSTM_Tasks->RemindTime <= DateTimeSerial(" & dateNow.Year & "," & dateNow.Month & "," & dateNow.Day & "," & dateNow.Hour & "," & dateNow.Minute & "," & dateNow.Second & ")"
            ElseIf filter.ShowUpcomingTasks <> 0 And (filter.ShowGroupTasks Or filter.ShowUserTasks Or filter.ShowDelegatedTasks) Then
                ' ShowUpcomingTasks = 3 adds 4 days, and the bound is 23:59:59 on that day, so
                ' start dates up to the end of the fourth day from today pass.
                Dim date2 As DateTime = dateNow.AddDays(filter.ShowUpcomingTasks + 1)
                expression = "OSTM_Tasks->StartDate <= DateTimeSerial(" & date2.Year & "," & date2.Month & "," & date2.Day & ", 23, 59, 59)" '+ 1 Day, 23:59:59
            End If

            If Not filter.ShowForResponsibleUser Is Nothing AndAlso filter.ShowForResponsibleUser.Name <> "" Then 'show for user


                ' The user's groups are joined with " Or " inside brackets. Groups A and B give
                ' "(OSTM_Tasks->ResponsibleGroup = "A" Or OSTM_Tasks->ResponsibleGroup = "B")".
                If filter.ShowGroupTasks AndAlso filter.ShowForResponsibleUser.Groups.Count > 0 Then
                    expressionPart = "("
                    For Each grp As Group In filter.ShowForResponsibleUser.Groups
                        expressionPart += "OSTM_Tasks->ResponsibleGroup = " & Chr(34) & grp.Name & Chr(34) & " Or "
                    Next
                    ' The last four characters are the trailing " Or ", which is replaced by the
                    ' closing bracket.
                    expressionPart = expressionPart.Substring(0, expressionPart.Length - 4) + ")" 'Remove last " Or ", and bracket
                End If

                If filter.ShowUserTasks Then
                    ' The user's own tasks are those where the user is responsible, or created the
                    ' task and its status is Accepted. If a group clause already exists, the two
                    ' are joined with " Or ".
                    expressionPart = IIf(expressionPart <> "", expressionPart + " Or ", "") & "(OSTM_Tasks->Responsible = """ & filter.ShowForResponsibleUser.Name & """ Or (OSTM_Tasks->CreatedBy = """ & filter.ShowForResponsibleUser.Name & """ And OSTM_Tasks->Status = " & statusAccepted & "))"
                End If

            ElseIf Not filter.ShowForResponsibleGroup Is Nothing AndAlso filter.ShowForResponsibleGroup.Name <> "" Then 'show for group

                ' Each member of the selected group is an alternative for Responsible.
                If filter.ShowUserTasks Then
                    expressionPart = "("
                    For Each user As Model.User In filter.ShowForResponsibleGroup.Users
                        expressionPart += "OSTM_Tasks->Responsible = """ & user.Name & """ Or "
                    Next
                    ' With no members only "(" was written, whose length is 1, so the clause
                    ' becomes "(False)". It matches nothing but keeps the expression valid.
                    expressionPart = If(expressionPart.Length > 1, expressionPart.Substring(0, expressionPart.Length - 4), "(False") + ")" 'Remove last " Or ", and bracket
                End If

                ' This selects tasks with no responsible user and any non-empty responsible group;
                ' the selected group's name is not part of the test.
                If filter.ShowGroupTasks Then
                    expressionPart = IIf(expressionPart <> "", expressionPart + " Or ", "")
                    expressionPart +=
                         "(OSTM_Tasks->Responsible = """" " +
                         "And OSTM_Tasks->ResponsibleGroup <> """")"
                End If
            End If


            ' This branch reads filter.ShowForResponsibleUser.Name, so a responsible user must
            ' be set whenever delegated tasks are requested.
            If filter.ShowDelegatedTasks Then
                ' Tasks created by the responsible user are added as an alternative to what was
                ' built so far, inside one bracket.
                If expressionPart <> "" Then
                    expressionPart = "(" + expressionPart + " Or OSTM_Tasks->CreatedBy = """ & filter.ShowForResponsibleUser.Name & """)"
                Else
                    expressionPart = "OSTM_Tasks->CreatedBy = """ & filter.ShowForResponsibleUser.Name & """"
                End If
            End If

            ' A completion clause is added only when one of these flags asked for tasks. With
            ' ShowCompletedTasks, recurring definitions are excluded. Otherwise two kinds of task
            ' are dropped: completed or accepted tasks of the responsible user, and completed
            ' tasks the user created.
            If (filter.ShowGroupTasks AndAlso filter.ShowForResponsibleGroup IsNot Nothing) Or filter.ShowUserTasks Or filter.ShowDelegatedTasks Then
                If filter.ShowCompletedTasks Then
                    expressionPart = expressionPart + " And " + "OSTM_Tasks->IsRecurring = False"
                Else
                    ' Without a responsible user, the name compared is the empty string.
                    Dim responsibleUserName As String = If(filter.ShowForResponsibleUser IsNot Nothing, filter.ShowForResponsibleUser.Name, "")
                    expressionPart = expressionPart +
                        " And " +
                        "Not (" +
                        "OSTM_Tasks->Responsible = " & Chr(34) & responsibleUserName & Chr(34) & " And " +
                        "(OSTM_Tasks->Status = " & statusCompleted & " Or OSTM_Tasks->Status = " & statusAccepted & ")" +
                        ") And Not (OSTM_Tasks->CreatedBy = " & Chr(34) & responsibleUserName & Chr(34) & " And OSTM_Tasks->Status = " & statusCompleted & ")"
                End If

            End If

            ' The date bound from the reminder or upcoming branch applies to every alternative, so
            ' those alternatives are bracketed before being joined with And.
            If Not String.IsNullOrEmpty(expression) Then
                expressionPart = expression + " And (" + expressionPart + ")"
            End If

            If expressionPart <> "" Then
                Return _database.Parser.CreateRequest(expressionPart)
            Else
                Return _database.Parser.CreateRequest("False")
            End If
        Catch e As Exception
            _logger.Error("Exception at creating parser request from filter settings. Expression: " & expressionPart, e)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Selects recurring definitions for the current user: IsRecurring is True, and either
    ''' Responsible is the user's name or ResponsibleGroup is one of the user's groups. A user U in
    ''' group G gives "(OSTM_Tasks-&gt;Responsible = "U" Or OSTM_Tasks-&gt;ResponsibleGroup = "G")".
    ''' </summary>
    Private Function PrqRepeatCondition() As ParserRequest
        If _logger.IsDebugEnabled Then _logger.Debug("Creating parser request for repeat tasks.")

        Dim currUser As Model.User = _dbUserRepository.GetCurrentUser
        Dim expression As String = "OSTM_Tasks->IsRecurring = True" & " And " + "(OSTM_Tasks->Responsible = " & Chr(34) & currUser.Name & Chr(34)
        For Each grp As Group In currUser.Groups
            expression += " Or OSTM_Tasks->ResponsibleGroup = " & Chr(34) & grp.Name & Chr(34)
        Next
        expression += ")"
        Try
            Return _database.Parser.CreateRequest(expression)
        Catch e As Exception
            _logger.Error("Exception at creating parser request for repeat tasks. Expression: " & expression, e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each definition that has no record under the parent-ID-plus-"0" key gets one new instance
    ''' through CreateRecurringTask.
    ''' </summary>
    Private Sub CheckCreateRecurringTasks()
        Dim recurringTasks As IList(Of ITask) = GetAll(PrqRepeatCondition)

        For Each recurringTaskDefinition As ITask In recurringTasks
            ' The index is set again on each pass because CreateRecurringTask goes through Insert
            ' and Update, and those switch the active index to ID through FindById.
            _taskTable.Indexes.SetActiveIndex("RecurringParentIdDone")
            Dim found As Boolean = _taskTable.Find(recurringTaskDefinition.Id.ToString & "0", OrgDbNavEnum.OrgDbSeekFirst)

            If Not found Then CreateRecurringTask(recurringTaskDefinition)
        Next
    End Sub

    ''' <summary>
    ''' Creates the next instance of a series only when the definition is not disabled, the
    ''' repetition limit is not reached, and the last due date is still before LastTaskDate.
    ''' Otherwise it does nothing.
    ''' </summary>
    Private Sub CreateRecurringTask(recurringTaskDefinition As ITask)
        With recurringTaskDefinition

            If Not .RepeatInfo.IsDisabled Then
                ' A RepeatCount of zero or less means no limit. With RepeatCount 5, creation stops
                ' once RepetitionsCount reaches 5.
                If .RepeatPeriod.RepeatCount <= 0 OrElse .RepeatInfo.RepetitionsCount < .RepeatPeriod.RepeatCount Then
                    ' Once LastTaskDate is set and the last due date has reached it, the series
                    ' produces nothing more.
                    If (.RepeatPeriod.LastTaskDate IsNot Nothing) AndAlso
                        (.RepeatInfo.LastDueDate >= .RepeatPeriod.LastTaskDate) Then

                    Else
                        Dim recurringTask As ITask = Nothing
                        ' The copy starts with the definition's values; the lines below then set
                        ' the fields that differ for an instance.
                        recurringTask = recurringTaskDefinition.Duplicate(recurringTaskDefinition)

                        With recurringTask
                            .RecurringParentId = recurringTaskDefinition.Id
                            .DoneInPercent = 0
                            .DoneBy = Model.User.EmptyUser
                            Dim querySourceId As DateTime
                            ' The next due date follows LastDueDate when one is recorded,
                            ' otherwise LastCreated, and for the first instance it is
                            ' RepeatStartDate.
                            If Not recurringTaskDefinition.RepeatInfo Is Nothing AndAlso recurringTaskDefinition.RepeatInfo.LastDueDate <> Nothing Then
                                querySourceId = recurringTaskDefinition.RepeatPeriod.GetNextTaskDate(recurringTaskDefinition.RepeatInfo.LastDueDate)
                            ElseIf Not recurringTaskDefinition.RepeatInfo Is Nothing AndAlso recurringTaskDefinition.RepeatInfo.LastCreated <> Nothing Then
                                querySourceId = recurringTaskDefinition.RepeatPeriod.GetNextTaskDate(recurringTaskDefinition.RepeatInfo.LastCreated)
                            Else
                                querySourceId = recurringTaskDefinition.RepeatPeriod.RepeatStartDate
                            End If

                            ' If RepeatPeriod yields no date, the definition is disabled and
                            ' saved, which ends the series without inserting an instance.
                            If querySourceId = Nothing Then
                                recurringTaskDefinition.RepeatInfo.IsDisabled = True
                                Update(recurringTaskDefinition)
                                Exit Sub
                            End If

                            If .Remind Then
                                ' The reminder keeps its time of day but moves to the due day.
                                If Not .RemindTime Is Nothing Then .RemindTime = New DateTime(querySourceId.Year, querySourceId.Month, querySourceId.Day, .RemindTime.Value.Hour, .RemindTime.Value.Minute, .RemindTime.Value.Second)
                            End If
                            ' The start lies DurationInDays before the due date. A due date of day
                            ' D with a duration of 2 starts on D minus 2 at the same time of day.
                            .StartDate = querySourceId.AddDays(-recurringTaskDefinition.RepeatPeriod.DurationInDays)
                            .EndDate = querySourceId
                            ' The instance is inserted before the definition's bookkeeping
                            ' changes. If Insert throws, RepeatInfo is not advanced.
                            Insert(recurringTask)

                            If recurringTaskDefinition.RepeatInfo Is Nothing Then
                                recurringTaskDefinition.RepeatInfo = New RepeatInfo
                            End If
                            ' LastCreated is set to today, LastDueDate becomes the new instance's
                            ' EndDate and the count rises by one. The next call therefore
                            ' continues from this due date.
                            recurringTaskDefinition.RepeatInfo.LastCreated = DateTime.Today
                            recurringTaskDefinition.RepeatInfo.LastDueDate = recurringTask.EndDate
                            recurringTaskDefinition.RepeatInfo.RepetitionsCount = recurringTaskDefinition.RepeatInfo.RepetitionsCount + 1
                            ' Saving the definition goes through WriteTaskValues, so its Version
                            ' is checked and increased like any other update.
                            Update(recurringTaskDefinition)
                        End With
                    End If
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Optimistic concurrency: if a record with the task's Id exists, its stored Version must equal
    ''' the task's Version, or TaskChangedByAnotherUserException is thrown. A task read at version 4
    ''' is written as 5. If another save already stored 5, the comparison of 5 with 4 fails.
    ''' </summary>
    Private Sub WriteTaskValues(task As Task)
        If _logger.IsDebugEnabled Then _logger.Debug("Writing task values...")

        Dim taskVersion As Integer = task.Version

        ' FindById with throwOnNotFound True leaves the cursor on the existing record, and the
        ' field writes below go into it.
        If task.Id <> Nothing AndAlso FindById(task.Id, True) Then
            If (_taskTable.Fields("Version").Value = taskVersion) Then
                taskVersion = taskVersion + 1
            Else
                Throw New Exceptions.TaskChangedByAnotherUserException(task.Id)
            End If
        End If

        Try
            With _taskTable
                .Fields("Subject").Value = task.Subject
                .Fields("Description").Value = task.Description
                .Fields("Responsible").Value = task.Responsible.Name
                .Fields("ResponsibleGroup").Value = task.ResponsibleGroup.Name
                .Fields("CreatedBy").Value = task.CreatedBy.Name
                .Fields("DoneBy").Value = task.DoneBy.Name
                .Fields("DoneInPercent").Value = task.DoneInPercent

                ' A missing date is stored as FromOADate(0). GetValueAsNullableDate turns that
                ' value back into Nothing when reading.
                If task.StartDate IsNot Nothing Then
                    .Fields("StartDate").Value = task.StartDate.Value
                Else
                    .Fields("StartDate").Value = DateTime.FromOADate(0)
                End If

                If task.EndDate IsNot Nothing Then
                    .Fields("EndDate").Value = task.EndDate.Value
                Else
                    .Fields("EndDate").Value = DateTime.FromOADate(0)
                End If
                .Fields("Duration").Value = task.Duration
                ' Importance and Status are stored as enum values. Unknown strings are stored as
                ' Normal and NotStarted.
                .Fields("Importance").Value = StringToImportance(task.Importance)
                .Fields("Status").Value = StringToStatus(task.Status)
                .Fields("TaskType").Value = task.TaskType
                .Fields("Category").Value = task.Category
                .Fields("NotNotifyTaskCompletion").Value = task.NotNotifyTaskCompletion
                .Fields("LinkedRecordId").Value = task.LinkedRecord.RecordIdOrOid
                .Fields("LinkedRecordTable").Value = task.LinkedRecord.TableName
                .Fields("LinkedRecordDescription").Value = task.LinkedRecord.Description
                .Fields("UnRead").Value = task.UnRead
                .Fields("Remind").Value = task.Remind
                If task.RemindTime IsNot Nothing Then
                    .Fields("RemindTime").Value = task.RemindTime.Value
                Else
                    .Fields("RemindTime").Value = DateTime.FromOADate(0)
                End If

                'Recurring
                .Fields("IsRecurring").Value = task.IsRecurring
                ' An empty parent ID never overwrites a stored one; Delete clears that column
                ' directly instead.
                If task.RecurringParentId <> Guid.Empty Then .Fields("RecurringParentID").Value = task.RecurringParentId.ToString

                ' Repeat settings are stored as XML text. A Nothing value leaves the column
                ' unchanged.
                If Not task.RepeatPeriod Is Nothing Then .Fields("RecurringPeriod").Value = Serialize(Of Repeat)(task.RepeatPeriod)
                If Not task.RepeatInfo Is Nothing Then .Fields("RecurringData").Value = Serialize(Of RepeatInfo)(task.RepeatInfo)

                .Fields("Version").Value = taskVersion

                ' The task takes the new version at once. The caller's Insert or Write then stores
                ' the record with the same number.
                SetTaskVersion(task, taskVersion)
            End With
        Catch ex As Exception
            _logger.Error("Exception at writing task values", ex)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("Writed task values.")
    End Sub

    ''' <summary>
    ''' Reads whichever record is current, so the caller must first position the cursor, as GetById
    ''' does through FindById.
    ''' </summary>
    Private Function ReadTask() As Task
        If _logger.IsDebugEnabled Then _logger.Debug("Reading task...")

        Try
            Dim tempTask As New Task(GetValueAsNullableDate(_taskTable.Fields("ModifiziertAm")))

            With _taskTable
                SetTaskId(tempTask, New Guid(CStr(.Fields("ID").Value)))
                tempTask.Subject = .Fields("Subject").Value
                tempTask.Description = .Fields("Description").Value
                tempTask.Responsible = GetUserByNameOrEmptyUser(.Fields("Responsible").Value)
                tempTask.CreatedBy = GetUserByNameOrEmptyUser(.Fields("CreatedBy").Value)
                tempTask.DoneInPercent = .Fields("DoneInPercent").Value
                tempTask.StartDate = GetValueAsNullableDate(.Fields("StartDate"))
                tempTask.EndDate = GetValueAsNullableDate(.Fields("EndDate"))
                tempTask.Importance = ImportanceToString(.Fields("Importance").Value)
                tempTask.Status = StatusToString(.Fields("Status").Value)
                tempTask.TaskType = .Fields("TaskType").Value

                Dim recordId As String = .Fields("LinkedRecordId").Value
                ' A linked record is built only when the ID column is not Nothing. Its caption is
                ' the table's DisplayName when that table exists, otherwise the raw table name.
                If recordId IsNot Nothing Then
                    Dim tblName As String = .Fields("LinkedRecordTable").Value
                    Dim tblCaption = tblName
                    If _database.Tables.IsItem(tblName) Then tblCaption = _database.Tables.Item(tblName).DisplayName()

                    tempTask.LinkedRecord = New RecordLink(recordId, tblName, .Fields("LinkedRecordDescription").Value, tblCaption)
                    If (_dbRecordLinkService IsNot Nothing) Then tempTask.IsRecordLinkEnabled = _dbRecordLinkService.CanShow(tblName)
                End If

                tempTask.ResponsibleGroup = _dbUserRepository.GetGroupByName(.Fields("ResponsibleGroup").Value)
                tempTask.DoneBy = GetUserByNameOrEmptyUser(.Fields("DoneBy").Value)
                SetTaskVersion(tempTask, .Fields("Version").Value)
                tempTask.Category = .Fields("Category").Value
                tempTask.NotNotifyTaskCompletion = .Fields("NotNotifyTaskCompletion").Value
                tempTask.UnRead = .Fields("UnRead").Value
                tempTask.Remind = .Fields("Remind").Value
                tempTask.RemindTime = GetValueAsNullableDate(.Fields("RemindTime"))
                tempTask.Duration = .Fields("Duration").Value

                ' Delete permission follows the same three cases as GetFieldsArray: no permission
                ' object means True, a user who is not permitted gets False, and otherwise the
                ' permission request is evaluated on the current record.
                If Not .DeletePermission Is Nothing Then
                    If (Not .DeletePermission.IsPermitted(_database.Users.CurrentUser)) Then
                        SetTaskDeletePermission(tempTask, False)
                    Else
                        SetTaskDeletePermission(tempTask, .DeletePermissionPrq.Evaluate())
                    End If
                Else
                    SetTaskDeletePermission(tempTask, True)
                End If

                tempTask.IsRecurring = .Fields("IsRecurring").Value
                ' An empty parent column leaves RecurringParentId at its default.
                If Not String.IsNullOrEmpty(.Fields("RecurringParentId").Value) Then tempTask.RecurringParentId = New Guid(CStr(.Fields("RecurringParentId").Value))


                Dim serializedRepeatValue As String = .Fields("RecurringPeriod").Value
                If Not String.IsNullOrEmpty(serializedRepeatValue) Then tempTask.RepeatPeriod = Deserialize(Of Repeat)(serializedRepeatValue)

                Dim serializedRepeatInfoValue As String = .Fields("RecurringData").Value
                If Not String.IsNullOrEmpty(serializedRepeatInfoValue) Then tempTask.RepeatInfo = Deserialize(Of RepeatInfo)(serializedRepeatInfoValue)

            End With

            ' IsDelegated is true when the current user created the task (case-insensitive),
            ' someone else is responsible, the status is not Accepted, and the current user is not
            ' in the responsible group. A task created by "Ann" for "Bob" is delegated for Ann
            ' while it is In Progress, but not once it is Accepted.
            Dim currentUserName As String = _dbUserRepository.GetCurrentUser.Name.ToLower

            Dim isInResponsibleUserGroup As Boolean = Not String.IsNullOrEmpty(tempTask.ResponsibleGroup.Name) AndAlso _dbUserRepository.GetCurrentUser.Groups.Contains(tempTask.ResponsibleGroup)
            ' VB's And evaluates every operand, so each name here is lowered even when another
            ' test has already failed.
            tempTask.IsDelegated = Not String.IsNullOrEmpty(tempTask.CreatedBy.Name) And tempTask.CreatedBy.Name.ToLower = currentUserName And Not String.IsNullOrEmpty(tempTask.Responsible.Name) And tempTask.Responsible.Name.ToLower <> currentUserName And Not tempTask.Status.Equals(Status.Accepted.ToString) And Not isInResponsibleUserGroup

            ' A freshly read task matches its record, so it starts clean.
            ResetDirtyFlag(tempTask)

            Return tempTask
        Catch e As Exception
            _logger.Error("Exception at reading task", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds the tasks from the GetValues matrix, one column of the matrix per record. taskCount
    ''' is the highest record index and is included in the loop.
    ''' </summary>
    Private Function ReadTask(taskArray(,) As Object, taskCount As Integer) As List(Of ITask)
        If _logger.IsDebugEnabled Then _logger.Debug("Reading tasks...)")

        Try
            Dim tasks As List(Of ITask) = New List(Of ITask)()

            For i As Integer = 0 To taskCount

                ' Each date cell goes through CDate and then the FromOADate(0) check, so stored
                ' empty dates become Nothing.
                Dim tempTask As New Task(GetValueAsNullableDate(CDate(taskArray(FieldPosition.ModifiziertAm, i))))
                SetTaskId(tempTask, New Guid(CStr(taskArray(FieldPosition.ID, i))))
                tempTask.Subject = taskArray(FieldPosition.Subject, i)
                tempTask.Description = taskArray(FieldPosition.Description, i)
                tempTask.Responsible = GetUserByNameOrEmptyUser(taskArray(FieldPosition.Responsible, i))
                tempTask.CreatedBy = GetUserByNameOrEmptyUser(taskArray(FieldPosition.CreatedBy, i))
                tempTask.DoneInPercent = taskArray(FieldPosition.DoneInPercent, i)
                tempTask.StartDate = GetValueAsNullableDate(CDate(taskArray(FieldPosition.StartDate, i)))
                tempTask.EndDate = GetValueAsNullableDate(CDate(taskArray(FieldPosition.EndDate, i)))
                tempTask.Importance = ImportanceToString(taskArray(FieldPosition.Importance, i))
                tempTask.Status = StatusToString(taskArray(FieldPosition.Status, i))
                tempTask.TaskType = taskArray(FieldPosition.TaskType, i)

                Dim recordId As String = taskArray(FieldPosition.LinkedRecordId, i)
                If recordId IsNot Nothing Then
                    Dim tblName As String = taskArray(FieldPosition.LinkedRecordTable, i)
                    Dim tblCaption = tblName
                    If _database.Tables.IsItem(tblName) Then tblCaption = _database.Tables.Item(tblName).DisplayName()

                    tempTask.LinkedRecord = New RecordLink(recordId, tblName, taskArray(FieldPosition.LinkedRecordDescription, i), tblCaption)
                    If (_dbRecordLinkService IsNot Nothing) Then tempTask.IsRecordLinkEnabled = _dbRecordLinkService.CanShow(tblName)
                End If

                tempTask.ResponsibleGroup = _dbUserRepository.GetGroupByName(taskArray(FieldPosition.ResponsibleGroup, i))
                tempTask.DoneBy = GetUserByNameOrEmptyUser(taskArray(FieldPosition.DoneBy, i))
                SetTaskVersion(tempTask, taskArray(FieldPosition.Version, i))
                tempTask.Category = taskArray(FieldPosition.Category, i)
                tempTask.NotNotifyTaskCompletion = taskArray(FieldPosition.NotNotifyTaskCompletion, i)
                tempTask.UnRead = taskArray(FieldPosition.UnRead, i)
                tempTask.Remind = taskArray(FieldPosition.Remind, i)
                tempTask.RemindTime = GetValueAsNullableDate(CDate(taskArray(FieldPosition.RemindTime, i)))
                tempTask.Duration = taskArray(FieldPosition.Duration, i)


                ' This cell holds the result of the permission request placed in the
                ' DeletePermission slot by GetFieldsArray, evaluated for each record.
                SetTaskDeletePermission(tempTask, taskArray(FieldPosition.DeletePermission, i))

                tempTask.IsRecurring = taskArray(FieldPosition.IsRecurring, i)
                Dim stringHelper As String = taskArray(FieldPosition.RecurringParentID, i)
                If Not String.IsNullOrEmpty(stringHelper) Then tempTask.RecurringParentId = New Guid(stringHelper)

                Dim serializedRepeatValue As String = taskArray(FieldPosition.RecurringPeriod, i)
                If Not String.IsNullOrEmpty(serializedRepeatValue) Then tempTask.RepeatPeriod = Deserialize(Of Repeat)(serializedRepeatValue)

                Dim serializedRepeatInfoValue As String = taskArray(FieldPosition.RecurringData, i)
                If Not String.IsNullOrEmpty(serializedRepeatInfoValue) Then tempTask.RepeatInfo = Deserialize(Of RepeatInfo)(serializedRepeatInfoValue)


                ' The current user name is looked up for each record and lowered for the
                ' case-insensitive comparison below.
                Dim currentUserName As String = _database.Users.CurrentUser.Name.ToLower

                Dim isInResponsibleUserGroup As Boolean = Not String.IsNullOrEmpty(tempTask.ResponsibleGroup.Name) AndAlso _dbUserRepository.GetCurrentUser.Groups.Contains(tempTask.ResponsibleGroup)
                ' Same delegation rule as the single-record ReadTask, except that the emptiness
                ' test for the responsible party uses ResponsibleMemberName.
                tempTask.IsDelegated = Not String.IsNullOrEmpty(tempTask.CreatedBy.Name) And tempTask.CreatedBy.Name.ToLower = currentUserName And Not String.IsNullOrEmpty(tempTask.ResponsibleMemberName) And tempTask.Responsible.Name.ToLower <> currentUserName And Not tempTask.Status.Equals(Status.Accepted.ToString) And Not isInResponsibleUserGroup


                ' Every task in the list starts clean, matching its record.
                ResetDirtyFlag(tempTask)

                tasks.Add(tempTask)
            Next

            Return tasks
        Catch e As Exception
            _logger.Error("Exception at reading tasks", e)
            Throw
        End Try
    End Function

    Private Sub SetIdIndex()
        If _logger.IsDebugEnabled Then _logger.Debug("Setting 'ID' as active index...")

        Try
            _taskTable.Indexes.SetActiveIndex("ID")
        Catch e As Exception
            _logger.Error("Exception at setting 'ID' as active index", e)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("Active index is set to 'ID'.")
    End Sub

    ''' <summary>
    ''' Sets the ID index, then seeks the first record whose key equals the GUID's string form,
    ''' leaving the cursor on it. A miss returns False, or throws TaskNotFoundException when
    ''' throwOnNotFound is set; that exception is also logged as an error by the catch below.
    ''' </summary>
    Private Function FindById(id As Guid, throwOnNotFound As Boolean) As Boolean
        If _logger.IsDebugEnabled Then _logger.Debug("Finding record by 'ID'...")

        Try
            SetIdIndex()

            If (Not _taskTable.Find(id.ToString, OrgDbNavEnum.OrgDbSeekFirst)) Then
                If (throwOnNotFound) Then Throw New Exceptions.TaskNotFoundException(id)
                Return False
            End If

            Return True
        Catch e As Exception
            _logger.Error("Exception at finding record by 'ID'", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The setter is non-public, so it is found by reflection on Task and invoked with nonPublic
    ''' True. The argument must therefore be a Task instance. The RepeatPeriod's own dirty state is
    ''' cleared as well.
    ''' </summary>
    Private Sub ResetDirtyFlag(task As ITask)
        If _logger.IsDebugEnabled Then _logger.Debug("Reseting 'Dirty' flag...")

        Try
            GetType(Task).GetProperty("IsDirty").GetSetMethod(True).Invoke(task, New Object() {False})
            If (task.RepeatPeriod IsNot Nothing) Then task.RepeatPeriod.ResetDirtyFlag()
        Catch e As Exception
            _logger.Error("Exception at reseting 'Dirty' flag", e)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("'Dirty' flag reseted.")
    End Sub

    ''' <summary>
    ''' Uses the same reflective setter technique, letting the repository assign Id while Task keeps
    ''' the setter non-public.
    ''' </summary>
    Private Sub SetTaskId(task As ITask, id As Guid)
        If _logger.IsDebugEnabled Then _logger.Debug("Assigning task ID...")

        Try
            GetType(Task).GetProperty("Id").GetSetMethod(True).Invoke(task, New Object() {id})
        Catch e As Exception
            _logger.Error("Exception at assigning task ID", e)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("Task ID assigned.")
    End Sub

    ''' <summary>
    ''' Version is set reflectively, both from stored values and from the incremented value in
    ''' WriteTaskValues.
    ''' </summary>
    Private Sub SetTaskVersion(task As ITask, version As Integer)
        If _logger.IsDebugEnabled Then _logger.Debug("Assigning task version...")

        Try
            GetType(Task).GetProperty("Version").GetSetMethod(True).Invoke(task, New Object() {version})
        Catch e As Exception
            _logger.Error("Exception at assigning task version", e)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("Task version assigned.")
    End Sub

    ''' <summary>
    ''' CanUserDelete is set only by the repository, from the permission rules applied while
    ''' reading.
    ''' </summary>
    Private Sub SetTaskDeletePermission(task As ITask, canUserDelete As Boolean)
        If _logger.IsDebugEnabled Then _logger.Debug("Assigning task delete permission...")

        Try
            GetType(Task).GetProperty("CanUserDelete").GetSetMethod(True).Invoke(task, New Object() {canUserDelete})
        Catch e As Exception
            _logger.Error("Exception at assigning task delete permission", e)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("Task delete permission assigned.")
    End Sub

    ''' <summary>
    ''' FromOADate(0) is the "no date" value that WriteTaskValues writes. Any other value is
    ''' returned unchanged, and a value CDate cannot convert throws.
    ''' </summary>
    Private Function GetValueAsNullableDate(field As Field) As Date?
        If _logger.IsDebugEnabled Then _logger.Debug("Getting nullable date from field value...")

        Try
            Dim tempDate As Date = CDate(field.Value)

            If tempDate = DateTime.FromOADate(0) Then Return Nothing

            Return tempDate

        Catch e As Exception
            _logger.Error("Exception at getting nullable date from field value", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same sentinel rule for values that have already been converted to Date, as used by the bulk
    ''' reader.
    ''' </summary>
    Private Function GetValueAsNullableDate(value As Date) As Date?
        If _logger.IsDebugEnabled Then _logger.Debug("Getting nullable date from value...")

        Try
            If value = DateTime.FromOADate(0) Then Return Nothing

            Return value

        Catch e As Exception
            _logger.Error("Exception at getting nullable date from value", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the GetValues request list in FieldPosition order. Most entries are table fields,
    ''' but the DeletePermission slot is a parser request evaluated for each record.
    ''' </summary>
    Private Function GetFieldsArray() As Object()
        If _logger.IsDebugEnabled Then _logger.Debug("Getting task table fields array...")

        Try
            Dim requests As List(Of Object) = New List(Of Object)()

            AddRequestToList(requests, _taskTable.Fields("ID"), FieldPosition.ID)
            AddRequestToList(requests, _taskTable.Fields("Subject"), FieldPosition.Subject)
            AddRequestToList(requests, _taskTable.Fields("Description"), FieldPosition.Description)
            AddRequestToList(requests, _taskTable.Fields("Responsible"), FieldPosition.Responsible)
            AddRequestToList(requests, _taskTable.Fields("CreatedBy"), FieldPosition.CreatedBy)
            AddRequestToList(requests, _taskTable.Fields("DoneInPercent"), FieldPosition.DoneInPercent)
            AddRequestToList(requests, _taskTable.Fields("StartDate"), FieldPosition.StartDate)
            AddRequestToList(requests, _taskTable.Fields("EndDate"), FieldPosition.EndDate)
            AddRequestToList(requests, _taskTable.Fields("Importance"), FieldPosition.Importance)
            AddRequestToList(requests, _taskTable.Fields("Status"), FieldPosition.Status)
            AddRequestToList(requests, _taskTable.Fields("TaskType"), FieldPosition.TaskType)
            AddRequestToList(requests, _taskTable.Fields("LinkedRecordId"), FieldPosition.LinkedRecordId)
            AddRequestToList(requests, _taskTable.Fields("LinkedRecordTable"), FieldPosition.LinkedRecordTable)
            AddRequestToList(requests, _taskTable.Fields("LinkedRecordDescription"), FieldPosition.LinkedRecordDescription)
            AddRequestToList(requests, _taskTable.Fields("ResponsibleGroup"), FieldPosition.ResponsibleGroup)
            AddRequestToList(requests, _taskTable.Fields("DoneBy"), FieldPosition.DoneBy)
            AddRequestToList(requests, _taskTable.Fields("Version"), FieldPosition.Version)
            AddRequestToList(requests, _taskTable.Fields("Category"), FieldPosition.Category)
            AddRequestToList(requests, _taskTable.Fields("NotNotifyTaskCompletion"), FieldPosition.NotNotifyTaskCompletion)
            AddRequestToList(requests, _taskTable.Fields("UnRead"), FieldPosition.UnRead)
            AddRequestToList(requests, _taskTable.Fields("Remind"), FieldPosition.Remind)
            AddRequestToList(requests, _taskTable.Fields("RemindTime"), FieldPosition.RemindTime)
            AddRequestToList(requests, _taskTable.Fields("Duration"), FieldPosition.Duration)
            ' If nobody may delete, the request is the constant "False". If the current user may,
            ' it is the table's permission request. With no permission object, it is the constant
            ' "True".
            If Not _taskTable.DeletePermission Is Nothing Then
                If (Not _taskTable.DeletePermission.IsPermitted(_database.Users.CurrentUser)) Then
                    AddRequestToList(requests, _database.Parser.CreateRequest("False"), FieldPosition.DeletePermission) ' If noone can delete, then False    
                Else
                    AddRequestToList(requests, _taskTable.DeletePermissionPrq, FieldPosition.DeletePermission)
                End If
            Else
                AddRequestToList(requests, _database.Parser.CreateRequest("True"), FieldPosition.DeletePermission) ' If everyone can delete, then True
            End If

            AddRequestToList(requests, _taskTable.Fields("IsRecurring"), FieldPosition.IsRecurring)
            AddRequestToList(requests, _taskTable.Fields("RecurringParentID"), FieldPosition.RecurringParentID)
            AddRequestToList(requests, _taskTable.Fields("RecurringPeriod"), FieldPosition.RecurringPeriod)
            AddRequestToList(requests, _taskTable.Fields("RecurringData"), FieldPosition.RecurringData)

            AddRequestToList(requests, _taskTable.Fields("ModifiziertAm"), FieldPosition.ModifiziertAm)

            Return requests.ToArray
        Catch e As Exception
            _logger.Error("Exception at getting task table fields array", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' An empty or Nothing name gives EmptyUser without a repository lookup, so the task's user
    ''' properties are never Nothing for blank columns.
    ''' </summary>
    Private Function GetUserByNameOrEmptyUser(userName As String) As Model.User
        If (String.IsNullOrEmpty(userName)) Then Return Model.User.EmptyUser

        Return _dbUserRepository.GetUserByName(userName)
    End Function

    ''' <summary>
    ''' The match is exact and case-sensitive, so "low" or an empty string both give Normal.
    ''' </summary>
    Private Function StringToImportance(importanceValue As String) As Importance
        Select Case importanceValue
            Case "Low" : Return Importance.Low
            Case "High" : Return Importance.High
            Case Else : Return Importance.Normal
        End Select
    End Function

    ''' <summary>
    ''' Any value other than Low or High reads back as Normal.
    ''' </summary>
    Private Function ImportanceToString(importance As Importance) As String
        Select Case importance
            Case Importance.Low : Return Importance.Low.ToString()
            Case Importance.High : Return Importance.High.ToString()
            Case Else : Return Importance.Normal.ToString
        End Select
    End Function

    ''' <summary>
    ''' Status names are compared exactly with the enum names, and any other text is stored as
    ''' NotStarted.
    ''' </summary>
    Private Function StringToStatus(statusValue As String) As Status
        If statusValue = Status.NotStarted.ToString() Then Return Status.NotStarted


        If statusValue = Status.InProgress.ToString() Then Return Status.InProgress

        If statusValue = Status.Completed.ToString() Then Return Status.Completed

        If statusValue = Status.Waiting.ToString() Then Return Status.Waiting

        If statusValue = Status.Deferred.ToString() Then Return Status.Deferred
        If statusValue = Status.Accepted.ToString() Then Return Status.Accepted

        If statusValue = Status.Prepare.ToString() Then Return Status.Prepare

        Return Status.NotStarted
    End Function

    ''' <summary>
    ''' Unknown stored values read back as NotStarted, the same fallback that StringToStatus uses.
    ''' </summary>
    Private Function StatusToString(status As Status) As String
        Select Case status
            Case Status.NotStarted : Return Status.NotStarted.ToString()
            Case Status.InProgress : Return Status.InProgress.ToString()
            Case Status.Completed : Return Status.Completed.ToString()
            Case Status.Waiting : Return Status.Waiting.ToString()
            Case Status.Deferred : Return Status.Deferred.ToString()
            Case Status.Accepted : Return Status.Accepted.ToString()
            Case Status.Prepare : Return Status.Prepare.ToString()
            Case Else : Return Status.NotStarted.ToString()
        End Select
    End Function
    ''' <summary>
    ''' Serializes into a memory stream, rewinds it and reads the whole stream back as text.
    ''' Disposing the reader also closes the stream.
    ''' </summary>
    Public Function Serialize(Of T)(value As T) As String
        '''''''''' Serialize Process ''''''''''
        Dim memoryStream As Stream = New MemoryStream()
        ' A new serializer is built for each call, for the type argument T.
        Dim xmlSerializer As XmlSerializer = New XmlSerializer(GetType(T))
        xmlSerializer.Serialize(memoryStream, value)
        ' Rewind 
        ' Get the serialized string
        Dim serializedValue As String
        Using sr As New StreamReader(memoryStream)
            ' The serializer leaves the position at the end of the stream, so without the rewind
            ' ReadToEnd would return an empty string.
            sr.BaseStream.Seek(0, SeekOrigin.Begin)
            serializedValue = sr.ReadToEnd()
        End Using
        Return serializedValue
    End Function
    ''' <summary>
    ''' Writes the text into a memory stream, rewinds it and deserializes an instance of T. Text
    ''' that is not valid XML for T makes Deserialize throw.
    ''' </summary>
    Public Function Deserialize(Of T)(value As String) As T
        'Deserialize repeat value
        Dim memoryStream As Stream = New MemoryStream()
        Dim xmlSerializer As XmlSerializer = New XmlSerializer(GetType(T))
        Using sw As New StreamWriter(memoryStream)
            sw.Write(value)
            ' Flush moves the writer's buffered characters into the stream; without it the rewound
            ' stream could be empty when Deserialize reads it.
            sw.Flush()
            memoryStream.Seek(0, SeekOrigin.Begin)
            Return DirectCast(xmlSerializer.Deserialize(memoryStream), T)

        End Using


    End Function
#End Region
End Class
