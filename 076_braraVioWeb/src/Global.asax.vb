Imports System.Web

Imports System.Web.SessionState
Imports log4net

Namespace braraVio.Web

''' <summary>
''' Hooks the ASP.NET application and session lifecycle, logging each stage through one shared
''' log4net logger. On session end it also lowers the application-wide "User" count when the session
''' was logged in.
''' </summary>
Public Class Global_asax
    Inherits System.Web.HttpApplication

    Public Sub New()
        MyBase.New()
    End Sub

    Private Shared _logger As ILog = LogManager.GetLogger(GetType(Global_asax))

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        If _logger.IsInfoEnabled Then
            _logger.Info("Application started")
        End If
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        If (_logger.IsDebugEnabled) Then
            _logger.Debug("New session started")
        End If

    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)

        If (_logger.IsFatalEnabled) Then
            ' Server.GetLastError supplies the unhandled exception, so the log entry carries its
            ' stack trace.
            _logger.Fatal("Application error occured", Server.GetLastError())
        End If
    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        If _logger.IsDebugEnabled Then
            _logger.Debug("Session ended")
        End If
        ' The lock keeps this read-then-write of "User" from interleaving with other sessions
        ' ending at the same time.
        Application.Lock()
        ' The count is only decremented while it is above zero, so it never goes negative, for
        ' example 1 becomes 0, then stays 0.
        If CBool(Session("Login")) And Not Application.Item("User") Is Nothing And Application.Item("User") > 0 Then
            Application.Item("User") = Application.Item("User") - 1
        End If
        Application.UnLock()
    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        If _logger.IsInfoEnabled Then
            _logger.Info("Application end")
        End If
    End Sub

End Class
End Namespace
