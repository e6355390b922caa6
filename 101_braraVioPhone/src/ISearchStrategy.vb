''' <summary>
''' Contract for a strategy that searches a list of number strings, with an open flag, and returns
''' one string.
''' </summary>
Public Interface ISearchStrategy

  Function Search(ByVal _sNumberList As List(Of String), ByVal _bOpen As Boolean) As String

  End Interface
