' Holds four font slots (static, input, list and dynamic), each a BaseFont. A BaseFont starts as
' black 8pt Tahoma with no bold, italic or underline, so any slot can be read before it is ever
' assigned. UserFont adds a name on top of those same settings. Each setter replaces the whole
' BaseFont object held in the slot.
Namespace braraVio.Web
Public Class DefaultFonts
  ''' <summary>
  ''' Each slot gets its own instance, so changing one slot's properties leaves the others alone.
  ''' The getters return that instance itself, so edits made through a returned font change the
  ''' slot.
  ''' </summary>
  Private _staticFont As New BaseFont
  Private _inputFont As New BaseFont
  Private _listFont As New BaseFont
  Private _dynamicFont As New BaseFont

  Public Property StaticFont() As BaseFont
    Get
      Return _staticFont
    End Get
    Set(ByVal value As BaseFont)
      _staticFont = value
    End Set
  End Property

  Public Property InputFont() As BaseFont
    Get
      Return _inputFont
    End Get
    Set(ByVal value As BaseFont)
      _inputFont = value
    End Set
  End Property

  Public Property ListFont() As BaseFont
    Get
      Return _listFont
    End Get
    Set(ByVal value As BaseFont)
      _listFont = value
    End Set
  End Property

  Public Property DynamicFont() As BaseFont
    Get
      Return _dynamicFont
    End Get
    Set(ByVal value As BaseFont)
      _dynamicFont = value
    End Set
  End Property

End Class
''' <summary>
''' Adds only a name. The name starts as Nothing, while the inherited settings all start with
''' defaults.
''' </summary>
Public Class UserFont
  Inherits BaseFont
  Private _name As String
  Public Property Name() As String
    Get
      Return Me._name
    End Get
    Set(ByVal value As String)
      Me._name = value
    End Set
  End Property
End Class
Public Class BaseFont
  ''' <summary>
  ''' These defaults give a usable font with no setup at all.
  ''' </summary>
  Private _color As String = "Black"
  Private _family As String = "Tahoma"
  Private _size As String = "8pt"
  Private _bold As Boolean = False
  Private _italic As Boolean = False
  Private _underline As Boolean = False
  Public Property Color() As String
    Get
      Return _color
    End Get
    Set(ByVal value As String)
      _color = value
    End Set
  End Property
  Public Property Family() As String
    Get
      Return _family
    End Get
    Set(ByVal value As String)
      _family = value
    End Set
  End Property
  ''' <summary>
  ''' Size is free text such as "8pt", not a Unit, so nothing here checks its format.
  ''' </summary>
  Public Property Size() As String
    Get
      Return _size
    End Get
    Set(ByVal value As String)
      _size = value
    End Set
  End Property
  Public Property Bold() As Boolean
    Get
      Return _bold
    End Get
    Set(ByVal value As Boolean)
      _bold = value
    End Set
  End Property
  Public Property Italic() As Boolean
    Get
      Return _italic
    End Get
    Set(ByVal value As Boolean)
      _italic = value
    End Set
  End Property
  Public Property Underline() As Boolean
    Get
      Return _underline
    End Get
    Set(ByVal value As Boolean)
      _underline = value
    End Set
  End Property
End Class
End Namespace
