' Reads and writes named persisted variables held by a database server interop object, turning
' their array values into lists of categories or strings. The constructor stores a required
' database that every method then uses. Each method logs any exception and rethrows it unchanged.
Imports log4net
Imports braraVio.AddOns.TaskManager.Model

Public Class DbPersistVarRepository
    Implements IPersistVarRepository

    ''' <summary>
    ''' Set once in the constructor and never Nothing afterwards, so the methods do not re-check it.
    ''' </summary>
    Private _database As Interop.DbServer.Database
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(DbPersistVarRepository))

    Sub New(database As Interop.DbServer.Database)
        If _logger.IsDebugEnabled Then _logger.Debug("Creating DbPersistVarRepository")
        If database Is Nothing Then
            _logger.Error("Exception at creating DbPersistVarRepository instance: database is null")
            Throw New ArgumentNullException(NameOf(database), "database is null.")
        End If
        _database = database
        If _logger.IsDebugEnabled Then _logger.Debug("Created DbPersistVarRepository")
    End Sub

    Function GetCategories() As IList(Of Category) Implements IPersistVarRepository.GetCategories
        ' Delegates to the overload, using the name held in Definitions.PersistVarCategories.
        Return GetCategories(Definitions.PersistVarCategories)
    End Function

    Function GetCategories(persistVarName As String) As IList(Of Category) Implements IPersistVarRepository.GetCategories
        If _logger.IsDebugEnabled Then _logger.Debug("Getting categories...")
        ' A null or empty name returns Nothing rather than an empty list, so callers must handle
        ' both.
        If (String.IsNullOrEmpty(persistVarName)) Then Return Nothing
        Try
            Dim categories As New List(Of Category)
            Dim persistVar As Interop.DbServer._PersistVar = _database.Parser.PersistVars(persistVarName)
            Dim values As Array = persistVar.Value
            ' Null elements are skipped, and each remaining element becomes a category built from
            ' its ToString text. For example, an array {"A", Nothing, "B"} yields two categories.
            For Each value As Object In values
                If value Is Nothing Then Continue For
                categories.Add(New Category(value.ToString, True))
            Next value
            Return categories
        Catch ex As Exception
            _logger.Error("Exception at getting categories", ex)
            Throw
        End Try
    End Function

    Public Function GetPersistVar(name As String) As IList(Of String) Implements IPersistVarRepository.GetPersistVar
        If _logger.IsDebugEnabled Then _logger.Debug("Getting persist var...")
        Try
            ' Checking existence first turns a missing name into an ArgumentNullException. The
            ' Catch below logs it a second time and rethrows it.
            If Not _database.Parser.PersistVars.IsItem(name) Then
                _logger.ErrorFormat("Persist var {0} not found", name)
                Throw New ArgumentNullException("persist var", String.Format("persist var {0} not found", name))
            End If
            Dim values As New List(Of String)
            Dim persistVar As Interop.DbServer._PersistVar = _database.Parser.PersistVars(name)
            Dim arr As Array = persistVar.Value
            ' Elements are added through implicit conversion to String. Unlike GetCategories, null
            ' elements are kept here.
            For Each value As Object In arr
                values.Add(value)
            Next value
            Return values
        Catch ex As Exception
            _logger.Error("Exception at getting persist var", ex)
            Throw
        End Try
    End Function

    Public Sub SetPersistVar(name As String, values As IList(Of String)) Implements IPersistVarRepository.SetPersistVar
        If _logger.IsDebugEnabled Then _logger.Debug("Updating persist var...")
        Try
            If Not _database.Parser.PersistVars.IsItem(name) Then
                _logger.ErrorFormat("Persist var {0} not found", name)
                Throw New ArgumentNullException("persist var", String.Format("persist var {0} not found", name))
            End If
            Dim persistVar As Interop.DbServer._PersistVar = _database.Parser.PersistVars(name)
            ' Replaces the whole stored array with the list's elements in order. A null list fails
            ' inside the Try and is logged.
            persistVar.Value = values.ToArray()
        Catch ex As Exception
            _logger.Error("Exception at updating persist var", ex)
            Throw
        End Try
        ' Reached only on success, because any failure is rethrown above.
        If _logger.IsDebugEnabled Then _logger.Debug("Updated persist var.")
    End Sub

End Class
