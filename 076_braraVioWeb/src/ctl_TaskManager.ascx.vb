' Defines a web user control class that adds nothing to its base class.
Namespace braraVio.Web
Public Class ctl_TaskManager
    Inherits System.Web.UI.UserControl

End Class
End Namespace
