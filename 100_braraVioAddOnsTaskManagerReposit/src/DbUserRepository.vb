' Maps database users and permissions to model User and Group objects. The current user is cached
' on first request. A lookup by name falls back to a name-only object when the database does not
' know the name. All three user lists share GetUsersByActivity, which filters on the user's
' Activity value. CreateModelUser gives each group only its name, and CreateModelGroup gives each
' member only a name and full name, so building one never builds the other's nested objects.
Imports System.Runtime.InteropServices
Imports log4net
Imports DbServer = braraVio.Interop.DbServer
Imports braraVio.AddOns.TaskManager
Imports braraVio.AddOns.TaskManager.Model

Public Class DbUserRepository
    Implements IUserRepository

    Private Shared _logger As ILog = LogManager.GetLogger(GetType(DbUserRepository))
    ''' <summary>
    ''' Filled on the first GetCurrentUser call and kept for the lifetime of this instance, so later
    ''' changes to the database's current user are not picked up.
    ''' </summary>
    Private _currentUser As User
    Private _database As DbServer.Database

    ''' <summary>
    ''' The filter used by GetUsersByActivity: Active means Activity is nonzero, Inactive means
    ''' Activity is zero.
    ''' </summary>
    Public Enum UserActivity
        All
        Active
        Inactive
    End Enum

    Public Sub New(ByVal database As DbServer.Database)
        If _logger.IsDebugEnabled Then
            _logger.Debug("Creating DbUserRepository")
        End If

        ' Parameter prüfen
        If database Is Nothing Then
            _logger.Error("Exception at creating DbUserRepository instance: database is null")
            Throw New ArgumentNullException("database", "database is null.")
        End If

        ' Datenbank als Parameter speichern
        _database = database

        If _logger.IsDebugEnabled Then
            _logger.Debug("Created DbUserRepository")
        End If
    End Sub

    Public Function GetCurrentUser() As User Implements IUserRepository.GetCurrentUser
        If _logger.IsDebugEnabled Then
            _logger.Debug("Gettting current user...")
        End If

        Try
            ' Only the first call reaches the database; every later call returns the same object.
            If _currentUser Is Nothing Then
                If _logger.IsDebugEnabled Then
                    _logger.Debug("Creating current user...")
                End If
                _currentUser = CreateModelUser(_database.Users.CurrentUser)
            End If

            If _logger.IsDebugEnabled Then
                _logger.DebugFormat("Return user '{0}'", _currentUser.Name)
            End If

            Return _currentUser

        Catch e As Exception
            _logger.Error("Exception at getting current user", e)
            Throw
        End Try
    End Function

    Public Function GetUserByName(ByVal name As String) As User Implements IUserRepository.GetUserByName
        If _logger.IsDebugEnabled Then
            _logger.Debug("Getting user by name...")
        End If

        ' A blank name is rejected before any database access; callers such as the template
        ' repository check for this first.
        If String.IsNullOrEmpty(name) Then
            _logger.Error("name is null or empty.")
            Throw New ArgumentNullException("name", "name is null or empty.")
        End If

        Try
            If _database.Users.IsItem(name) Then
                Return CreateModelUser(_database.Users.Item(name))
            Else
                ' An unknown name still yields a user, with the name passed for both the
                ' constructor arguments that CreateModelUser fills with name and full name.
                Return New User(name, name)
            End If
        Catch ex As COMException
            ' An object-not-found COM error is treated like a missing user. Other COM errors are
            ' logged and rethrown, and exceptions that are not COMException pass through without
            ' being logged here.
            If (ex.ErrorCode = DbServer.OrgDbErrorEnum.ORGDB_E_OBJECTNOTFOUND) Then
                Return New User(name, name)
            Else
                _logger.Error("Exception at getting user by name", ex)
                Throw
            End If
        End Try
    End Function

    Public Function GetGroupByName(ByVal name As String) As Group Implements IUserRepository.GetGroupByName
        If _logger.IsDebugEnabled Then
            _logger.Debug("Getting group by name...")
        End If

        ' Unlike GetUserByName, a blank group name does not throw; it returns an empty group.
        If String.IsNullOrEmpty(name) Then
            Return Group.EmptyGroup()
        Else

            Try
                If _database.Permissions.IsItem(name) Then
                    Return CreateModelGroup(_database.Permissions.Item(name))
                Else
                    Return New Group(name)
                End If
            Catch ex As COMException
                ' Follows the same not-found rule as GetUserByName: a name-only group is returned,
                ' and any other COM error is logged and rethrown.
                If (ex.ErrorCode = DbServer.OrgDbErrorEnum.ORGDB_E_OBJECTNOTFOUND) Then
                    Return New Group(name)
                Else
                    _logger.Error("Exception at getting group by name", ex)
                    Throw
                End If
            End Try
        End If
    End Function

    Public Function GetUsers() As IList(Of User) Implements IUserRepository.GetUsers
        If _logger.IsDebugEnabled Then
            _logger.Debug("Getting user list...")
        End If

        Return GetUsersByActivity(UserActivity.All)
    End Function

    Public Function GetActiveUsers() As IList(Of User) Implements IUserRepository.GetActiveUsers
        If _logger.IsDebugEnabled Then
            _logger.Debug("Getting active user list...")
        End If

        Return GetUsersByActivity(UserActivity.Active)
    End Function

    Public Function GetInactiveUsers() As IList(Of User) Implements IUserRepository.GetInactiveUsers
        If _logger.IsDebugEnabled Then
            _logger.Debug("Getting inactive user list...")
        End If

        Return GetUsersByActivity(UserActivity.Inactive)
    End Function

    Public Function GetGroups() As IList(Of Group) Implements IUserRepository.GetGroups
        If _logger.IsDebugEnabled Then
            _logger.Debug("Getting groups...")
        End If

        Try
            Dim groups As List(Of Group) = New List(Of Group)()

            ' Permissions are read by index from 0 to Count - 1, and each is turned into a group
            ' together with its direct members.
            For index As Integer = 0 To _database.Permissions.Count - 1
                Dim dbPermission As DbServer.Permission = _database.Permissions(index)
                groups.Add(CreateModelGroup(dbPermission))
            Next index

            ' The list is returned as a read-only wrapper, so callers cannot add or remove
            ' entries.
            Return groups.AsReadOnly()
        Catch e As Exception
            _logger.Error("Exception at getting groups", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each user is tested once and added at most once. For example, Activity 2 counts as active
    ''' and Activity 0 as inactive, and All adds every user whatever its Activity value.
    ''' </summary>
    Private Function GetUsersByActivity(ByVal aktivity As UserActivity) As IList(Of User)
        If _logger.IsDebugEnabled Then
            _logger.Debug("Getting user list...")
        End If

        Try
            Dim userList As List(Of User) = New List(Of User)()

            For index As Integer = 0 To _database.Users.Count - 1
                Dim dbUser As DbServer.User = _database.Users.Item(index)
                If (aktivity = UserActivity.Active) AndAlso (dbUser.Activity <> 0) Then
                    userList.Add(CreateModelUser(dbUser))
                ElseIf (aktivity = UserActivity.Inactive) AndAlso (dbUser.Activity = 0) Then
                    userList.Add(CreateModelUser(dbUser))
                ElseIf aktivity = UserActivity.All Then
                    userList.Add(CreateModelUser(dbUser))
                End If
            Next index

            Return userList.AsReadOnly()
        Catch e As Exception
            _logger.Error("Exception at getting user list", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A Nothing user gives an empty user instead of an error. Group memberships carry only the
    ''' permission name, and Nothing entries in the permission collection are skipped.
    ''' </summary>
    Private Shared Function CreateModelUser(ByVal orgUser As DbServer.User) As User
        If _logger.IsDebugEnabled Then
            _logger.Debug("Creating model user...")
        End If

        Try
            If orgUser Is Nothing Then
                Return User.EmptyUser()
            End If

            Dim groups As List(Of Group) = New List(Of Group)()
            For Each dbPermission As DbServer.Permission In orgUser.Permissions()

                If dbPermission IsNot Nothing Then
                    groups.Add(New Group(dbPermission.Name))
                End If
            Next

            If _logger.IsDebugEnabled Then
                _logger.DebugFormat("Model user '{0}' created.", orgUser.Name)
            End If

            Return New User(orgUser.Name, orgUser.FullName, groups)
        Catch e As Exception
            _logger.Error("Exception at creating model user", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only direct members are listed (dbOnlyMembers), and each one is built without its own
    ''' groups.
    ''' </summary>
    Private Shared Function CreateModelGroup(ByVal orgPermission As DbServer.Permission) As Group
        If _logger.IsDebugEnabled Then
            _logger.Debug("Creating model group...)")
        End If

        Try
            Dim users As List(Of User) = New List(Of User)

            For Each dbUser As DbServer.User In orgPermission.Users(DbServer.OrgDbMemberPermissionsEnum.dbOnlyMembers)
                users.Add(New User(dbUser.Name, dbUser.FullName))
            Next

            Return New Group(orgPermission.Name, users)
        Catch e As Exception
            _logger.Error("Exception at creating model group", e)
            Throw
        End Try
    End Function
End Class
