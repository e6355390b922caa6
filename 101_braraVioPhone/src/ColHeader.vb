''' <summary>
''' A column header of the protocol list that remembers the direction of its last sort.
''' </summary>
Friend Class ColHeader
    Inherits ColumnHeader

    Friend ascending As Boolean

End Class
