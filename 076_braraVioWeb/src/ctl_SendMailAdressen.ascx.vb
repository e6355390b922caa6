' Records an outgoing e-mail against a process and then delivers it, inside a popup user control.
' On load it reuses the COM server and database kept in session, or opens and stores them. It then
' reads the mail settings from XML, which btnOk_Click needs later. The grid is filled with one row
' taken from the active table's current record, and that row is selected on first load. On OK the
' control validates input, inserts or locates a process, inserts an activity, sends by SMTP or
' falls back to a client-side mailto link, and finally reloads the opener and closes the window.
#Region "Imports"
Imports System
Imports System.IO
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Script.Serialization
Imports System.Xml
Imports Telerik.Web.UI
Imports log4net
Imports braraVio.Interop.DbServer
Imports braraVio.Util.Tools
Imports braraVio.Web.Resources
Imports System.Data
#End Region

Namespace braraVio.Web
Partial Public Class ctl_SendMailAdressen
    Inherits System.Web.UI.UserControl

#Region "Declarations"

    Private _server As Object
    Private _database As Database

    ''' <summary>
    ''' These mail defaults stay in force when the config has no matching element or cannot be read;
    ''' only the value "smtplocal" in _mailMethod turns on SMTP sending in btnOk_Click.
    ''' </summary>
    Private _mailMethod As String = "self"
    Private _mailHost As String = "localhost"
    Private _mailPort As String = "25"
    Private _mailUsername As String = ""
    Private _mailPassword As String = ""

    Private _activeTable As String = "Vorgaenge"
    ''' <summary>
    ''' Names the table whose current record's Email field is the recipient and the fallback sender;
    ''' it is exposed through the Table property and, unlike _activeTable, has no default.
    ''' </summary>
    Private _table As String
    Private _isGeneric As Boolean = False

    Private _layoutPath As String
    Private _templatePath As String
    Private _fullConfigFile As String

#End Region

#Region "Properties"
    Public Property ActiveTable() As String
        Get
            Return _activeTable
        End Get
        Set(ByVal value As String)
            _activeTable = value
        End Set
    End Property

    Public Property Table() As String
        Get
            Return _table
        End Get
        Set(ByVal value As String)
            _table = value
        End Set
    End Property


#End Region

#Region "Page Events"

    ''' <summary>
    ''' Format : [HH:mm:ss.FFFF][Thread:THREAD][Level] User: Class Method --> Message Exception
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(ctl_SendMailAdressen))

#Region "Page_Load"
    ''' <summary>
    ''' Session objects are read under a lock so that parallel requests of one session get a
    ''' matching server and database pair. LoadConfig runs only after the database is set. An
    ''' ApplicationException is only logged, while any other exception also shows its message.
    ''' </summary>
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

            LoadConfig()
        Catch ex As ApplicationException
            If _logger.IsFatalEnabled Then
                _logger.Fatal("ApplicationException", ex)
            End If
        Catch ex As Exception
            If _logger.IsFatalEnabled Then
                _logger.Fatal("Exception", ex)
            End If
            ShowError(ex.Message, Page, False, False)
        End Try
    End Sub
#End Region

#End Region

#Region "Functions"

#Region "Read configuration"

    Private Sub LoadConfig()
        Dim xmlDoc As XmlTextReader = Nothing
        Dim ms As MemoryStream

        Try
            ' If a session value is missing, ToString throws here; the catch below swallows it and
            ' the field defaults stay.
            _isGeneric = CType(ReadSession("mGeneric"), Boolean)
            _layoutPath = ReadSession("mLayoutPath").ToString
            _templatePath = ReadSession("mTemplatePath").ToString
            _fullConfigFile = _layoutPath + "\" + "config.xml"

            xmlDoc = Nothing

            ' Generic mode reads config.xml from the layout folder; otherwise the XML comes from
            ' the global resource Config in Static, turned into UTF-8 bytes.
            If _isGeneric Then
                xmlDoc = New XmlTextReader(_fullConfigFile)
            Else
                ms = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(GetGlobalResourceObject("Static", "Config")), False)
                xmlDoc = New XmlTextReader(ms)
            End If
            ' With no resolver, DTDs or external entities referenced by the XML are not fetched.
            xmlDoc.XmlResolver = Nothing

            With xmlDoc
                ' A single forward pass in which ReadString takes an element's text; if an element
                ' appears twice, the later value wins.
                While .Read
                    If .NodeType = XmlNodeType.Element And .Name = "MailMethod" Then
                        _mailMethod = .ReadString
                    End If
                    If .NodeType = XmlNodeType.Element And .Name = "MailHost" Then
                        _mailHost = .ReadString
                    End If
                    If .NodeType = XmlNodeType.Element And .Name = "MailPort" Then
                        _mailPort = .ReadString
                    End If
                    If .NodeType = XmlNodeType.Element And .Name = "MailUsername" Then
                        _mailUsername = .ReadString
                    End If
                    If .NodeType = XmlNodeType.Element And .Name = "MailPassword" Then
                        _mailPassword = .ReadString
                    End If
                End While
            End With

            xmlDoc.Close()
            xmlDoc = Nothing
        Catch xmlEx As XmlException
            'do nothing, use default values
        Catch ex As Exception
            'und hier auch
        Finally
            'just be sure
            If Not xmlDoc Is Nothing Then xmlDoc.Close()
        End Try

    End Sub

#End Region

#Region "Init Database"

    ''' <summary>
    ''' Opens the database once and stores server and database in session, so that later requests
    ''' reuse them through Page_Load.
    ''' </summary>
    Private Sub InitDatabase()
        _server = New ServerClass
        _database = _server.Open("C:\orgdb50\braraVioCRM2010-Professional.odb", "ADMIN", "")

        SyncLock Session
            Session.Item("mServer") = _server
            Session.Item("mDatabase") = _database
        End SyncLock
    End Sub
#End Region

#End Region

#Region "Grid"
    ''' <summary>
    ''' Runs only on first load: it pre-selects row 0 so the selection check in btnOk_Click passes
    ''' without a click, and on postbacks the user's choice is kept.
    ''' </summary>
    Private Sub gvProcesses_DataBound(ByVal sender As Object, ByVal e As EventArgs) Handles gvProcesses.DataBound
        '-- select first row, if it is the first call
        If Page.IsPostBack Then Return
        If gvProcesses.SelectedItems.Count = 0 AndAlso gvProcesses.Items.Count > 0 Then
            gvProcesses.Items(0).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' The grid always gets exactly one row, the record the active table is positioned on. Its
    ''' recordoid column is the data key btnOk_Click reads back to find the record again.
    ''' </summary>
    Private Sub gvProcesses_NeedDataSource(ByVal source As System.Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles gvProcesses.NeedDataSource
        Try
            Dim dt = New DataTable
            Dim dr As DataRow
            Dim mTable As braraVio.Interop.DbServer.Table

            dt.Columns.Add(New DataColumn("process", GetType(String)))
            dt.Columns.Add(New DataColumn("start", GetType(DateTime)))
            dt.Columns.Add(New DataColumn("recordoid", GetType(String)))

            mTable = _database.Tables(_activeTable)

            dr = dt.NewRow
            dr("process") = mTable.Fields("Betreff").Value
            dr("start") = mTable.Fields("Start").Value
            dr("recordoid") = mTable.RecordOid

            dt.Rows.Add(dr)
            mTable = Nothing
            gvProcesses.DataSource = dt

        Catch ex As Exception
            If _logger.IsFatalEnabled Then
                _logger.Fatal("Exception while filling grid with processes", ex)
            End If
            ShowError(ErrorString.FatalError, Page, False, False)
        End Try
    End Sub
#End Region

#Region "Buttons"
    ''' <summary>
    ''' Each validation failure throws an ApplicationException that the final catch shows with its
    ''' own text, so nothing is written until all three checks pass.
    ''' </summary>
    Protected Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        Dim processOid As String
        Dim serializer As JavaScriptSerializer
        Dim useMailClient As Boolean = False

        Try
            '
            '-- check variables
            '
            If gvProcesses.SelectedItems.Count = 0 Then
                Throw New ApplicationException("no process selected")
            End If
            If String.IsNullOrEmpty(txtSubject.Text) Then
                Throw New ApplicationException("no subject")
            End If
            If String.IsNullOrEmpty(txtMessage.Text) Then
                Throw New ApplicationException("no message")
            End If

            '
            '-- First: create new process or get selected from grid
            '
            Dim mTable As braraVio.Interop.DbServer.Table

            mTable = _database.Tables(_activeTable)
            ' A non-empty new-process subject takes precedence over the grid selection: a default
            ' record is filled and inserted instead.
            If Not String.IsNullOrEmpty(txtProcessSubject.Text) Then
                '---- create new process
                mTable.Record = mTable.DefaultRecord()
                mTable.Fields("Betreff").Value = txtProcessSubject.Text
                mTable.Insert()
            Else
                '---- get selected in grid
                processOid = CType(gvProcesses.SelectedItems(0), GridDataItem).GetDataKeyValue("recordoid").ToString
                ' FindOid repositions the active table on the selected record; False means the
                ' record can no longer be found.
                If Not mTable.FindOid(processOid) Then
                    Throw New ApplicationException(ErrorString.RecordNotFound)
                End If
            End If

            '
            '-- Second: create new activity for selected process
            '
            Dim mActivityTable As braraVio.Interop.DbServer.Table

            ' The activity is inserted before any sending, so it stays saved even when delivery
            ' fails later.
            mActivityTable = _database.Tables("Aktivitaeten")
            mActivityTable.Record = mActivityTable.DefaultRecord()
            mActivityTable.Fields("Typ").Value = "E-Mail"
            mActivityTable.Fields("Betreff").Value = txtSubject.Text
            mActivityTable.Fields("Memo").Value = txtMessage.Text
            mActivityTable.Insert()
            mActivityTable = Nothing
            mTable = Nothing

            serializer = New JavaScriptSerializer


            '
            '-- finally: send mail / use default mail program
            useMailClient = False
            If _mailMethod = "smtplocal" Then
                Dim mailSender As String = String.Empty

                Try
                    ' The sender is the current user's EMail property; if reading it throws, the
                    ' recipient's own address from Table is used as the sender.
                    mailSender = _database.Users.CurrentUser.PublicProperties("EMail").Value
                Catch ex As Exception
                    mailSender = CStr(_database.Tables(Table).Fields("Email").Value)
                End Try

                Try
                    '---- send from system account
                    Using smtp As New System.Net.Mail.SmtpClient(_mailHost, _mailPort)
                    ' Credentials are set only when a username is configured; otherwise the client
                    ' sends without authentication.
                    If Not String.IsNullOrEmpty(_mailUsername) Then
                        smtp.Credentials = New System.Net.NetworkCredential(_mailUsername, _mailPassword)
                    End If
                    Using mail As New MailMessage(mailSender, _database.Tables(Table).Fields("Email").Value)

                    mail.SubjectEncoding = Text.Encoding.UTF8
                    mail.BodyEncoding = Text.Encoding.UTF8
                    mail.IsBodyHtml = False
                    mail.Priority = MailPriority.Normal

                    mail.Body = txtMessage.Text
                    mail.Subject = txtSubject.Text

                    smtp.Send(mail)
                    ' This is set only after Send returns, so a failure leaves it False and the
                    ' mailto fallback below still runs after the error is shown.
                    useMailClient = True
                    End Using
                    End Using
                Catch ex As Exception
                    If _logger.IsErrorEnabled Then _logger.Error("Exception while sending email", ex)
                    ShowError(String.Format(ErrorString.ErrorEmail, ex.Message), Page, False, False)
                End Try
            End If

            ' The address is JavaScript-encoded for the quoted string, and subject and body are
            ' URL-encoded. UrlEncode turns spaces into "+", which mailto clients show literally,
            ' so each "+" becomes "%20": "Hallo Welt" gives "Hallo+Welt" and then "Hallo%20Welt".
            ' A literal "+" in the text is already "%2B" and is left alone.
            If Not useMailClient Then
                '---- send email from outlook or thunderbird
                ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "sendemail", "location.href='mailto:" & HttpUtility.JavaScriptStringEncode(CStr(_database.Tables(Table).Fields("Email").Value)) & "?subject=" & HttpUtility.UrlEncode(txtSubject.Text).Replace("+", "%20") & "&body=" & HttpUtility.UrlEncode(txtMessage.Text).Replace("+", "%20") & "';", True)
            End If

            '---- parent window should reload itself
            ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "OkClose", "window.opener.location.href=window.opener.location.href;window.close();", True)
        Catch aEx As ApplicationException
            ShowError(aEx.Message, Page, False, False)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while saving new activity", ex)
            ' For COM errors from the database, the name of the field behind the active table's
            ' last save error is appended when known; any other unexpected error shows only the
            ' generic message.
            If TypeOf ex Is COMException Then
                Dim oleEx As COMException = ex
                If Not _database.Tables(_activeTable).LastSaveErrorField Is Nothing Then
                    ShowError(oleEx.Message & "Feld: " & _database.Tables(_activeTable).LastSaveErrorField.Name, Page, False, False)
                Else
                    ShowError(oleEx.Message, Page, False, False)
                End If
            Else
                ShowError(ErrorString.FatalError, Page, False, False)
            End If
        End Try
    End Sub

#End Region

End Class
End Namespace
