' Opens a route search from the sender's address to the current address record, then closes its
' popup. Page_Load reuses or opens the session database, and ShowRoute builds the query URL and
' registers a script that opens it in a new window. Any failure is logged and shown as a generic
' error.
#Region "Imports"
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports log4net
Imports braraVio.Interop.DbServer
Imports braraVio.Util.Tools
Imports braraVio.Web.Resources
#End Region

Namespace braraVio.Web
Public Class ctl_ShowRouteDB
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' This is the base of the route query; ShowRoute appends the S and SADR start parameters and
    ''' the Z and ZADR destination parameters.
    ''' </summary>
    Private Const csReiseauskunftURL As String = "http://www.reiseauskunft.bahn.de/bin/detect.exe/bin/query.exe/dn?"

    'Private global variables
    Private _server As Object
    Private _database As Database

#Region "Page Events"
    ''' <summary>
    ''' Format : [HH:mm:ss.FFFF][Thread:THREAD][Level] User: Class Method --> Message Exception
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(ctl_ShowRouteDB))

#Region "Page_Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If Not Session("mServer") Is Nothing Then
                SyncLock Session
                    _server = Session("mServer")
                    _database = CType(Session("mDatabase"), Database)
                End SyncLock
            Else
                Me.InitDatabase()
            End If

            Me.ShowRoute()
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while loading page", ex)
            ShowError(ErrorString.FatalError, Page, False, True)
        End Try
    End Sub
#End Region

#End Region

#Region "Init Database"

    Private Sub InitDatabase()
        Try
            _server = New ServerClass
            _database = _server.Open("C:\orgdb50\braraVioCRM2010-Professional.odb", "ADMIN", "")

            ' A freshly opened database is moved to the first address, because ShowRoute reads
            ' whatever record is current.
            _database.Tables("Adressen").GoTop()

            'Set Global Variables
            SyncLock Session
                Session.Item("mServer") = _server
                Session.Item("mDatabase") = _database
            End SyncLock
        Catch ex As Exception
            ' Rethrown so that Page_Load logs it and shows the error.
            Throw
        End Try
    End Sub

#End Region

#Region "ShowRoute"

    Private Sub ShowRoute()
        Dim Ziel As String
        Dim Start As String
        Dim str As String
        Dim t As braraVio.Interop.DbServer.Table
        Try
            t = _database.Tables("Adressen")

            ' The start is built from parser expressions for the sender's postcode, city and
            ' street; the destination is built from the current Adressen record.
            Dim urlStart As String = CStr(_database.Parser.CreateRequest("AbsenderPLZ() & "" "" & AbsenderOrt()").Evaluate())
            Dim streetStart As String = CStr(_database.Parser.CreateRequest("AbsenderStrasse()").Evaluate())

            Start = CStr(t.Fields("PLZ").Value)
            Start &= " " & t.Fields("Ort").Value
            Ziel = CStr(t.Fields("Strasse").Value)
            ' Each part is encoded on its own and joined with "+", an encoded space. For example,
            ' PLZ 12345 and Ort Ostdorf give Start "12345 Ostdorf", which is encoded as
            ' "12345+Ostdorf".
            str = csReiseauskunftURL & "S=" & HttpUtility.UrlEncode(urlStart) & "+" & HttpUtility.UrlEncode(streetStart) & "&SADR=1&Z=" & HttpUtility.UrlEncode(Start) & "+" & HttpUtility.UrlEncode(Ziel) & "&ZADR=1&"

            ' The URL is JavaScript-encoded to fit inside the quoted window.open argument, and the
            ' popup closes right after opening it.
            ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "showRoute", "window.open('" & HttpUtility.JavaScriptStringEncode(str) & "','','');window.close();", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while creating url", ex)
            Throw
        End Try
    End Sub

#End Region

End Class
End Namespace
