' Lets a user choose database users from a list box and, for each one chosen, inserts a row into
' the OSKTS_Kenntnisnahmen table holding that user's name and a timestamp, then closes the browser
' window. Page_Load first reuses the server and database objects cached in session state, or opens
' them and caches them. On the first request only, it fills the list box. btnOk_Click relies on
' _database having been set by Page_Load in the same request.
Imports braraVio.Interop.DbServer
Imports braraVio.Web.Resources
Imports System.Data.SqlClient
Imports log4net
Imports System.Data
Imports System.Net.Mail

Imports Telerik.Web.UI


Namespace braraVio.Web
''' <summary>
''' 	Zusätzliche Einträge hinzufügen für OSKTS
''' </summary>
Public Class ctl_OSKTS_AddEntries
    Inherits System.Web.UI.UserControl

    Protected WithEvents scriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents cssManager1 As Global.Telerik.Web.UI.RadStyleSheetManager
    Protected WithEvents skinManager1 As Global.Telerik.Web.UI.RadSkinManager
    Protected WithEvents ajaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents lbUsers As Global.Telerik.Web.UI.RadListBox
    Protected WithEvents btnOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button

    ''' <summary>
    ''' One logger is shared by every instance of the control.
    ''' </summary>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(ctl_OSKTS_AddEntries))

    ''' <summary>
    ''' Both objects are kept in session under mServer and mDatabase, so every postback in a session
    ''' reuses one connection.
    ''' </summary>
    Private _server As Object
    Private _database As Database

    Const tableName As String = "OSKTS_Kenntnisnahmen"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            ' Only mServer is tested, because InitDatabase always stores both keys together.
            If Session("mServer") IsNot Nothing Then
                SyncLock (Session)
                    _server = Session("mServer")
                    _database = CType(Session("mDatabase"), Database)
                End SyncLock
            Else
                InitDatabase()
            End If

            ' Binding only on the first request means postbacks do not rebind the list and clear
            ' the selection before btnOk_Click reads it.
            If Not Page.IsPostBack Then
                LoadUsers()
            End If

        Catch ex As Exception
            ' A failed load disables OK, so nothing can be saved without a database.
            btnOk.Enabled = False
            If _logger.IsErrorEnabled Then _logger.Error("Exception while loading page", ex)
        End Try
    End Sub


#Region "Methods"

    Private Sub InitDatabase()
        Try
            _server = New Server
            _database = CType(_server.Open("C:\orgdb50\braraVioCRM2010-Professional.odb", "ADMIN", "", OrgDbOpenEnum.NONE), Database)

            SyncLock (Session)
                Session("mServer") = _server
                Session("mDatabase") = _database
            End SyncLock

        Catch ex As Exception
            ' Rethrows to Page_Load, whose handler logs the error and disables OK.
            Throw
        End Try
    End Sub

    Private Sub LoadUsers()
        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Loading all database users into listbox")

            Dim dt As New DataTable
            ' Name holds the login name, and Text holds the last-first display name.
            dt.Columns.Add(New DataColumn("Text", GetType(String)))
            dt.Columns.Add(New DataColumn("Name", GetType(String)))
            Dim row As DataRow
            For Each objUser As braraVio.Interop.DbServer.User In _database.Users
                ' The name is upper-cased before comparing, so DEVELOPMENT is skipped in any
                ' casing.
                If objUser.Name.ToUpper <> "DEVELOPMENT" Then
                    row = dt.NewRow
                    row.Item("Name") = objUser.Name
                    row.Item("Text") = objUser.DisplayName(OrgDbDisplayNameEnum.LAST_FIRST)
                    dt.Rows.Add(row)
                End If
            Next
            lbUsers.DataSource = dt
            lbUsers.DataBind()

        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while filling user lbox", ex)
            Throw
        End Try
    End Sub


#End Region


    Protected Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Try
            ' The time is taken once, before the loop, so every row inserted by one click gets the
            ' same Datum.
            Dim dtNow As DateTime = Now

            Dim tblKTS As Table = _database.Tables(tableName)
            ' With no users selected, no rows are inserted, but the window still closes.
            For Each item As RadListBoxItem In lbUsers.SelectedItems
                ' Each row starts from the table's default record, so no values carry over from
                ' the previous insert.
                tblKTS.Record = tblKTS.DefaultRecord()
                tblKTS.Fields("Benutzername").Value = item.Value
                tblKTS.Fields("Datum").Value = dtNow
                tblKTS.Insert()
            Next
            tblKTS = Nothing

            'Fenster schlissen
            ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "OKClose", "window.close()", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while creating record", ex)
            ' On failure, a generic fatal error is shown and the window stays open.
            WebSupport.ShowError(Global.braraVio.Web.Resources.ErrorString.FatalError, Page, False, False)
        End Try
    End Sub

End Class
End Namespace
