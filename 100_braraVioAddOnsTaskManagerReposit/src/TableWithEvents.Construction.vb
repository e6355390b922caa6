Imports braraVio.Interop.DbServer

''' <summary>
''' The part of <see cref="TableWithEvents" /> that follows a table: its change events reach
''' OnTableChanged until the handlers are removed.
''' </summary>
Partial Public Class TableWithEvents

    Public Sub New(table As Interop.DbServer.Table)
        Me.Table = table
        AddHandler table.Changed, AddressOf OnTableChanged
    End Sub

    Public Sub RemoveHandlers()
        RemoveHandler Table.Changed, AddressOf OnTableChanged
    End Sub
End Class
