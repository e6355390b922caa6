' Reads task templates from the task-template table and turns them into model objects, always
' placing a fixed "no template" entry first. The constructor looks up the table and builds a user
' repository on the same database. GetTaskTemplates gets the field order from
' GetTaskTemplateFieldsArray, fetches all rows at once with GetValues, and passes the
' two-dimensional result to ReadTaskTemplates, which maps each column by its position. The
' responsible user is resolved through the user repository, and a blank name becomes an empty
' user. If Tools.TransactingDbSession reports a session, reading stops with
' OpenTransactionException before any values are fetched.
Imports log4net
Imports DbServer = braraVio.Interop.DbServer
Imports braraVio.AddOns.TaskManager.Model
Imports braraVio.AddOns.TaskManager.Model.Exceptions

Public Class DbTaskTemplateRepository
    Implements ITaskTemplateRepository

    Private Shared _logger As ILog = LogManager.GetLogger(GetType(DbTaskTemplateRepository))
    Private _database As DbServer.Database
    Private _taskTemplateTable As DbServer.Table
    ''' <summary>
    ''' Serves two purposes: it resolves the responsible user for each stored template, and it
    ''' supplies the current user for the fixed entry.
    ''' </summary>
    Private _dbUserRepository As DbUserRepository

    Public Sub New(ByVal database As DbServer.Database)
        If _logger.IsDebugEnabled Then
            _logger.Debug("Creating DbTaskTemplateRepository")
        End If

        ' Parameter prüfen
        If database Is Nothing Then
            _logger.Error("Exception at creating DbTaskTemplateRepository instance: database is null")
            Throw New ArgumentNullException("database", "database is null.")
        End If

        ' Datenbank als Parameter speichern
        _database = database

        'Get taskTemplate table
        Try
            ' Any failure in this lookup surfaces as ArgumentNullException with parameter name
            ' "table", and the original exception is not attached as an inner exception.
            _taskTemplateTable = _database.Tables(Definitions.TaskTemplatesTableName)
        Catch e As Exception
            _logger.ErrorFormat("table {0} not exist.", Definitions.TaskTemplatesTableName)
            Throw New ArgumentNullException("table", String.Format("table {0} not exist.", Definitions.TaskTemplatesTableName))
        End Try

        'Get DbUserRepository
        Try
            If _logger.IsDebugEnabled Then
                _logger.Info("Get DbUserRepository")
            End If
            ' Construction errors from the user repository are logged and rethrown unchanged, so
            ' this constructor fails with the same exception.
            _dbUserRepository = New DbUserRepository(database)
        Catch e As Exception
            _logger.Error("Exception at getting DbUserRepository", e)
            Throw
        End Try

        If _logger.IsDebugEnabled Then
            _logger.Debug("Created DbTaskTemplateRepository")
        End If
    End Sub

    ''' <summary>
    ''' The fixed entry is inserted in every case, so an empty table yields one item and a table
    ''' with 3 rows yields 4 items.
    ''' </summary>
    Public Function GetTaskTemplates() As IList(Of TaskTemplate) Implements ITaskTemplateRepository.GetTaskTemplates
        If _logger.IsDebugEnabled Then
            _logger.Debug("Getting task templates...")
        End If

        Try
            Dim taskTemplates As New List(Of TaskTemplate)()
            ' On an empty table GetValues is skipped entirely, and the list holds only the fixed
            ' entry added below.
            If _taskTemplateTable.RecCount > 0 Then

                ' The order of this array decides which first index each column gets in the value
                ' array.
                Dim fields = GetTaskTemplateFieldsArray().ToArray()
                Dim taskTempplateArray(,) As Object
                Dim transactingSession As DbServer.Session
                transactingSession = Tools.TransactingDbSession(_database)
                ' The check runs before GetValues, so records are never read while the helper
                ' reports a transacting session; the exception carries that session's user name.
                If Not transactingSession Is Nothing Then
                    Throw New OpenTransactionException(transactingSession.User.Name)
                End If
                ' ReadTaskTemplates reads the result as (field, record) and takes the record count
                ' from the second dimension.
                taskTempplateArray = _taskTemplateTable.GetValues(fields)
                ' UBound gives the last record index, not the count: 3 records give 2, and the
                ' loop then runs 0, 1, 2.
                taskTemplates = ReadTaskTemplates(taskTempplateArray,
                    UBound(taskTempplateArray, 2))
            End If

            ' feste Vorlage "Keine Vorlage" einsetzen
            taskTemplates.Insert(0, New TaskTemplate() With {.Name = My.Resources.Strings.TemplateName_NoTemplate,
                                                             .Importance = Importance.Normal,
                                                             .Responsible = _dbUserRepository.GetCurrentUser(),
                                                             .StartFromToday = TaskTemplate.Today.none,
                                                             .Duration = 0
                                                             })

            Return taskTemplates
        Catch e As Exception
            _logger.Error("Exception at getting task templates", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The twelve fields must stay in the order of the column indices 0 to 11 used in
    ''' ReadTaskTemplates; adding or reordering a field means changing both methods together.
    ''' </summary>
    Private Function GetTaskTemplateFieldsArray() As Object()
        If _logger.IsDebugEnabled Then
            _logger.Debug("Getting task template table fields array...")
        End If

        Try
            Dim fields As New List(Of Object)() From {_taskTemplateTable.Fields("Name"),
                                                     _taskTemplateTable.Fields("Subject"),
                                                     _taskTemplateTable.Fields("StartFromToday"),
                                                     _taskTemplateTable.Fields("Duration"),
                                                     _taskTemplateTable.Fields("Responsible"),
                                                     _taskTemplateTable.Fields("ResponsibleGroup"),
                                                     _taskTemplateTable.Fields("Importance"),
                                                     _taskTemplateTable.Fields("Category"),
                                                     _taskTemplateTable.Fields("Description"),
                                                     _taskTemplateTable.Fields("Remind"),
                                                     _taskTemplateTable.Fields("RemindBeforeEnd"),
                                                     _taskTemplateTable.Fields("RemindTime")}
            Return fields.ToArray()
        Catch e As Exception
            _logger.Error("Exception at getting task template table fields array", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' taskTemplateCount is the highest record index and is inclusive, so the loop reads
    ''' taskTemplateCount + 1 records.
    ''' </summary>
    Private Function ReadTaskTemplates(ByVal taskArray As Object(,), ByVal taskTemplateCount As Integer) As List(Of TaskTemplate)
        If _logger.IsDebugEnabled Then
            _logger.Debug("Reading task templates...")
        End If

        Try
            Dim taskTemplates As New List(Of TaskTemplate)()
            Dim i As Integer
            For i = 0 To taskTemplateCount
                Dim template = New TaskTemplate()
                template.Name = CStr(taskArray(0, i))
                template.Subject = CStr(taskArray(1, i))
                template.StartFromToday = CInt(taskArray(2, i))
                template.Duration = CInt(taskArray(3, i))
                ' A blank name gives an empty user; any other name goes to GetUserByName, which
                ' returns a name-only user when the database does not know it.
                template.Responsible = GetUserByNameOrEmptyUser(CStr(taskArray(4, i)))
                ' The group is built from its stored name alone, and unlike the responsible user
                ' it is not looked up in the database.
                template.ResponsibleGroup = New Group(CStr(taskArray(5, i)))
                ' The stored integer is cast without a range check, so a number with no named
                ' Importance member still produces an enum value.
                template.Importance = CType(CInt(taskArray(6, i)), Importance)
                template.Category = CStr(taskArray(7, i))
                template.Description = CStr(taskArray(8, i))
                template.Remind = CBool(taskArray(9, i))
                template.RemindBeforeEnd = CInt(taskArray(10, i))
                template.RemindTime = CDate(taskArray(11, i))
                taskTemplates.Add(template)
            Next
            Return taskTemplates
        Catch e As Exception
            _logger.Error("Exception at reading task templates", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The blank check is required because GetUserByName throws ArgumentNullException for a null or
    ''' empty name.
    ''' </summary>
    Private Function GetUserByNameOrEmptyUser(ByVal userName As String) As User
        If String.IsNullOrEmpty(userName) Then
            Return User.EmptyUser()
        Else
            Return _dbUserRepository.GetUserByName(userName)
        End If
    End Function
End Class
