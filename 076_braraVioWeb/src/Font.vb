' Plain font settings: a face name, style flags, an HTML colour string and a Unit size.
Namespace braraVio.Web
Public Class Font
  Public Property Name() As String
  Public Property Bold() As Boolean
  Public Property Color() As String
  Public Property Italic() As Boolean
  Public Property Underline() As Boolean
  Public Property Size() As System.Web.UI.WebControls.Unit
End Class
End Namespace
