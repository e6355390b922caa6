Imports braraVio.Interop.DbServer

''' <summary>
''' The test's start behind the licence check (begin.aspx in the served copy of the site): the session
''' that the login page leaves after a successful check, on the template CRM as ADMIN, in generic mode.
''' </summary>
Public Class BeginSession
    Inherits System.Web.UI.Page

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Dim server As New VersionIndependentServer()
        Dim database As Database = server.Open(Me.Server.MapPath("App_Data/crm.odb"), "ADMIN", "secret")
        Session("Login") = True
        Session("mDatabase") = database
        Session("mServer") = server
        Session("mLayoutPath") = Me.Server.MapPath("Templates/CRM")
        Session("mTemplatePath") = "Templates/CRM"
        Session("mDatenbankFile") = Me.Server.MapPath("App_Data/crm.odb")
        Session("FirstStart") = True
        Session("mGeneric") = True
        Session("WorkspaceGroup") = "Kontakte"
        Session("Workspace") = "Adressen"
        Response.Write("begun")
    End Sub

End Class
