Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace braraVio.Web
    Partial Public Class calendar
        Inherits Page

        ''' <summary>
        ''' Page class holding a logger plus server, database and calendar service fields; its Load
        ''' handler is empty, so none of these fields are assigned here.
        ''' </summary>
        Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(calendar))

        Private _server As Interop.DbServer.Server
        Private _database As Interop.DbServer.Database
        Private _calendarService As Global.braraVio.Calendar.Service.CalendarService


        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        End Sub
    End Class

End Namespace
