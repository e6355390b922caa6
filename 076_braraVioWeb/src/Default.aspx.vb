Namespace braraVio.Web
Public Class _Default
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Every request is sent straight on to the login page.
        Response.Redirect("login.aspx")
    End Sub
End Class
End Namespace
