''' <summary>
''' A saved export: the database file, its display name and the output folder (kept in My.Settings.ExportList).
''' </summary>
Public Class Profile
    Public Property DatabaseName As String
    Public Property DatabasePath As String
    Public Property ExportPath As String
End Class
