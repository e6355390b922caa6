' Holds a table layout's root data as filled by DataSupport.CreateTableLayout: layout name, table
' name, title, default form height and an options string. Every value is text. The height starts
' as "0" and the others start empty, so a layout file without the optional Options attribute
' leaves Options empty.
Namespace braraVio.Web
Public Class TableLayout
  Private _tableName As String = String.Empty
  Private _name As String = String.Empty
  Private _options As String = String.Empty
  Private _formDefaultHeight As String = "0"
  Private _tableTitle As String = String.Empty
  ''' <summary>
  ''' creates new instance
  ''' </summary>
  Public Sub New()

  End Sub

  Public Property TableTitle() As String
    Get
      Return _tableTitle
    End Get
    Set(ByVal value As String)
      _tableTitle = value
    End Set
  End Property

  ''' <summary>
  ''' The height is kept as text exactly as read and is never checked as a number.
  ''' </summary>
  Public Property FormDefaultHeight() As String
    Get
      Return _formDefaultHeight
    End Get
    Set(ByVal value As String)
      _formDefaultHeight = value
    End Set
  End Property

  Public Property TableName() As String
    Get
      Return _tableName
    End Get
    Set(ByVal value As String)
      _tableName = value
    End Set
  End Property

  Public Property Name() As String
    Get
      Return _name
    End Get
    Set(ByVal value As String)
      _name = value
    End Set
  End Property
  ''' <summary>
  ''' All options regarding the layout
  ''' </summary>
  Public Property Options() As String
    Get
      Return _options
    End Get
    Set(ByVal value As String)
      _options = value
    End Set
  End Property

End Class
End Namespace
