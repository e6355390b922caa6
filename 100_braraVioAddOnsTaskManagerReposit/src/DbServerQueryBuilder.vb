' Builds a task filter expression as text by appending conditions to one shared StringBuilder,
' each prefixed with the table name from Definitions. Conditions are not joined automatically, so
' callers must call AddAnd between them. String values are placed inside double quotes after their
' own quotes are doubled.
Imports braraVio.AddOns.TaskManager.Model

Public Class DbServerQueryBuilder
    Implements IQueryBuilder
    Private ReadOnly _repository As DbServerTaskRepository
    ''' <summary>
    ''' Collects the text across calls, and nothing here clears it, so one builder keeps every
    ''' condition appended to it.
    ''' </summary>
    Private _expression As New Text.StringBuilder()

    Friend Sub New(repository As DbServerTaskRepository)
        _repository = repository
    End Sub

    Public Sub AddAnd() Implements Model.IQueryBuilder.AddAnd
        ' Appends only the joining text, so calling it twice in a row or before any condition
        ' leaves it in the expression as is.
        _expression.Append(" AND ")
    End Sub

    Public Sub AddResponsibleEquals(user As Model.User) Implements Model.IQueryBuilder.AddResponsibleEquals
        _expression.AppendFormat("{0}.Responsible=""{1}""", Definitions.TableName, EscapeLiteral(user.Name))
    End Sub

    Public Sub AddResponsibleEquals(group As Model.Group) Implements Model.IQueryBuilder.AddResponsibleEquals
        _expression.AppendFormat("{0}.ResponsibleGroup=""{1}""", Definitions.TableName, EscapeLiteral(group.Name))
    End Sub

    Public Sub AddStatusEquals(status As Model.Status) Implements Model.IQueryBuilder.AddStatusEquals
        ' The status is written as its integer value, without quotes.
        _expression.AppendFormat("{0}.Status = {1}", Definitions.TableName, Convert.ToInt32(status))
    End Sub

    Public Sub AddCategoryEquals(categories As String) Implements Model.IQueryBuilder.AddCategoryEquals
        _expression.AppendFormat("{0}.Category=""{1}""", Definitions.TableName, EscapeLiteral(categories))
    End Sub

    Public Sub AddRemindEquals(remind As Boolean) Implements Model.IQueryBuilder.AddRemindEquals
        _expression.AppendFormat("{0}.Remind = {1}", Definitions.TableName, remind)
    End Sub

    Public Sub AddDaysNotExceeded(days As Integer) Implements Model.IQueryBuilder.AddDaysNotExceeded
        _expression.AppendFormat("{0}.Days=""{1}""", Definitions.TableName, days)
    End Sub

    Private Shared Function EscapeLiteral(value As String) As String
        If value Is Nothing Then Return value
        ' Doubling keeps the value inside its literal: a"b becomes a""b, which gives "a""b" in the
        ' expression. A Nothing value is returned as is, and AppendFormat writes it as empty text.
        Return value.Replace("""", """""")
    End Function
End Class
