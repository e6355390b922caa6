' Describes one list column: where its data comes from (table, field, SQL expression, parser
' request), how it is shown (header, alignment, width, image list, font) and a free-form property
' string. Each string field starts empty instead of Nothing and alignment starts as "left", so
' readers can use the values without null checks.
Namespace braraVio.Web
Public Class ListColumn
  Private _parserRequest As String = String.Empty
  Private _headerText As String = String.Empty
  Private _fieldName As String = String.Empty
  Private _tableName as string = string.Empty 
  Private _sqlExpression As String = String.Empty
  Private _fontPrq As String = String.Empty
  ''' <summary>
  ''' Index starts at 0 and is stored exactly as given; nothing here checks its range or uniqueness.
  ''' </summary>
  Private _index As Integer = 0
  Private _properties As String = String.Empty
  ''' <summary>
  ''' Alignment is plain text with a default of "left"; no other value is checked.
  ''' </summary>
  Private _align As String = "left"
  Private _imageList As String = String.Empty
  ''' <summary>
  ''' Width is kept as text and left empty by default; nothing here parses it into a size.
  ''' </summary>
  Private _width As String = String.Empty
  ''' <summary>
  ''' DefaultFont starts as True; only the flag is stored, and nothing here ties it to the Font
  ''' property.
  ''' </summary>
  Private _defaultFont As Boolean = True
  ''' <summary>
  ''' Each column gets its own BaseFont, so changing one column's font leaves the others alone. The
  ''' Font getter returns this same instance, so edits made through it stay with the column.
  ''' </summary>
  Private _font As BaseFont = New BaseFont
  ''' <summary>
  ''' creates new instance
  ''' </summary>
  Public Sub New()
  End Sub
  Public Sub New(table As String, ByVal field As String)
  End Sub
  Public Sub New(table As String, ByVal field As String, headerText As String, parserRequest As String)
  End Sub

  Public Property Index() As Integer
    Get
      Return _index
    End Get
    Set(ByVal value As Integer)
      _index = value
    End Set
  End Property

  Public Property Properties() As String
    Get
      Return _properties
    End Get
    Set(ByVal value As String)
      _properties = value
    End Set
  End Property

  Public Property Align() As String
    Get
      Return _align
    End Get
    Set(ByVal value As String)
      _align = value
    End Set
  End Property

  Public Property ImageList() As String
    Get
      Return _imageList
    End Get
    Set(ByVal value As String)
      _imageList = value
    End Set
  End Property

  Public Property Width() As String
    Get
      Return _width
    End Get
    Set(ByVal value As String)
      _width = value
    End Set
  End Property

  Public Property DefaultFont() As Boolean
    Get
      Return _defaultFont
    End Get
    Set(ByVal value As Boolean)
      _defaultFont = value
    End Set
  End Property

  Public Property FontParserRequest() As String
    Get
      Return _fontPrq
    End Get
    Set(ByVal value As String)
      _fontPrq = value
    End Set
  End Property
  Public Property SqlExpression() As String
    Get
      Return _sqlExpression
    End Get
    Set(ByVal value As String)
      _sqlExpression = value
    End Set
  End Property
  ''' <summary>
  ''' Parserrequest of column
  ''' </summary>
  Public Property ParserRequest() As String
    Get
      Return _parserRequest
    End Get
    Set(ByVal value As String)
      _parserRequest = value
    End Set
  End Property
  ''' <summary>
  ''' headertext 
  ''' </summary>
  Public Property HeaderText() As String
    Get
      Return _headerText
    End Get
    Set(ByVal value As String)
      _headerText = value
    End Set
  End Property


  Public Property Field() As String
    Get
      Return _fieldName
    End Get
    Set(ByVal value As String)
      _fieldName = value
    End Set
  End Property

  Public Property Table() As String
    Get
      Return _tableName
    End Get
    Set(ByVal value As String)
        _tableName = value 
    End Set
  End Property

  Public Property Font() As BaseFont
    Get
      Return _font
    End Get
    Set(ByVal value As BaseFont)
      ' Assigning Nothing is accepted, and readers of Font then get Nothing instead of the default
      ' BaseFont.
      _font = value
    End Set
  End Property

End Class
End Namespace
