Imports braraVio.AddOns.TaskManager.Model

''' <summary>
''' The part of the alarm repository that builds it: the alarm definitions of the database's tables
''' (their alarm* properties), read once when the repository is made.
''' </summary>
Partial Public Class DbAlarmRepository

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DbAlarmRepository" /> class.
    ''' </summary>
    ''' <param name="database">The database (the task manager's own session).</param>
    ''' <param name="data">The CRM client, whose tables report changes and whose workspaces show records; may be Nothing.</param>
    Public Sub New(database As Interop.DbServer.Database, data As Interop.Data.Application)
        If database Is Nothing Then Throw New ArgumentNullException("database")

        _database = database
        _data = data
        _repositoryCreationExceptions = New List(Of Exception)
        _invalidAlarms = New List(Of InvalidAlarm)
        _dbUserRepository = New DbUserRepository(database)
        If Not data Is Nothing Then
            _dbRecordLinkService = New DbRecordLinkService(data)
            _data.add_ActiveWorkspaceChanged(AddressOf OnWorkspaceChanged)
        End If

        _alarmDefinitions = AlarmDefinitions()
    End Sub
End Class
