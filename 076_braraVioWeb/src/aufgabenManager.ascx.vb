Namespace braraVio.Web
Partial Public Class AufgabenManager
    Inherits System.Web.UI.UserControl

End Class
End Namespace
