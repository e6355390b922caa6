Namespace braraVio.Web
Public Partial Class CreateNextActivity
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page class whose Load handler is empty and runs no code.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
End Namespace
