' Reads and writes named private properties of the database's current user. Each call goes through
' _database.Users.CurrentUser again, and nothing is cached between calls. Reading returns Nothing
' for an unknown name, and writing either creates the property or overwrites its value. Every
' failure is logged and rethrown unchanged.
Imports log4net
Imports braraVio.Interop.DbServer
Imports braraVio.AddOns.TaskManager.Model

Public Class DbUserPropertyRepository
    Implements IUserPropertyRepository

    Private Shared _logger As ILog = LogManager.GetLogger(GetType(DbUserPropertyRepository))
    Private _database As Database

    Public Sub New(ByVal database As Database)
        If _logger.IsDebugEnabled Then
            _logger.Debug("Creating DbUserPropertyRepository")
        End If

        ' Parameter prüfen
        If database Is Nothing Then
            _logger.Error("Exception at creating DbUserPropertyRepository instance: database is null")
            Throw New ArgumentNullException("database", "database is null.")
        End If

        ' Datenbank als Parameter speichern
        _database = database

        If _logger.IsDebugEnabled Then
            _logger.Debug("Created DbUserPropertyRepository")
        End If
    End Sub

    ''' <summary>
    ''' Checking IsItem first means an unknown name returns Nothing instead of failing on Item.
    ''' </summary>
    Public Function GetPrivateUserProperty(ByVal name As String) As Object Implements IUserPropertyRepository.GetPrivateUserProperty
        If _logger.IsDebugEnabled Then
            _logger.Debug("Getting private user property...")
        End If

        Try
            If Not _database.Users.CurrentUser.PrivateProperties.IsItem(name) Then
                If _logger.IsInfoEnabled Then
                    _logger.InfoFormat("Private user property {0} not found, returning null.", name)
                End If
                Return Nothing
            End If

            If _logger.IsDebugEnabled Then
                _logger.Debug("Returning private user property.")
            End If

            ' The property collection is reached again here instead of being held in a variable,
            ' so the value comes from a fresh access.
            Return _database.Users.CurrentUser.PrivateProperties.Item(name).Value
        Catch e As Exception
            _logger.Error("Exception at getting private user property", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Works as create-or-update: the first call for a name creates the property with the value,
    ''' and later calls replace only its Value.
    ''' </summary>
    Public Sub SetPrivateUserProperty(ByVal name As String, ByVal value As Object) Implements IUserPropertyRepository.SetPrivateUserProperty
        If _logger.IsDebugEnabled Then
            _logger.Debug("Setting private user property...")
        End If

        Try
            If Not _database.Users.CurrentUser.PrivateProperties.IsItem(name) Then

                If _logger.IsDebugEnabled Then
                    _logger.InfoFormat("Creating user property {0}.", name)
                End If
                ' Create receives the initial value directly, so no separate assignment follows.
                _database.Users.CurrentUser.PrivateProperties.Create(name, value)
            Else
                If _logger.IsDebugEnabled Then
                    _logger.InfoFormat("Updating user property {0}.", name)
                End If
                _database.Users.CurrentUser.PrivateProperties.Item(name).Value = value
            End If

        Catch e As Exception
            _logger.Error("Exception at updating private user property", e)
            Throw
        End Try

        If _logger.IsDebugEnabled Then
            _logger.Debug("Private user property is updated.")
        End If
    End Sub

End Class
