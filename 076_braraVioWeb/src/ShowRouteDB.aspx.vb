Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace braraVio.Web
    Partial Public Class ShowRouteDB
        Inherits Page

        ''' <summary>
        ''' Page class whose Load handler is empty, so loading it runs no server code from this
        ''' class.
        ''' </summary>
        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        End Sub

    End Class

End Namespace
