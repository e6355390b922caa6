Imports braraVio.Tools
Imports braraVio.Interop.DbServer
Imports log4net
Imports braraVio.calendar.service.model
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web

Namespace braraVio.Web
''' <summary>
''' Opens a Google search in a new browser window for the current database record and closes the
''' calling window. Page_Load takes the server and database from the session, or opens them through
''' InitDatabase, which also moves a table to its first record. ShowGoogle then evaluates a fixed
''' parser expression, URL-encodes the result, and appends it to the search URL in a client script
''' registered on the page. Failures are logged and rethrown, and the page shows a generic error.
''' </summary>
Public Class ctl_GoogleSearch
    Inherits UserControl

#Region " -Constants- "

    Private Const csGoogleURL As String = "http://www.google.com/search?hl=de&lr=&q="
    ''' <summary>
    ''' Parser expression whose evaluated result becomes the search query.
    ''' </summary>
    Private Const csSearchRequestAddress As String = "Name() & "" "" & Adressen->Ort"

#End Region

    Private Shared _logger As ILog = LogManager.GetLogger(GetType(ctl_GoogleSearch))

    Private _server As Object
    Private _database As Database

#Region " -Events- "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If (Session("mServer") IsNot Nothing) Then
                ' Reads both objects under the session lock, matching the lock used when they were
                ' stored.
                SyncLock Session
                    _server = Session("mServer")
                    _database = CType(Session("mDatabase"), Database)
                End SyncLock
            Else
                InitDatabase()
            End If

            ShowGoogle()
        Catch ex As Exception
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while loading page", ex)
            End If
            WebSupport.ShowError(braraVio.Web.Resources.ErrorString.FatalError, Page, False, True)
        End Try
    End Sub

#End Region

#Region " -Methods- "

    Private Sub InitDatabase()
        Try
            _server = New Interop.DbServer.Server
            _database = CType(CType(_server, Interop.DbServer.Server).Open("C:\orgdb50\braraVioCRM2010-Professional.odb", "ADMIN", "", Interop.DbServer.OrgDbOpenEnum.dbOpenDefault), Database)

            ' Positions the table at its first record before the expression is evaluated.
            _database.Tables("Adressen").GoTop(Interop.DbServer.OrgDbNavEnum.dbNavDefault)

            SyncLock Session
                Session("mServer") = _server
                Session("mDatabase") = _database
            End SyncLock
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' HttpUtility.UrlEncode escapes spaces and special characters so the evaluated text can sit in
    ''' the query string. The registered script opens the URL in a new window and then closes the
    ''' current one, and the key "showRoute" with type String registers the block once per page.
    ''' </summary>
    Private Sub ShowGoogle()
        Try
            Dim htmlEncoded As String

            htmlEncoded = CType(HttpUtility.UrlEncode(_database.Parser.CreateRequest(csSearchRequestAddress, Interop.DbServer.OrgDbCreateRequestEnum.dbRequestDefault).Evaluate(Interop.DbServer.OrgDbFieldEvalModesEnum.dbEvalDefault)), String)

            ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "showRoute", "window.open('" & csGoogleURL & htmlEncoded & "','','');window.close();", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while creating google request", ex)
            End If
            Throw
        End Try
    End Sub

#End Region

End Class
End Namespace
