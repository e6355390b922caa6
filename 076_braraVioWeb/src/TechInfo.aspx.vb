Namespace braraVio.Web
Public Partial Class TechInfo
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Uses the pageTitle control's current text as a format string and fills its placeholder with
    ''' the HTML-encoded table query value, or with Unknown when that value is absent.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Request.QueryString("table") IsNot Nothing Then
            pageTitle.Text = String.Format(pageTitle.Text, System.Web.HttpUtility.HtmlEncode(Request.QueryString("table")))
        Else

            pageTitle.Text = String.Format(pageTitle.Text, "Unknown")

        End If
    End Sub

End Class
End Namespace
