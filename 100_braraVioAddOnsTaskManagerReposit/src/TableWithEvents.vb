Imports braraVio.Interop.DbServer
Imports braraVio.AddOns.TaskManager.Model.EventArguments

Public Class TableWithEvents

    Private Shared ReadOnly _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(TableWithEvents))

    Public Event TableChanged(sender As Object, e As AlarmTableChangedEventArgs)

    ''' <summary>
    ''' Raises TableChanged only for data changes made outside loading and outside a default
    ''' transaction, and logs any exception instead of rethrowing it.
    ''' </summary>
    Protected Overridable Sub OnTableChanged(ByVal changedAspect As OrgDbTableChangedEnum)
        Try
            ' Loading changes are skipped even when the data flag is set in the same value.
            If changedAspect.HasFlag(OrgDbTableChangedEnum.ORG_DB_TABLE_CHANGED_LOADING) Then
                Return
            End If

            ' Changes made while the table's grandparent is in a default transaction raise no
            ' event.
            If Table.Parent.Parent.Transacting(OrgDbTransactionTypesEnum.ORG_DB_TRANSACTION_DEFAULT) Then
                Return
            End If

            If changedAspect.HasFlag(OrgDbTableChangedEnum.ORG_DB_TABLE_CHANGED_DATA) Then
                RaiseEvent TableChanged(Me, New AlarmTableChangedEventArgs(Table.Name, Table.RecordOid))
            End If
        Catch ex As Exception
            _logger.Error("Exception at OnTableChanged", ex)

        End Try
    End Sub
    ''' <summary>
    ''' Must be set before OnTableChanged runs, or the access throws and the Catch only logs it.
    ''' </summary>
    Public Property Table As Interop.DbServer.Table

End Class
