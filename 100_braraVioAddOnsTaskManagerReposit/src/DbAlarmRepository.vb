' Reads and writes alarms that live as records in database tables whose table properties name an
' alarm index. AlarmDefinitions scans readable tables for properties beginning with "alarm", and
' GetAlarmDefinition turns each one, together with its index's AlarmKey(...) expression, into a
' definition with four argument expressions and a set of editable-field flags. The list queries
' build a fixed-order column array in GetFieldsArray, fetch records with Table.GetValues, and
' ReadAlarms turns each record, along the second array dimension, into an Alarm with a
' hash-derived Id and a cleared dirty flag. Update positions the source record, WriteAlarmValues
' writes back the fields the definition marked editable, and the client view is refreshed when it
' shows that table.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports braraVio.AddOns.TaskManager.Model
Imports braraVio.AddOns.TaskManager.Model.EventArguments
Imports braraVio.AddOns.TaskManager.Model.Specifications
Imports braraVio.Interop.Data
Imports braraVio.Interop.DbServer
Imports log4net
Imports braraVio.AddOns.TaskManager.Model.Exceptions

''' <summary>
''' Database alarm repository.
''' The Repository is saving and querying (reading) instances of <see cref="Alarm"></see> from the underlaying database
''' </summary>
''' <seealso cref="IAlarmRepository" />
''' <remarks></remarks>
Partial Public Class DbAlarmRepository
    Implements IAlarmRepository

    ''' <summary>
    ''' Shared by all instances; debug calls are wrapped in IsDebugEnabled checks so they are
    ''' skipped when debug logging is off.
    ''' </summary>
    Private Shared ReadOnly _logger As ILog = LogManager.GetLogger(GetType(DbAlarmRepository))

    ''' <summary>
    ''' Occurs when database alarm tables changed.
    ''' </summary>
    Public Event RefreshAlarms As EventHandler(Of AlarmTableChangedEventArgs) Implements IAlarmRepository.RefreshAlarms

    ''' <summary>
    ''' Optional client application. When it is Nothing, AlarmDefinitions attaches no
    ''' TableWithEvents handlers and WriteAlarmValues does not refresh the client view.
    ''' </summary>
    Private _data As Interop.Data.Application
    ''' <summary>
    ''' Database whose tables, parser, users and sessions every query and every write goes through.
    ''' </summary>
    Private _database As Interop.DbServer.Database
    ''' <summary>
    ''' Resolves user names read from records into Model.User objects, through
    ''' GetUserByNameOrEmptyUser.
    ''' </summary>
    Private _dbUserRepository As DbUserRepository
    ''' <summary>
    ''' Definitions walked, in list order, by every read method; GetByRecordOid uses the first one
    ''' whose table name matches.
    ''' </summary>
    Private _alarmDefinitions As List(Of AlarmDefinition)
    ''' <summary>
    ''' When Nothing, every definition gets IsRecordLinkEnabled = False; otherwise CanShow decides
    ''' for each table.
    ''' </summary>
    Private _dbRecordLinkService As DbRecordLinkService
    ''' <summary>
    ''' Collects exceptions from AlarmDefinitions so that one broken alarm property does not stop
    ''' the others from loading; emptied only by ClearRepositoryCreationExceptions.
    ''' </summary>
    Private _repositoryCreationExceptions As List(Of Exception)
    ''' <summary>
    ''' Receives definitions whose expressions fail the SQL check in IsAlarmDefinitionSqlValid;
    ''' those definitions are recorded here instead of being returned.
    ''' </summary>
    Private _invalidAlarms As IList(Of InvalidAlarm)
    ''' <summary>
    ''' Per-name cache of tables found, or not found, in the active workspace, filled lazily by
    ''' IsTableVisible and dropped by OnWorkspaceChanged.
    ''' </summary>
    Private _visibleTableList As List(Of String)
    Private _unvisibleTableList As List(Of String)

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DbAlarmRepository" /> class.
    ''' </summary>
    ''' <param name="database">The database.</param>
    Public Sub New(database As Interop.DbServer.Database)
        Me.New(database, Nothing)
    End Sub

    ''' <summary>
    ''' List of exceptions occurred during repository creation.
    ''' If exceptions occurred, then some <see cref="Alarm"></see> definitions could be missing from the repository.
    ''' </summary>
    Public ReadOnly Property RepositoryCreationExceptions As IList(Of Exception) Implements IAlarmRepository.RepositoryCreationExceptions
        Get
            ' The field itself is returned, so callers share the list that
            ' ClearRepositoryCreationExceptions empties and also see entries added later.
            Return _repositoryCreationExceptions
        End Get
    End Property

    ''' <summary>
    ''' Clears list of exceptions occurred during repository creation.
    ''' </summary>
    Public Sub ClearRepositoryCreationExceptions() Implements IAlarmRepository.ClearRepositoryCreationExceptions
        _repositoryCreationExceptions.Clear()
    End Sub

    ''' <summary>
    ''' List of alarms incorrectly defined or configured which consequently are not accessible or shown in the client UI. 
    ''' </summary>
    Public ReadOnly Property InvalidAlarms As IList(Of InvalidAlarm) Implements IAlarmRepository.InvalidAlarms
        Get
            ' The field itself is returned, so callers see entries that GetAlarmDefinition adds
            ' later.
            Return _invalidAlarms
        End Get
    End Property

    ''' <summary>
    ''' Gets an alarm of type <see cref="Alarm"></see> by record oid.
    ''' </summary>
    ''' <param name="tableName">Name of the table.</param>
    ''' <param name="recordOid">Record oid of the table record.</param>
    ''' <returns>The alarm <see cref="Alarm"></see> corresponding to the table record.</returns>
    ''' <exception cref="ArgumentNullException">
    ''' <paramref name="tableName" /> cannot be null or empty.
    ''' or
    ''' <paramref name="recordOid" /> cannot be null or empty.
    ''' </exception>
    ''' <exception cref="KeyNotFoundException">Table name not found in Alarm Definitions. - tableName</exception>
    Public Function GetByRecordOid(tableName As String, recordOid As String) As IAlarm Implements IAlarmRepository.GetByRecordOid
        ' Unlike the list queries, this reads a single record: GetAlarm moves the table to it with
        ' FindOid and evaluates fields and expressions on that current record. Both Nothing and an
        ' empty string count as a missing argument. All errors, including the KeyNotFoundException
        ' for an unknown table, are logged and rethrown unchanged.
        If _logger.IsDebugEnabled Then _logger.Debug("Getting alarm by record Oid...")

        If String.IsNullOrEmpty(tableName) Then
            Throw New ArgumentNullException("tableName")
        End If
        If String.IsNullOrEmpty(recordOid) Then
            Throw New ArgumentNullException("recordOid")
        End If

        Try
            ' Only the first matching definition is used, so a table with several alarm properties
            ' yields the alarm of whichever definition was loaded first.
            Dim alarmDefinition = _alarmDefinitions.Where(Function(p) p.Table.Name = tableName).FirstOrDefault()
            If alarmDefinition Is Nothing Then
                Throw New KeyNotFoundException("Table '" & tableName & "' name not found in Alarm Definitions.")
            End If

            Return GetAlarm(alarmDefinition, recordOid)
        Catch ex As Exception
            _logger.Error("Exception at getting alarm by record Oid", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs the full filtered query and then scans it for the Id. Ids are MD5 hashes of index name
    ''' plus record Oid, so the same record maps to the same Guid on each call.
    ''' </summary>
    Public Function [GetById](id As Guid, filter As Filter) As IAlarm Implements IAlarmRepository.[GetById]
        Return GetAlarms(filter).Where(Function(alarm) alarm.Id = id).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Loads every record of every alarm table with no condition. GetFieldsArray defines the
    ''' columns, GetValues returns a columns-by-records array, and UBound of the second dimension is
    ''' the last record index; for example, three records give 2, and ReadAlarms reads indexes 0 to
    ''' 2.
    ''' </summary>
    Public Function [GetAll]() As IList(Of IAlarm) Implements IAlarmRepository.[GetAll]
        Dim alarms As New List(Of IAlarm)

        For Each alarmDefinition In _alarmDefinitions
            Dim f() As Object = GetFieldsArray(alarmDefinition).ToArray()
            Dim rawValues As Object(,) = alarmDefinition.Table.GetValues(f, , OrgDbGetValuesEnum.orgGetAll + OrgDbGetValuesEnum.orgGetLowTo)

            alarms.AddRange(ReadAlarms(rawValues, UBound(rawValues, 2), alarmDefinition))
        Next

        Return alarms
    End Function

    ''' <summary>
    ''' Loads all alarms from all tables and takes the first with a matching Id; Nothing when no
    ''' record matches.
    ''' </summary>
    Public Function [GetById](id As Guid) As IAlarm Implements IAlarmRepository.[GetById]
        Return [GetAll]().Where(Function(alarm) alarm.Id = id).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Gets all alarms of type <see cref="Alarm"></see> that satisfies a given composite specification.
    ''' </summary>
    ''' <param name="specification">The composite specification.</param>
    ''' <returns>The matching alarms.</returns>
    Public Function GetAlarms(specification As Specifications.CompositeTaskSpecification) As IList(Of IAlarm) _
    Implements IAlarmRepository.GetAlarms
        ' A Nothing specification falls through to GetAll. Otherwise every table is read in full
        ' and the specification is applied in memory, so the cost follows table size rather than
        ' match count. GetAlarms(Filter), by contrast, narrows the rows in the database first.
        If _logger.IsDebugEnabled Then _logger.Debug("Getting alarms by specification...")

        Try
            If specification Is Nothing Then
                Return [GetAll]()
            Else
                Dim alarms As New List(Of IAlarm)

                For Each alarmDefinition In _alarmDefinitions
                    Dim f() As Object = GetFieldsArray(alarmDefinition).ToArray()
                    Dim rawValues As Object(,) = alarmDefinition.Table.GetValues(f, , OrgDbGetValuesEnum.orgGetAll +
                                                                                      OrgDbGetValuesEnum.orgGetLowTo)
                    Dim _alarms As List _
                        (Of IAlarm) = ReadAlarms(rawValues, UBound(rawValues, 2), alarmDefinition)

                    alarms.AddRange( _
                        _alarms.
                            Where(Function(alarm) specification.IsSatisfiedBy(alarm)).
                            Select(Function(alarm As IAlarm) alarm))
                Next

                Return alarms
            End If
        Catch ex As Exception
            _logger.Error("Exception at getting tasks by specification", ex)
            Throw
        End Try
    End Function


    Public Function GetAlarms(filter As Filter) As IList(Of IAlarm) Implements IAlarmRepository.GetAlarms
        ' Returns Nothing, not an empty list, when filter is Nothing. Each definition gets its own
        ' parser condition from PrqConditionFromFilter, and a table without a condition is skipped
        ' entirely. The rows the database returns are then checked again against the filter's
        ' specification, which is built once and applied to every table.
        If _logger.IsDebugEnabled Then _logger.Debug("Getting alarms by specification...")

        Try
            If filter Is Nothing Then Return Nothing

            Dim taskSpecification As CompositeTaskSpecification = filter.GetSpecification()
            Dim alarms As New List(Of IAlarm)

            For Each alarmDef In _alarmDefinitions

                Dim prqCondition As ParserRequest = PrqConditionFromFilter(alarmDef, filter)

                If Not prqCondition Is Nothing Then

                    Dim _alarms As IList(Of IAlarm) = GetFromTable(alarmDef, prqCondition)

                    alarms.AddRange( _
                        _alarms.
                            Where(Function(alarm) taskSpecification.IsSatisfiedBy(alarm)).
                            Select(Function(alarm As IAlarm) alarm))
                End If
            Next


            Return alarms
        Catch ex As Exception
            _logger.Error("Exception at getting tasks by specification", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Updates an alarm of type <see cref="Alarm"></see> back to the database.
    ''' </summary>
    ''' <param name="alarm">The alarm.</param>
    ''' <exception cref="Record Not Found">Thrown if the table record associated with <paramref name="alarm" /> is not found.</exception>
    Public Sub Update(alarm As IAlarm) Implements IAlarmRepository.Update
        If _logger.IsDebugEnabled Then _logger.Debug("Updating alarm...")
        If alarm Is Nothing Then
            _logger.Error("alarm is null.")
            Throw New ArgumentNullException("alarm", "alarm is null.")
        End If

        Try
            Dim recordOid As Guid = Guid.Empty

            ' The Oid must parse as a Guid, and FindOid must move the table to that record. This
            ' positioning is what makes WriteAlarmValues, which assigns to the table's current
            ' record, change the right row. Any failure here becomes a TaskNotFoundException
            ' carrying the alarm Id.
            If alarm.LinkedRecord Is Nothing OrElse Not Guid.TryParse(alarm.LinkedRecord.RecordIdOrOid, recordOid) OrElse _
               Not _database.Tables(alarm.LinkedRecord.TableName).FindOid(alarm.LinkedRecord.RecordIdOrOid,
                                                                         OrgDbNavEnum.orgNavGotoPosition) Then

                Throw New TaskNotFoundException("Alarm not found", alarm.Id)
            End If

            ' The write comes first and IsDirty is cleared only afterwards, so an alarm whose
            ' write throws keeps its dirty state.
            WriteAlarmValues(alarm)
            ResetDirtyFlag(alarm)
        Catch ex As Exception
            _logger.Error("Exception at updating alarm", ex)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("Alarm updated.")
    End Sub

    ''' <summary>
    ''' Undoes the wiring from AlarmDefinitions: each TableWithEvents drops its own handlers, and
    ''' this repository stops listening to TableChanged. Definitions loaded while _data was Nothing
    ''' have no TableWithEvents and are skipped.
    ''' </summary>
    Public Sub RemoveHandlers() Implements IAlarmRepository.RemoveHandlers
        For Each alarmDef In _alarmDefinitions
            If alarmDef.TableWithEvents Is Nothing Then Continue For
            alarmDef.TableWithEvents.RemoveHandlers()
            RemoveHandler alarmDef.TableWithEvents.TableChanged, AddressOf OnAlarmTableChanged
        Next
    End Sub

    ''' <summary>
    ''' Column order of the array built by GetFieldsArray. ReadAlarms reads records by these
    ''' ordinals, 0 for AngelegtDurch through 16 for ModifiziertAm, so adding or moving a member
    ''' needs matching changes in both methods.
    ''' </summary>
    Public Enum PositionsInFieldsArray
        AngelegtDurch
        Typ
        Datum
        Prioritaet
        AlarmDefResponsibleExp
        AlarmDefCompleteExp
        AlarmDefPreAlarmExp
        AlarmDefMessageExp
        TableItemExpressionPrq
        RecordOid
        TableName
        TableDisplayName
        DatumBis
        AngelegtAm
        Status
        Description
        ModifiziertAm
    End Enum


    ''' <summary>
    ''' Builds one alarm from the table's current record after FindOid moves there; an unknown Oid
    ''' throws KeyNotFoundException. Named fields are read only when they exist and are readable.
    ''' Due date, responsible user, completion, pre-alarm and message come from evaluating the
    ''' definition's parser expressions against that record.
    ''' </summary>
    Private Function GetAlarm(alarmDefinition As AlarmDefinition, recordOid As String) As Alarm
        If Not alarmDefinition.Table.FindOid(recordOid, OrgDbNavEnum.orgNavGoto) Then
            If _logger.IsErrorEnabled Then _logger.Error("RecordOid was not found in table " + alarmDefinition.Table.Name)
            Throw New KeyNotFoundException("RecordOid was not found in table " + alarmDefinition.Table.Name)
        End If

        ' Without a ModifiziertAm field, the modification date is the current time, which matches
        ' the Now() column that GetFieldsArray uses for the list queries.
        Dim modifiedDate As Date? = Date.Now
        If alarmDefinition.Table.Fields.IsItem("ModifiziertAm") Then
            modifiedDate = GetValueAsNullableDate(CDate(alarmDefinition.Table.Fields.Item("ModifiziertAm").Value))
        End If

        Dim result As New Alarm(alarmDefinition.CanUserUpdate, alarmDefinition.CanUserDelegate,
            alarmDefinition.IsResponsibleUserEnabled, alarmDefinition.IsCategoryEnabled,
            alarmDefinition.IsEndDateEnabled, alarmDefinition.IsRemindDateEnabled,
            alarmDefinition.IsDescriptionEnabled, alarmDefinition.IsSubjectEnabled,
            alarmDefinition.IsCompleteEnabled, alarmDefinition.IsImportanceEnabled,
            alarmDefinition.IsDurationEnabled, alarmDefinition.IsStatusEnabled,
            alarmDefinition.IsRecordLinkEnabled, modifiedDate)

        If alarmDefinition.Table.Fields.IsItem("AngelegtDurch") AndAlso alarmDefinition.Table.Fields.Item("AngelegtDurch").CanRead Then
            result.CreatedBy = GetUserByNameOrEmptyUser(alarmDefinition.Table.Fields.Item("AngelegtDurch").Value.ToString)
        End If

        If alarmDefinition.Table.Fields.IsItem("Typ") AndAlso alarmDefinition.Table.Fields.Item("Typ").CanRead Then
            result.Category = alarmDefinition.Table.Fields.Item("Typ").Value.ToString()
        End If

        ' EndDate is the due date from the AlarmKey expression; GetValueAsNullableDate turns the
        ' OLE zero date into Nothing.
        result.EndDate = _
            GetValueAsNullableDate( _
                CDate( _
                    _database.Parser.CreateRequest(alarmDefinition.DueDateExp).Evaluate()))

        If alarmDefinition.Table.Fields.IsItem("Prioritaet") AndAlso
           alarmDefinition.Table.Fields.Item("Prioritaet").CanRead Then

            result.Importance = alarmDefinition.Table.Fields.Item("Prioritaet").Value.ToString()
        End If

        result.Responsible = GetUserByNameOrEmptyUser(CStr(_database.Parser.CreateRequest(alarmDefinition.ResponsibleExp).Evaluate()))

        ' The completion expression yields a Boolean, which is stored as 100 or 0 percent.
        result.DoneInPercent = _
            PercentConverter( _
                CBool( _
                    _database.Parser.CreateRequest(alarmDefinition.CompleteExp).Evaluate()))

        result.PreAlarm = CInt(_database.Parser.CreateRequest(alarmDefinition.PreAlarmExp).Evaluate())

        result.Subject = TableItemExpressionPrq(alarmDefinition.Table).Evaluate().ToString().Trim()

        Dim message As String = _database.Parser.CreateRequest(alarmDefinition.MessageExp).Evaluate().ToString()
        result.LinkedRecord = New RecordLink(recordOid, alarmDefinition.Table.Name, message, alarmDefinition.Table.DisplayName())

        ' Duration is the span in hours from EndDate to DatumBis; for example, EndDate 09:00 and
        ' DatumBis 11:30 give 2.5. Without a readable DatumBis, the due-date expression supplies
        ' both values, so Duration comes out as 0.
        Dim dueDate As Date?

        If alarmDefinition.Table.Fields.IsItem("DatumBis") AndAlso alarmDefinition.Table.Fields.Item("DatumBis").CanRead Then
            dueDate = GetValueAsNullableDate(CDate(alarmDefinition.Table.Fields.Item("DatumBis").Value))
        Else
            dueDate = GetValueAsNullableDate( _
                CDate( _
                    _database.Parser.CreateRequest(alarmDefinition.DueDateExp).Evaluate()))
        End If

        If dueDate.HasValue And result.EndDate.HasValue Then result.Duration = (dueDate.Value - result.EndDate.Value). _
        TotalHours

        If alarmDefinition.Table.Fields.IsItem("AngelegtAm") AndAlso alarmDefinition.Table.Fields.Item("AngelegtAm").CanRead Then
            result.StartDate = GetValueAsNullableDate(CDate(alarmDefinition.Table.Fields.Item("AngelegtAm").Value))
        End If

        Dim status As String = String.Empty

        If alarmDefinition.Table.Fields.IsItem("Status") AndAlso alarmDefinition.Table.Fields.Item("Status").CanRead Then
            status = alarmDefinition.Table.Fields.Item("Status").Value.ToString()
        End If

        ' An empty status becomes Unclassified only while the alarm is not complete; a complete
        ' alarm with no status keeps the empty string. ReadAlarms instead maps every empty status
        ' to Unclassified.
        result.Status = IIf(String.IsNullOrEmpty(status) And result.DoneInPercent <> 100, Model.Status.Unclassified.ToString(), status)

        If alarmDefinition.IsDescriptionEnabled Then
            result.Description = alarmDefinition.Table.Fields.Item(alarmDefinition.DescriptionField).Value.ToString()
        End If

        ' Copies the editable field name for each enabled capability, so WriteAlarmValues knows
        ' which column each property is written to.
        result = GetAlarmPropertiesFields(result, alarmDefinition)

        result.PriorityPersistVarName = alarmDefinition.ImportancePersistVarName
        result.StatusPersistVarName = alarmDefinition.StatusPersistVarName

        ' IsDelegated means the current user created the alarm and a different, non-empty user is
        ' responsible, with names compared lower-cased. For example, creator A, current user A and
        ' responsible B give True, while responsible A gives False.
        Dim currentUserName As String = _database.Users.CurrentUser.Name.ToLower()
        result.IsDelegated = Not result.CreatedBy Is Nothing AndAlso _
            (Not String.IsNullOrEmpty(result.CreatedBy.Name) And result.CreatedBy.Name.ToLower() = currentUserName _
            And Not String.IsNullOrEmpty(result.Responsible.Name) And result.Responsible.Name.ToLower() <> currentUserName)

        ' The Id comes from the index name followed by the record Oid, the same inputs ReadAlarms
        ' uses, so this alarm and the one from a list query share an Id when the Oid strings
        ' match. The dirty flag is cleared last so that the freshly loaded alarm starts unchanged.
        SetAlarmId(result, alarmDefinition.Index.Name + recordOid)
        ResetDirtyFlag(result)

        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing condition. While Tools.TransactingDbSession reports a session
    ''' with an open transaction, it refuses to read and throws OpenTransactionException with that
    ''' session's user name. Otherwise it fetches only the rows matching the condition, using the
    ''' table's current index, and converts them with ReadAlarms.
    ''' </summary>
    Private Function GetFromTable(alarmDef As AlarmDefinition, prqCondition As ParserRequest) As IList(Of IAlarm)
        If _logger.IsDebugEnabled Then _logger.DebugFormat("Getting alarms from table {0}", alarmDef.Table.Name)
        If prqCondition Is Nothing Then
            If _logger.IsInfoEnabled Then _logger.InfoFormat("prqCondition for table {0} is null, returning null.", alarmDef.Table.Name)
            Return Nothing
        End If

        Dim f() As Object = GetFieldsArray(alarmDef).ToArray()
        Dim rawValues As Object(,)
        Dim transactingSession As Session = Tools.TransactingDbSession(_database)

        If Not transactingSession Is Nothing Then
            Throw New OpenTransactionException(transactingSession.User.Name)
        End If

        If _logger.IsDebugEnabled Then _logger.Debug("Start GetValues")

        rawValues = alarmDef.Table.GetValues(f, , OrgDbGetValuesEnum.orgGetAll + OrgDbGetValuesEnum.orgGetLowTo + _
                                               OrgDbGetValuesEnum.orgGetMandatoryIfAny + _
                                               OrgDbGetValuesEnum.orgGetUseCurrentIndex, prqCondition)

        If _logger.IsDebugEnabled Then _logger.Debug("End GetValues")

        Return ReadAlarms(rawValues, UBound(rawValues, 2), alarmDef)
    End Function

    ''' <summary>
    ''' Scans every readable table for properties whose name starts with "alarm" in any letter case
    ''' and whose value is non-empty; each such property yields at most one definition. Errors from
    ''' GetAlarmDefinition are collected in _repositoryCreationExceptions and only that property is
    ''' skipped, so loading continues with the rest. Definitions rejected as disabled or invalid
    ''' come back as Nothing and are left out.
    ''' </summary>
    Private Function AlarmDefinitions() As List(Of AlarmDefinition)
        Dim result As New List(Of [AlarmDefinition])

        For Each table As Interop.DbServer.Table In _database.Tables
            If table.CanRead Then
                For Each p As Interop.DbServer.Property In table.Properties
                    If Left(p.Name.ToLower, 5) = "alarm" AndAlso Not String.IsNullOrEmpty(p.Value) Then


                        Dim alarmDefinition As AlarmDefinition = Nothing


                        Try
                            alarmDefinition = GetAlarmDefinition(table, p.Name)

                            ' When a client application is present, the same table from the
                            ' application's database is wrapped in TableWithEvents, so its changes
                            ' are forwarded as RefreshAlarms until RemoveHandlers detaches them.
                            If Not alarmDefinition Is Nothing And Not _data Is Nothing Then
                                Dim tableWithEvents As New TableWithEvents(_data.Database.Tables(table.Name))
                                AddHandler tableWithEvents.TableChanged, AddressOf OnAlarmTableChanged
                                alarmDefinition.TableWithEvents = tableWithEvents
                            End If
                        Catch ex As Exception
                            _repositoryCreationExceptions.Add(ex)
                            alarmDefinition = Nothing
                        End Try

                        If Not alarmDefinition Is Nothing Then
                            result.Add(alarmDefinition)
                        End If
                    End If
                Next
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Re-raises table change notifications with this repository as sender; WriteAlarmValues also
    ''' calls it directly after writing the support request table.
    ''' </summary>
    Private Sub OnAlarmTableChanged(sender As Object, e As AlarmTableChangedEventArgs)
        RaiseEvent RefreshAlarms(Me, e)
    End Sub

    ''' <summary>
    ''' Asks the parser to check each of the four AlarmKey arguments. The definition is accepted
    ''' only when CheckExpression returns a negative value for all four, and any parser exception
    ''' counts as not evaluable.
    ''' </summary>
    Private Function AlarmKeyArgumentsEvaluable(alarmDefinition As AlarmDefinition) As Boolean
        Try
            If _database.Parser.CheckExpression(alarmDefinition.ResponsibleExp) < 0 AndAlso
                _database.Parser.CheckExpression(alarmDefinition.CompleteExp) < 0 AndAlso
                _database.Parser.CheckExpression(alarmDefinition.DueDateExp) < 0 AndAlso
                _database.Parser.CheckExpression(alarmDefinition.PreAlarmExp) < 0 Then

                Return True
            End If

            Return False
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Accepts only text of the form AlarmKey(...) and splits the inner text at commas outside
    ''' string literals and nested parentheses. A comma is appended first so the last argument is
    ''' flushed by the same rule. Example: AlarmKey(T-&gt;A, IIf(x, 1, 2), "a,b", 5) yields T-&gt;A,
    ''' IIf(x, 1, 2), "a,b" and 5, which is four parameters and returns True. Three or five
    ''' arguments return False, with outParameters still holding them.
    ''' </summary>
    Private Function IsAlarmKeyExpression(expression As String, ByRef outParameters As List(Of String)) As Boolean
        Const regex = "^AlarmKey\((.*)\)$"
        Dim countBracket = 0
        Dim inString = False
        Dim ch As Char = String.Empty
        Dim _start = 0

        Dim match As Match = New Regex(regex).Match(expression)
        If Not match.Success Then Return False

        outParameters = New List(Of String)
        expression = match.Groups(1).Value + ","

        For i = 0 To expression.Length - 1
            ch = expression(i)
            Select Case ch
                ' Plus and asterisk need no handling and are kept as part of the current argument.
                Case "+", "*" ' Over calculation
                Case """"
                    ' Inside a string, a doubled quote is an escaped quote and is skipped as a
                    ' pair. Because of the appended trailing comma, a quote is never the last
                    ' character, so i + 1 stays in range.
                    If inString And expression(i + 1) = """"c Then
                        i += 1 ' skip "" in string
                    Else
                        inString = Not inString
                    End If
                Case "("
                    If Not inString Then countBracket += 1
                Case ")"
                    If Not inString Then countBracket -= 1
                Case ","
                    If Not inString And countBracket = 0 Then
                        outParameters.Add(expression.Substring(_start, i - _start).Trim)
                        _start = i + 1
                    End If
            End Select
        Next

        Return outParameters.Count = 4
    End Function

    ''' <summary>
    ''' The alarm property value is tab-separated: element 0 names the table index, whose parser
    ''' expression must be an AlarmKey call, and element 1 is the message expression. Nothing is
    ''' returned without error when the value is empty, when an OSTM_Use property for it exists and
    ''' is False (for Alarm1 that is OSTM_UseAlarm1), when the index expression is empty apart from
    ''' quotes, or when the SQL check fails. Parsing and evaluation failures throw
    ''' AlarmDefinitionCreationException.
    ''' </summary>
    Private Function GetAlarmDefinition(table As Interop.DbServer.Table, alarmPropertyName As String) As AlarmDefinition
        Dim value As String = table.Properties.Item(alarmPropertyName).Value

        If String.IsNullOrEmpty(value) _
            Or (table.Properties.IsItem("OSTM_Use" + alarmPropertyName) _
                AndAlso table.Properties.Item("OSTM_Use" + alarmPropertyName).Value = False) Then
            Return Nothing
        End If

        Try


            Dim alarmDefinition As New AlarmDefinition
            Dim alarmKeyArguments As New List(Of String)

            Dim splitValue = Split(value, vbTab)
            alarmDefinition.Table = table
            alarmDefinition.Index = table.Indexes.Item(splitValue(0))

            alarmDefinition.MessageExp = splitValue(1)

            Dim alarmKeyExpression As String = alarmDefinition.Index.ParserRequest.Expression.ToString()


            ' Because quotes are stripped before the test, an index expression made only of quote
            ' characters, such as an empty string literal, means "no alarm" rather than an error.
            If String.IsNullOrEmpty(alarmKeyExpression.Replace("""", String.Empty)) Then
                Return Nothing
            End If

            If Not IsAlarmKeyExpression(alarmKeyExpression, alarmKeyArguments) Then
                _logger.WarnFormat("cannot extract alarm key arguments in table: {0}; alarm property value: {1}; index expression: {2}", table.Name, value, alarmKeyExpression)
                Throw New AlarmDefinitionCreationException(table.Name, value, "cannot extract AlarmKey() arguments: " + alarmKeyExpression)
            End If

            ' The AlarmKey arguments are positional: responsible user, completion flag, due date
            ' and pre-alarm minutes, in that order.
            alarmDefinition.ResponsibleExp = alarmKeyArguments(0)
            alarmDefinition.CompleteExp = alarmKeyArguments(1)
            alarmDefinition.DueDateExp = alarmKeyArguments(2)
            alarmDefinition.PreAlarmExp = alarmKeyArguments(3)

            If Not AlarmKeyArgumentsEvaluable(alarmDefinition) Then
                _logger.WarnFormat("cannot evaluate alarm key arguments in table: {0}; alarm property value: {1}; alarm key arguments: {2}", table.Name, value, alarmKeyExpression)
                Throw New AlarmDefinitionCreationException(table.Name, value, "cannot evaluate alarm key arguments: " + alarmKeyExpression)
            End If

            Dim fieldName As String = ""

            ' Each capability is enabled only when its expression maps to a writable field of this
            ' table. fieldName is reused as the ByRef output of every check, and it is stored only
            ' right after a successful one.
            If PropertyIsEditable(alarmDefinition.ResponsibleExp, table, fieldName) Then
                alarmDefinition.IsResponsibleUserEnabled = True
                alarmDefinition.CanUserDelegate = True
                alarmDefinition.ResponsibleUserField = fieldName
            End If

            If table.Fields.IsItem("Typ") AndAlso table.Fields.Item("Typ").CanWrite Then
                alarmDefinition.IsCategoryEnabled = True
                alarmDefinition.CategoryField = "Typ"
            End If

            If PropertyIsEditable(alarmDefinition.DueDateExp, table, fieldName) Then
                alarmDefinition.IsEndDateEnabled = True
                alarmDefinition.EndDateField = fieldName
            End If

            ' Importance and status also need a lookup list on their field; the list's Name is
            ' kept as the persist variable name that alarms carry.
            If table.Fields.IsItem("Prioritaet") AndAlso table.Fields.Item("Prioritaet").CanWrite _
               AndAlso Not table.Fields.Item("Prioritaet").LookupValues Is Nothing Then

                alarmDefinition.IsImportanceEnabled = True
                alarmDefinition.ImportanceField = "Prioritaet"
                alarmDefinition.ImportancePersistVarName = table.Fields.Item("Prioritaet").LookupValues.Name
            End If


            If table.Fields.IsItem("Status") AndAlso table.Fields.Item("Status").CanWrite _
            AndAlso Not table.Fields.Item("Status").LookupValues Is Nothing Then

                alarmDefinition.IsStatusEnabled = True
                alarmDefinition.StatusField = "Status"
                alarmDefinition.StatusPersistVarName = table.Fields.Item("Status").LookupValues.Name
            End If

            If PropertyIsEditable(alarmDefinition.CompleteExp, table, fieldName) Then
                alarmDefinition.IsCompleteEnabled = True
                alarmDefinition.CompleteField = fieldName
            End If

            ' This table gets the completion capability even without an editable completion field.
            ' WriteAlarmValues then never writes its completion field and instead sets its done
            ' fields itself.
            If table.Name.ToLower() = "osspm_supportanfragen" AndAlso Not alarmDefinition.IsCompleteEnabled Then
                alarmDefinition.IsCompleteEnabled = True
            End If

            If PreAlarmIsEditable(alarmDefinition.PreAlarmExp, table, fieldName) Then
                alarmDefinition.IsRemindDateEnabled = True
                alarmDefinition.PreAlarmField = fieldName
            End If

            If HasDescriptionField(table, fieldName) Then
                alarmDefinition.IsDescriptionEnabled = True
                alarmDefinition.DescriptionField = fieldName
            End If

            If PropertyIsEditable(TableItemExpressionPrq(table).Expression, table, fieldName) Then
                alarmDefinition.IsSubjectEnabled = True
                alarmDefinition.SubjectField = fieldName
            End If

            If table.Fields.IsItem("DatumBis") AndAlso table.Fields.Item("DatumBis").CanWrite Then
                alarmDefinition.IsDurationEnabled = True
                alarmDefinition.DurationField = "DatumBis"
            End If

            ' CanUserUpdate is set when at least one of the ten editable capabilities is enabled.
            If alarmDefinition.IsCategoryEnabled _
            Or alarmDefinition.IsEndDateEnabled _
            Or alarmDefinition.IsImportanceEnabled _
            Or alarmDefinition.IsCompleteEnabled _
            Or alarmDefinition.IsRemindDateEnabled _
            Or alarmDefinition.IsDescriptionEnabled _
            Or alarmDefinition.IsSubjectEnabled _
            Or alarmDefinition.IsResponsibleUserEnabled _
            Or alarmDefinition.IsDurationEnabled _
            Or alarmDefinition.IsStatusEnabled Then

                alarmDefinition.CanUserUpdate = True
            End If

            If Not _dbRecordLinkService Is Nothing Then
                alarmDefinition.IsRecordLinkEnabled = _dbRecordLinkService.CanShow(table.Name)
            Else
                alarmDefinition.IsRecordLinkEnabled = False
            End If

            ' A definition whose expressions cannot be turned into SQL is not returned. It is
            ' recorded in _invalidAlarms with the first failing expression, so the caller gets
            ' Nothing, just as for a disabled property.
            Dim invalidReason As InvalidAlarm.InvalidExpressionEnum = _
                    IsAlarmDefinitionSqlValid(alarmDefinition)

            If invalidReason = InvalidAlarm.InvalidExpressionEnum.Valid Then
                Return alarmDefinition
            Else
                Dim invalidAlarm As New InvalidAlarm(table.Name, alarmPropertyName, _
                                                     alarmDefinition.MessageExp, alarmDefinition.ResponsibleExp, _
                                                     alarmDefinition.CompleteExp, alarmDefinition.DueDateExp, _
                                                     alarmDefinition.PreAlarmExp)

                invalidAlarm.InvalidExpression = invalidReason

                _invalidAlarms.Add(invalidAlarm)

                Return Nothing
            End If

        Catch ex As AlarmDefinitionCreationException
            ' AlarmDefinitionCreationException passes through unchanged. Any other failure, such
            ' as a value without the tab-separated message part, is logged and wrapped together
            ' with the table name and property value.
            Throw

        Catch ex As Exception
            _logger.Error("Exception at creating alarm definition", ex)
            Throw New AlarmDefinitionCreationException(table.Name, value, "", ex)

        End Try
    End Function

    ''' <summary>
    ''' Checks if all <see cref="AlarmDefinition"></see> expressions are valid SQL expressions.
    ''' The check is necessary because <see cref="AlarmDefinition"></see> is filling parser request with different prqs.
    ''' if AlarmDef created with valid AlarmProperty, but <c>alarmExpression</c> contain invalid database field reference (renamed or different column name), exception will be thrown.
    ''' </summary>
    ''' <param name="alarmDefinition">AlarmDefinition for validation</param>
    ''' <returns>The first invalid expression; <c>Valid</c> if all expressions are valid.</returns>
    Private Function IsAlarmDefinitionSqlValid(alarmDefinition As AlarmDefinition) As InvalidAlarm.InvalidExpressionEnum

        ' Expressions are checked in a fixed order, message first and pre-alarm last, and only the
        ' first failure is reported.
        If Not IsSqlExpression(alarmDefinition.MessageExp) Then
            Return InvalidAlarm.InvalidExpressionEnum.MessageExp
        ElseIf Not IsSqlExpression(alarmDefinition.ResponsibleExp) Then
            Return InvalidAlarm.InvalidExpressionEnum.ResponsibleExp
        ElseIf Not IsSqlExpression(alarmDefinition.CompleteExp) Then
            Return InvalidAlarm.InvalidExpressionEnum.CompleteExp
        ElseIf Not IsSqlExpression(alarmDefinition.DueDateExp) Then
            Return InvalidAlarm.InvalidExpressionEnum.DueDateExp
        ElseIf Not IsSqlExpression(alarmDefinition.PreAlarmExp) Then
            Return InvalidAlarm.InvalidExpressionEnum.PreAlarmExp
        Else
            Return InvalidAlarm.InvalidExpressionEnum.Valid
        End If

    End Function


    ''' <summary>
    ''' Checks if expression is valid SQL expression.
    ''' </summary>
    ''' <param name="expr">Expression.</param>
    ''' <returns><c>true</c> if the expression is valid; otherwise, <c>false</c>.</returns>
    Private Function IsSqlExpression(expr As String) As Boolean
        ' Only whether SqlExpression succeeds matters; its result is discarded, and any exception
        ' means the expression cannot be turned into SQL.
        Try
            Dim sqlExpression = _database.Parser.CreateRequest(expr).SqlExpression()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' alarmArray is indexed as (column, record), with columns in PositionsInFieldsArray order, and
    ''' alarmCount is the inclusive last record index; for example, five records arrive as 4 and the
    ''' loop runs from 0 to 4. Each alarm gets the definition's capability flags, converted column
    ''' values, editable field names, a deterministic Id and a cleared dirty flag. A conversion
    ''' error in any record is logged and aborts the whole batch.
    ''' </summary>
    Private Function ReadAlarms(alarmArray As Object(,), alarmCount As Integer, alarmDef As AlarmDefinition) As List(Of IAlarm)
        If _logger.IsDebugEnabled Then _logger.Debug("Reading alarms...)")

        Try
            Dim alarms As New List(Of IAlarm)

            For i As Integer = 0 To alarmCount
                Dim alarm As New Alarm(alarmDef.CanUserUpdate, alarmDef.CanUserDelegate,
                                alarmDef.IsResponsibleUserEnabled, alarmDef.IsCategoryEnabled,
                                alarmDef.IsEndDateEnabled, alarmDef.IsRemindDateEnabled,
                                alarmDef.IsDescriptionEnabled, alarmDef.IsSubjectEnabled,
                                alarmDef.IsCompleteEnabled, alarmDef.IsImportanceEnabled,
                                alarmDef.IsDurationEnabled, alarmDef.IsStatusEnabled,
                                alarmDef.IsRecordLinkEnabled,
                                GetValueAsNullableDate(CDate(alarmArray(16, i))))

                alarm.CreatedBy = GetUserByNameOrEmptyUser(CStr(alarmArray(0, i)))
                alarm.Category = CStr(alarmArray(1, i))

                ' The date columns are taken only when the value really is a Date, so the
                ' empty-string column inserted for a missing AngelegtAm leaves StartDate unset.
                If TypeOf (alarmArray(2, i)) Is Date Then
                    alarm.EndDate = GetValueAsNullableDate(CDate(alarmArray(2, i)))
                End If

                alarm.Importance = CStr(alarmArray(3, i))
                alarm.Responsible = GetUserByNameOrEmptyUser(CStr(alarmArray(4, i)))
                alarm.DoneInPercent = PercentConverter(CBool(alarmArray(5, i)))
                alarm.PreAlarm = CInt(alarmArray(6, i))
                alarm.Subject = CStr(alarmArray(8, i)).Trim()

                ' Columns 7 and 9 to 11 hold the message, record Oid, table name and display name,
                ' the last three added by GetFieldsArray as constant expressions, so every alarm
                ' can link back to its record from its own record data alone.
                Dim wufRecordMessage As String = CStr(alarmArray(7, i))
                Dim wufRecordOid As String = CStr(alarmArray(9, i))
                Dim wufTableName As String = CStr(alarmArray(10, i))
                Dim wufTablePanelText As String = CStr(alarmArray(11, i))

                alarm.LinkedRecord = New RecordLink(wufRecordOid, wufTableName, wufRecordMessage, wufTablePanelText)

                'DatumBis
                If TypeOf (alarmArray(12, i)) Is Date Then
                    Dim dueDate As Date? = GetValueAsNullableDate(CDate(alarmArray(12, i)))

                    If dueDate.HasValue And alarm.EndDate.HasValue Then alarm.Duration = (dueDate.Value - alarm.EndDate.Value).TotalHours
                End If

                'start date
                If TypeOf (alarmArray(13, i)) Is Date Then
                    alarm.StartDate = GetValueAsNullableDate(CDate(alarmArray(13, i)))
                End If


                Dim status As String = CStr(alarmArray(14, i))
                alarm.Status = IIf(String.IsNullOrEmpty(status), Model.Status.Unclassified.ToString(), status)

                alarm.Description = CStr(alarmArray(15, i))

                alarm = GetAlarmPropertiesFields(alarm, alarmDef)

                alarm.PriorityPersistVarName = alarmDef.ImportancePersistVarName
                alarm.StatusPersistVarName = alarmDef.StatusPersistVarName


                Dim currentUserName As String = _database.Users.CurrentUser.Name.ToLower()
                ' Same delegation rule as in GetAlarm: the creator is the current user, compared
                ' lower-cased, and a different, non-empty user is responsible.
                alarm.IsDelegated = Not String.IsNullOrEmpty(alarm.CreatedBy.Name) And _
                    alarm.CreatedBy.Name.ToLower() = currentUserName _
                    And Not String.IsNullOrEmpty(alarm.Responsible.Name) And
                        alarm.Responsible.Name.ToLower() <> currentUserName

                ' Same Id inputs as GetAlarm: index name followed by record Oid.
                SetAlarmId(alarm, alarmDef.Index.Name + wufRecordOid)
                ResetDirtyFlag(alarm)

                alarms.Add(alarm)
            Next

            Return alarms
        Catch ex As Exception
            _logger.Error("Exception at reading alarms", ex)
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Copies the definition's field name for each enabled capability onto the alarm and returns
    ''' it; the field names of disabled capabilities stay unset.
    ''' </summary>
    Private Function GetAlarmPropertiesFields(alarm As Alarm, alarmDef As AlarmDefinition) As Alarm
        With alarmDef
            If .IsResponsibleUserEnabled Then alarm.ResponsibleUserField = .ResponsibleUserField
            If .IsCategoryEnabled Then alarm.CategoryField = .CategoryField
            If .IsEndDateEnabled Then alarm.EndDateField = .EndDateField
            If .IsRemindDateEnabled Then alarm.PreAlarmField = .PreAlarmField
            If .IsDescriptionEnabled Then alarm.DescriptionField = .DescriptionField
            If .IsSubjectEnabled Then alarm.SubjectField = .SubjectField
            If .IsStatusEnabled Then alarm.StatusField = .StatusField
            If .IsCompleteEnabled Then alarm.CompleteField = .CompleteField
            If .IsImportanceEnabled Then alarm.ImportanceField = .ImportanceField
            If .IsDurationEnabled Then alarm.DurationField = .DurationField
        End With

        Return alarm
    End Function

    ''' <summary>
    ''' Expects the table named by LinkedRecord to be positioned on the alarm's record, as Update
    ''' ensures, and assigns only the fields whose capability flag is set. All values are assigned
    ''' and then saved with one Table.Write, after which the client view is refreshed. A write
    ''' rejected with ORGDB_E_ILLEGALFIELDVALUE becomes a FieldContentDoesNotMatchConditionException
    ''' carrying the field's save-check message.
    ''' </summary>
    Private Sub WriteAlarmValues(alarm As Alarm)
        If _logger.IsDebugEnabled Then _logger.Debug("Writing alarm values...")


        Dim wufAlarmTable As Interop.DbServer.Table

        Try
            With alarm
                wufAlarmTable = _database.Tables(alarm.LinkedRecord.TableName)

                If .IsResponsibleUserEnabled Then wufAlarmTable.Fields.Item(.ResponsibleUserField).Value = .Responsible.Name
                If .IsCategoryEnabled Then wufAlarmTable.Fields.Item(.CategoryField).Value = .Category
                ' End date and reminder are written only when they have values, so clearing them
                ' on the alarm leaves the stored values untouched.
                If .IsEndDateEnabled AndAlso .EndDate.HasValue Then wufAlarmTable.Fields.Item(.EndDateField).Value = .EndDate.Value
                ' The pre-alarm field receives the value RemindDateConverter computes from end
                ' date and reminder time; it is left alone when there is no end date to measure
                ' from.
                If .IsRemindDateEnabled AndAlso .RemindTime.HasValue Then
                    If .EndDate.HasValue Then wufAlarmTable.Fields.Item(.PreAlarmField).Value =
                        RemindDateConverter(.EndDate.Value, .RemindTime.Value)
                End If
                If .IsDescriptionEnabled Then wufAlarmTable.Fields.Item(.DescriptionField).Value = .Description
                If .IsSubjectEnabled Then wufAlarmTable.Fields.Item(.SubjectField).Value = .Subject
                If .IsStatusEnabled Then wufAlarmTable.Fields.Item(.StatusField).Value = .Status
                ' The support request table never has its completion field written here; its
                ' completion is handled further down.
                If .IsCompleteEnabled AndAlso wufAlarmTable.Name.ToLower() <> "osspm_supportanfragen" Then
                    wufAlarmTable.Fields.Item(.CompleteField).Value = PercentConverter(.DoneInPercent)
                End If
                If .IsImportanceEnabled Then wufAlarmTable.Fields.Item(.ImportanceField).Value = .Importance
                ' Duration is stored as an end time, EndDate plus Duration hours; for example,
                ' EndDate 09:00 and Duration 2.5 give 11:30. The write is skipped when the field's
                ' current text equals the OLE zero date, the value GetValueAsNullableDate treats
                ' as no date.
                If .IsDurationEnabled AndAlso .EndDate.HasValue _
                AndAlso wufAlarmTable.Fields.Item(.DurationField).Value.ToString() <> "30.12.1899 00:00:00" Then
                    wufAlarmTable.Fields.Item(.DurationField).Value = .EndDate.Value.AddHours(.Duration)
                End If

                ' For this table, a status equal to the last entry of the OSSPM_lt_Anfragestatus
                ' persist variable, or 100 percent done, stamps the completion time and current
                ' user and forces the status to that last entry.
                If wufAlarmTable.Name.ToLower() = "osspm_supportanfragen" Then
                    Dim statusVar As String() = CType(_database.Parser.PersistVars.Item("OSSPM_lt_Anfragestatus").Value, String())
                    If .Status = statusVar(statusVar.GetUpperBound(0)) Or .DoneInPercent = 100 Then
                        With wufAlarmTable
                            .Fields.Item("ErledigtAm").Value = Date.Now
                            .Fields.Item("ErledigtVon").Value = _database.Users.CurrentUser.Name
                            .Fields.Item("Status").Value = statusVar(statusVar.GetUpperBound(0))

                        End With
                    End If
                End If
            End With

        Catch ex As Exception
            _logger.Error("Exception at setting alarm values", ex)
            Throw
        End Try


        Try
            wufAlarmTable.Write()

            ' When the client shows this table in its active workspace, a zero-length Skip is
            ' issued on the client table if it sits on the same record; otherwise the whole
            ' application is refreshed.
            If Not _data Is Nothing AndAlso IsTableVisible(wufAlarmTable.Name) Then
                If wufAlarmTable.RecordOid = _data.Database.Tables(wufAlarmTable.Name).RecordOid Then
                    _data.Database.Tables(wufAlarmTable.Name).Skip(0)
                Else
                    _data.Refresh()
                End If
            End If

            'Edit (write) von Supportanfragen Table wird der RefreshAlarm Event nicht ausgelöst
            If wufAlarmTable.Name.ToLower() = "osspm_supportanfragen" Then
                OnAlarmTableChanged(Me, New AlarmTableChangedEventArgs(wufAlarmTable.Name))
            End If
        Catch ex As COMException
            ' Only an illegal field value gets a specific exception, built from the rejected
            ' field's name and evaluated save-check message. An exception thrown inside a Catch
            ' block is not caught by the sibling Catch below, so it is logged once. Other COM
            ' errors are logged and rethrown as they are.
            If ex.ErrorCode = OrgDbErrorEnum.ORGDB_E_ILLEGALFIELDVALUE Then
                Dim txtMsg As String = String.Empty
                If Not wufAlarmTable.LastSaveErrorField.SaveCheckErrorMessagePrq Is Nothing Then
                    txtMsg = CStr(wufAlarmTable.LastSaveErrorField.SaveCheckErrorMessagePrq.Evaluate())
                End If
                _logger.ErrorFormat("COM Exception ORGDB_E_ILLEGALFIELDVALUE at writing alarm values. Field name: {0}, message: {1}", wufAlarmTable.LastSaveErrorField.Name, txtMsg)
                Throw New FieldContentDoesNotMatchConditionException(wufAlarmTable.LastSaveErrorField.Name, txtMsg + vbNewLine + vbNewLine + String.Format(My.Resources.Strings.ErrIllegalFieldValue, wufAlarmTable.LastSaveErrorField.Name))
            Else
                _logger.Error("COM Exception at writing alarm values", ex)
            End If
            Throw
        Catch ex As Exception
            _logger.Error("Exception at writing alarm values", ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Caches the workspace search result per table name in two lists, so TableVisible runs at most
    ''' once per name until OnWorkspaceChanged discards the caches. Needs _data, which
    ''' WriteAlarmValues checks before calling.
    ''' </summary>
    Private Function IsTableVisible(tableName As String) As Boolean
        If _visibleTableList Is Nothing Then _visibleTableList = New List(Of String)
        If _unvisibleTableList Is Nothing Then _unvisibleTableList = New List(Of String)

        If _visibleTableList.Contains(tableName) Then
            Return True
        ElseIf _unvisibleTableList.Contains(tableName) Then
            Return False
        ElseIf TableVisible(tableName, _data.Workspaces.ActiveWorkspace) Then
            _visibleTableList.Add(tableName)
            Return True
        Else
            _unvisibleTableList.Add(tableName)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Walks the workspace's columns and frames depth-first. A table frame matches when its layout
    ''' shows the named table, and a nested workspace frame is searched recursively by passing the
    ''' frame itself as the workspace, which relies on late binding through the Object parameter.
    ''' </summary>
    Private Function TableVisible(tableName As String, workspace As Object) As Object
        For Each _column As WorkspaceColumn In workspace.Columns
            For Each _frame As WorkspaceFrame In _column.Frames
                If _frame.Type = OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameTypeTable Then
                    If Not _frame.TableLayout.Table Is Nothing AndAlso _frame.TableLayout.Table.Name = tableName Then
                        Return True
                    End If
                ElseIf _frame.Type = OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameTypeWorkspace Then
                    If TableVisible(tableName, _frame) Then
                        Return True
                    End If
                End If
            Next
        Next

        Return False
    End Function

    ''' <summary>
    ''' Makes IsTableVisible search the active workspace again on its next call, because both caches
    ''' are recreated empty.
    ''' </summary>
    Private Sub OnWorkspaceChanged()
        _visibleTableList = Nothing
        _unvisibleTableList = Nothing
    End Sub


    ''' <summary>
    ''' Builds a parser expression text and returns its ParserRequest, or Nothing when both the time
    ''' part and the user part are empty. The time part is either a reminder window or an
    ''' upcoming-days limit. The user part matches the responsible expression against the filter's
    ''' user or group and, for delegated tasks, AngelegtDurch. The time part is ANDed with the user
    ''' part, and the whole is limited to alarms whose completion expression is False.
    ''' </summary>
    Private Function PrqConditionFromFilter(alarmDefinition As AlarmDefinition, filter As Filter) As Object
        If _logger.IsDebugEnabled Then _logger.Debug("Creating parser request from filter settings...")
        If filter Is Nothing Then Return Nothing

        Dim condition As String = ""
        Dim conditionUser As String = ""

        Dim wufAlarmTable = alarmDefinition.Table
        Dim nowTime As Date = Date.Now()

        Try
            If filter.ShowRemindTasksOnly Then

                ' With a MinutesToTime custom function, the window is computed through it, looking
                ' back by the filter's ReminderCheckPeriod but at least 3 minutes. Example: a
                ' period of 10 at 12:00:00 selects alarms whose due date minus pre-alarm minutes
                ' is after 11:50:00 and not after 12:00:00.
                If _database.Parser.CustomFunctions.IsItem("MinutesToTime") Then
                    Dim reminderCheckPeriod As Integer = 3

                    If filter.ReminderCheckPeriod > reminderCheckPeriod Then
                        reminderCheckPeriod = filter.ReminderCheckPeriod
                    End If

                    Dim nowTimeMinus As Date = nowTime.AddMinutes(-reminderCheckPeriod)
                    ' The current time is embedded as a DateTimeSerial call with second precision,
                    ' so the parser compares against one fixed moment.
                    Dim strNowTime As String = "DateTimeSerial(" & nowTime.Year & "," & nowTime.Month & "," & nowTime.Day & "," _
                    & nowTime.Hour & "," & nowTime.Minute & "," & nowTime.Second & ")"
                    Dim strNowMinusX As String = "DateTimeSerial(" & nowTimeMinus.Year & "," & nowTimeMinus.Month & "," & nowTimeMinus.Day & "," _
                    & nowTimeMinus.Hour & "," & nowTimeMinus.Minute & "," & nowTimeMinus.Second & ")"

                    condition = "(DoubleToDate((" & alarmDefinition.DueDateExp & ") - MinutesToTime(" _
                    & alarmDefinition.PreAlarmExp & "))) <= " & strNowTime _
                    & " And (DoubleToDate((" & alarmDefinition.DueDateExp & ") - MinutesToTime(" _
                    & alarmDefinition.PreAlarmExp & "))) > (" & strNowMinusX & ")"
                Else

                    ' Without MinutesToTime, the arithmetic is done in day fractions with 0.00069
                    ' used as one minute. The default window 0.00208 is three such minutes, and a
                    ' period of 10 gives 0.0069, formatted with the invariant culture as 0.00690
                    ' so the decimal separator is a dot.
                    Dim minutesMinus As Double = 0.00208
                    If filter.ReminderCheckPeriod > 3 Then minutesMinus = filter.ReminderCheckPeriod * 0.00069

                    Dim strNowTime As String = "DateTimeSerial(" & nowTime.Year & "," & nowTime.Month & "," & nowTime.Day & "," _
                    & nowTime.Hour & "," & nowTime.Minute & "," & nowTime.Second & ")"


                    'condition: DueDate - 1Min * PreAlarm <= Now AND DueDate - 1Min * PreAlarm > Now - 10Min; minusMinutes = 10Min
                    condition = "((" & alarmDefinition.DueDateExp & ") - 0.00069 * (" & alarmDefinition.PreAlarmExp & ")) <= " _
                    & strNowTime & " And ((" & alarmDefinition.DueDateExp & ") - 0.00069 * (" & alarmDefinition.PreAlarmExp _
                    & ")) > (" & strNowTime & " - " & minutesMinus.ToString("0.00000", CultureInfo.InvariantCulture) & ")"
                End If
            ElseIf filter.ShowUpcomingTasks <> 0 And (filter.ShowUserTasks Or filter.ShowDelegatedTasks) Then

                ' Upcoming tasks reach to 23:59:59 on the day ShowUpcomingTasks + 1 days from now;
                ' for example, a value of 2 sets the limit to the end of the day three days ahead.
                ' This branch applies only when user or delegated tasks are requested.
                Dim selectedDate As Date = nowTime.AddDays(filter.ShowUpcomingTasks + 1)
                condition = alarmDefinition.DueDateExp & " <= DateTimeSerial(" & selectedDate.Year & "," & selectedDate.Month & "," _
                & selectedDate.Day & ", 23, 59, 59)"

            End If

            If filter.ShowUserTasks Then

                ' A group with a non-empty name matches any of its members as responsible,
                ' compared lower-cased. Names are inserted as parser string literals with embedded
                ' quotes doubled, so a"b becomes "a""b". Without such a group, the single
                ' ShowForResponsibleUser is matched.
                If Not filter.ShowForResponsibleGroup Is Nothing _
                AndAlso filter.ShowForResponsibleGroup.Name <> "" Then

                    conditionUser = "("
                    For Each user As Model.User In filter.ShowForResponsibleGroup.Users
                        conditionUser = conditionUser & "LCase(" & alarmDefinition.ResponsibleExp & ") = LCase(""" & Replace(user.Name, """", """""") & """) Or "
                    Next

                    'remove last " Or "
                    conditionUser = If(conditionUser.Length > 1, conditionUser.Substring(0, conditionUser.Length - 4), "(False") & ")"
                Else
                    conditionUser = "LCase(" & alarmDefinition.ResponsibleExp & ") = LCase(""" & Replace(filter.ShowForResponsibleUser.Name, """", """""") & """)"
                End If
            End If

            ' Delegated tasks add an OR match on the table's AngelegtDurch field against the
            ' filter's user; tables without that field ignore this option.
            If filter.ShowDelegatedTasks AndAlso wufAlarmTable.Fields.IsItem("AngelegtDurch") Then
                conditionUser = IIf(conditionUser <> "", conditionUser & " Or ", "") _
                & "LCase(" & wufAlarmTable.Name & "->AngelegtDurch) = LCase(""" & Replace(filter.ShowForResponsibleUser.Name, """", """""") & """)"
            End If

            If Not String.IsNullOrEmpty(condition) Then conditionUser = condition + " And (" + conditionUser + ")"

            If Not String.IsNullOrEmpty(conditionUser) Then
                ' Every returned condition excludes completed alarms by requiring the completion
                ' expression to be False.
                conditionUser = "(" & alarmDefinition.CompleteExp & ") = False And (" & conditionUser & ")"
            Else
                If _logger.IsDebugEnabled Then _logger.Debug("Parser request: Nothing")
                Return Nothing
            End If

            If _logger.IsDebugEnabled Then _logger.Debug("Parser request: " & conditionUser)
            Return _database.Parser.CreateRequest(conditionUser)

        Catch ex As Exception
            _logger.Error("Exception at creating parser request from filter settings. Expression: " & conditionUser, ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Placement follows call order alone, so callers must add requests in PositionsInFieldsArray
    ''' order.
    ''' </summary>
    Private Sub AddRequestToList(requests As List(Of Object), r As Object, expectedPosition As PositionsInFieldsArray)
        requests.Add(r)
    End Sub


    ''' <summary>
    ''' Produces one entry per PositionsInFieldsArray member, mixing Field objects and
    ''' ParserRequests, in the column order GetValues returns. When an optional field is missing or
    ''' unreadable, a request for an empty string literal is inserted instead, so the column count
    ''' and positions stay fixed. DatumBis falls back to the due-date expression and ModifiziertAm
    ''' to Now().
    ''' </summary>
    Private Function GetFieldsArray(alarmDef As AlarmDefinition) As Object()
        If _logger.IsDebugEnabled Then _logger.Debug("Getting alarm table fields array...")

        With alarmDef.Table
            Try
                Dim requests As List(Of Object) = New List(Of Object)()

                ' insert at position AngelegtDurch
                If .Fields.IsItem("AngelegtDurch") AndAlso .Fields.Item("AngelegtDurch").CanRead Then
                    AddRequestToList(requests, .Fields.Item("AngelegtDurch"), PositionsInFieldsArray.AngelegtDurch)
                Else
                    AddRequestToList(requests, _database.Parser.CreateRequest("""""" _
                                                                              ), PositionsInFieldsArray.AngelegtDurch)
                End If


                ' insert at position Typ
                If .Fields.IsItem("Typ") AndAlso .Fields.Item("Typ").CanRead Then
                    AddRequestToList(requests, .Fields.Item("Typ"), PositionsInFieldsArray.Typ)
                Else
                    AddRequestToList(requests, _database.Parser.CreateRequest("""""" _
                        ), PositionsInFieldsArray.Typ)
                End If

                ' insert at position Datum
                AddRequestToList(requests, _database.Parser.CreateRequest(alarmDef.DueDateExp), PositionsInFieldsArray.Datum)

                ' insert at position Prioritaet
                If .Fields.IsItem("Prioritaet") AndAlso .Fields.Item("Prioritaet").CanRead Then
                    AddRequestToList(requests, .Fields.Item("Prioritaet"), PositionsInFieldsArray.Prioritaet)
                Else
                    AddRequestToList(requests, _database.Parser.CreateRequest(""""""), PositionsInFieldsArray.Prioritaet)
                End If

                ' insert at pos 4, always full expression in any case
                AddRequestToList(requests, _database.Parser.CreateRequest(alarmDef.ResponsibleExp), _
                    PositionsInFieldsArray.AlarmDefResponsibleExp)
                AddRequestToList(requests, _database.Parser.CreateRequest(alarmDef.CompleteExp), _
                    PositionsInFieldsArray.AlarmDefCompleteExp)
                AddRequestToList(requests, _database.Parser.CreateRequest(alarmDef.PreAlarmExp), _
                    PositionsInFieldsArray.AlarmDefPreAlarmExp)
                AddRequestToList(requests, _database.Parser.CreateRequest(alarmDef.MessageExp), _
                    PositionsInFieldsArray.AlarmDefMessageExp)
                AddRequestToList(requests, TableItemExpressionPrq(alarmDef.Table), _
                    PositionsInFieldsArray.TableItemExpressionPrq)

                ' insert at position RecordOid
                AddRequestToList(requests, _database.Parser.CreateRequest( _
                        "RecordOid(""" & .Name & """)"), PositionsInFieldsArray.RecordOid)

                ' insert at position TableName
                AddRequestToList(requests, _database.Parser.CreateRequest( _
                        """" & .Name & """"), PositionsInFieldsArray.TableName)

                ' insert at position TableDisplayName
                AddRequestToList(requests, _database.Parser.CreateRequest( _
                        """" & .DisplayName() & """"), PositionsInFieldsArray.TableDisplayName)

                'DatumBis, endzeit
                If .Fields.IsItem("DatumBis") AndAlso .Fields.Item("DatumBis").CanRead Then
                    AddRequestToList(requests, .Fields.Item("DatumBis"), PositionsInFieldsArray.DatumBis)
                Else
                    AddRequestToList(requests, _database.Parser.CreateRequest(alarmDef.DueDateExp),
                        PositionsInFieldsArray.DatumBis)
                End If

                'AngelegtAm, startzeit
                If .Fields.IsItem("AngelegtAm") AndAlso .Fields.Item("AngelegtAm").CanRead Then
                    AddRequestToList(requests, .Fields.Item("AngelegtAm"), PositionsInFieldsArray.AngelegtAm)
                Else
                    AddRequestToList(requests, _database.Parser.CreateRequest(""""""), PositionsInFieldsArray.AngelegtAm)
                End If

                'Status
                If .Fields.IsItem("Status") AndAlso .Fields.Item("Status").CanRead Then
                    AddRequestToList(requests, .Fields.Item("Status"), PositionsInFieldsArray.Status)
                Else
                    AddRequestToList(requests, _database.Parser.CreateRequest(""""""), PositionsInFieldsArray.Status)
                End If

                'Description
                If alarmDef.IsDescriptionEnabled Then
                    AddRequestToList(requests, .Fields.Item(alarmDef.DescriptionField), PositionsInFieldsArray.Description)
                Else
                    AddRequestToList(requests, _database.Parser.CreateRequest(""""""), PositionsInFieldsArray.Description)
                End If

                ' insert at position ModifiziertAm
                If .Fields.IsItem("ModifiziertAm") AndAlso .Fields.Item("ModifiziertAm").CanRead Then
                    AddRequestToList(requests, .Fields.Item("ModifiziertAm"), PositionsInFieldsArray.ModifiziertAm)
                Else
                    AddRequestToList(requests, _database.Parser.CreateRequest("Now()"), PositionsInFieldsArray.ModifiziertAm)
                End If

                Return requests.ToArray()
            Catch ex As Exception
                _logger.Error("Exception at getting alarm table fields array", ex)
                Throw
            End Try
        End With
    End Function

    ''' <summary>
    ''' Subject expression for a table: its ItemExpression property if present, else its first field
    ''' written as Table-&gt;Field, else an empty string literal. The parser is reached through
    ''' table.Parent.Parent, and any failure is wrapped in an ApplicationException.
    ''' </summary>
    Private Function TableItemExpressionPrq(table As Interop.DbServer.Table) As ParserRequest
        If _logger.IsDebugEnabled Then _logger.Debug("Entry TableItemExpressionPrq")
        Dim expressionString As String = """"""

        Try
            If table.Properties.IsItem("ItemExpression") Then
                expressionString = table.Properties.Item("ItemExpression").Value.ToString()
            ElseIf table.Fields.Count > 0 Then
                expressionString = table.Name & "->" & table.Fields(0).Name
            End If

            Return table.Parent.Parent.Parser.CreateRequest(expressionString)

        Catch ex As Exception
            _logger.Error("Create table property ItemExpression ParserRequest exception", ex)
            Throw New ApplicationException("Create table property ItemExpression ParserRequest exception", ex)
        End Try
    End Function

    ''' <summary>
    ''' True only when the trimmed expression is exactly one field reference, Table-&gt;Field, on
    ''' tbl itself, and that field is writable with no SaveValuePrq; fieldName then receives the
    ''' field name. Example: T-&gt;F with a writable F on T passes, while LCase(T-&gt;F) fails the
    ''' text comparison. An expression without "-&gt;" makes Left throw, and the Catch turns that
    ''' into False.
    ''' </summary>
    Private Function PropertyIsEditable(expression As String, tbl As Interop.DbServer.Table, ByRef fieldName As String) As [Boolean]
        Try
            expression = expression.Trim()

            Dim prq As ParserRequest = _database.Parser.CreateRequest(expression)

            If prq Is Nothing OrElse Not prq.OneField Then Return False

            Dim tableFromAlarmExpression = _database.Tables(Left(expression, expression.IndexOf("->")))

            If tableFromAlarmExpression.Name <> tbl.Name Then Return False

            Dim field = TryCast(prq.UsedFields(0), Interop.DbServer.Field)

            If tableFromAlarmExpression.Name & "->" & field.Name = expression _
                AndAlso field.CanWrite _
                AndAlso field.SaveValuePrq Is Nothing Then

                fieldName = field.Name
                Return True
            End If

            Return False

        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looser than PropertyIsEditable: any expression that uses exactly one field passes when that
    ''' field belongs to tbl, reached through the field's Parent.Parent, and is writable with no
    ''' SaveValuePrq. A computed pre-alarm, such as one field times a constant, therefore still maps
    ''' to that field.
    ''' </summary>
    Private Function PreAlarmIsEditable(expression As String, tbl As Interop.DbServer.Table, ByRef fieldName As String) As [Boolean]
        Try
            expression = expression.Trim()

            Dim prq As ParserRequest = _database.Parser.CreateRequest(expression)

            If prq Is Nothing OrElse prq.UsedFields.Length <> 1 Then Return False

            Dim field = TryCast(prq.UsedFields(0), Interop.DbServer.Field)

            If tbl.Name = field.Parent.Parent.Name AndAlso field.CanWrite AndAlso field.SaveValuePrq Is Nothing Then
                fieldName = field.Name
                Return True
            End If

            Return False

        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Picks the first string field whose StringLength equals Nothing, that is, the default value
    ''' of its type. Errors while scanning yield False, and fieldName is then left as it was.
    ''' </summary>
    Private Function HasDescriptionField(table As Interop.DbServer.Table, ByRef fieldName As String) As [Boolean]
        Try
            For Each field As Interop.DbServer.Field In table.Fields
                If field.Type = OrgDbFieldTypesEnum.orgDTString AndAlso field.StringLength = Nothing Then
                    fieldName = field.Name
                    Return True
                End If
            Next
        Catch
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Completion flag to percent: True gives 100, False gives 0.
    ''' </summary>
    Private Function PercentConverter(complete As Boolean) As Integer
        If complete Then
            Return 100
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Percent back to flag: only exactly 100 is True, so 99 is written as not complete.
    ''' </summary>
    Private Function PercentConverter(percent As Integer) As Boolean
        If percent = 100 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Lead time from reminder to due date in days, computed as TotalMinutes divided by the 1440
    ''' minutes of a day; a reminder 30 minutes before the due time gives 30 / 1440, about 0.0208.
    ''' </summary>
    Private Function RemindDateConverter(dueDate As Date, remindDate As Date) As Double
        Dim _diff As TimeSpan = dueDate - remindDate
        Return _diff.TotalMinutes / 1440
    End Function

    ''' <summary>
    ''' Sets Id through reflection; GetSetMethod(True) returns the setter even when it is not
    ''' public. Failures are logged and rethrown.
    ''' </summary>
    Private Sub SetAlarmId(alarm As IAlarm, uniqueString As String)
        If _logger.IsDebugEnabled Then _logger.Debug("Assigning alarm ID...")

        Try
            Dim newGuid As Guid = GetDeterministicGuid(uniqueString)

            GetType(Alarm).GetProperty("Id").GetSetMethod(True).Invoke(alarm, New Object() {newGuid})
        Catch ex As Exception
            _logger.Error("Exception at assigning alarm ID", ex)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("Alarm ID assigned.")
    End Sub

    ''' <summary>
    ''' Sets IsDirty to False through the same reflection approach, so a freshly read or written
    ''' alarm counts as unchanged.
    ''' </summary>
    Private Sub ResetDirtyFlag(alarm As IAlarm)
        If _logger.IsDebugEnabled Then _logger.Debug("Reseting 'Dirty' flag...")

        Try
            GetType(Alarm).GetProperty("IsDirty").GetSetMethod(True).Invoke(alarm, New Object() {False})
        Catch ex As Exception
            _logger.Error("Exception at reseting 'Dirty' flag", ex)
            Throw
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("'Dirty' flag reseted.")
    End Sub

    ''' <summary>
    ''' Blank names map to Model.User.EmptyUser() without a lookup; all other names go to the user
    ''' repository.
    ''' </summary>
    Private Function GetUserByNameOrEmptyUser(userName As String) As Model.User
        If String.IsNullOrEmpty(userName) Then
            Return Model.User.EmptyUser()
        Else
            Return _dbUserRepository.GetUserByName(userName)
        End If
    End Function

    ''' <summary>
    ''' The OLE Automation zero date, FromOADate(0), is read as no date and becomes Nothing; every
    ''' other value is returned unchanged.
    ''' </summary>
    Private Function GetValueAsNullableDate(value As Date) As Date?
        If _logger.IsDebugEnabled Then _logger.Debug("Getting nullable date from value...")

        Try
            If value = DateTime.FromOADate(0) Then
                Return Nothing
            Else
                Return value
            End If
        Catch ex As Exception
            _logger.Error("Exception at getting nullable date from value", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Hashes the string's bytes in the system default encoding with MD5 and uses the 16 hash bytes
    ''' directly as the Guid, so equal inputs give equal Ids. The result therefore depends on the
    ''' default encoding being the same wherever the Id is computed.
    ''' </summary>
    Private Function GetDeterministicGuid(input As String) As Guid
        Dim _M As New MD5CryptoServiceProvider()
        Dim _streamInput As Byte() = Encoding.Default.GetBytes(input)
        Dim _hash As Byte() = _M.ComputeHash(_streamInput)

        Return New Guid(_hash)
    End Function
End Class
