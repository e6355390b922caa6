Imports braraVio.Interop.DbServer
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports braraVio.Web.Resources
Imports log4net
Namespace braraVio.Web
Partial Public Class SendSms
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared by all instances of the page; every logging call below first checks the matching
    ''' Is...Enabled flag, so messages are only built when that level is on.
    ''' </summary>
    Private Shared ReadOnly _logger As ILog = LogManager.GetLogger(GetType(SendSms))

#Region "Members"

    Private _server As Object

    ''' <summary>
    ''' Gives the page the expression parser, the current user's stored properties and the tables;
    ''' every handler after Page_Load needs it to be set, because ReadInitialSessionValues runs
    ''' again on each request.
    ''' </summary>
    Private _database As Database

    ''' <summary>
    ''' These four hold the query-string arguments and start empty; CheckArguments fills them on
    ''' every request, postbacks included, so the button handlers can read them.
    ''' </summary>
    Private _txt As String = String.Empty
    Private _num As String = String.Empty
    Private _recordOid As String = String.Empty
    Private _table As String = String.Empty

#End Region

#Region "Page Events"

    ''' <summary>
    ''' The order matters: the login is checked before the configuration objects are read, and the
    ''' arguments are read before SetDefaultValues, which evaluates _num and _txt through _database.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try

            CheckLogin()

            ReadInitialSessionValues()

            CheckArguments()

            SetDefaultValues()

        Catch ex As ApplicationException

            If _logger.IsWarnEnabled Then
                _logger.Warn("Error while loading page", ex)
            End If

            ' Only ApplicationException messages, such as the not-logged-in message from
            ' CheckLogin, are shown as they are; then the popup window closes itself.
            ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "login", "alert('" & ex.Message & "');window.close();", True)

        Catch ex As Exception

            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while loading page", ex)
            End If

            ' Any other exception ends here, including the NullReferenceException that
            ' CheckArguments throws for a missing parameter, so the user sees only the generic
            ' fatal-error text.
            ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "login", "alert('" & ErrorString.FatalError & "');window.close();", True)

        End Try

    End Sub

#End Region

#Region "Methods"

    Private Sub CheckLogin()

        If _logger.IsDebugEnabled Then
            _logger.Debug("Checking if user is logged in")
        End If

        ' A missing "Login" session value and a value of False are both refused; the Is Nothing
        ' test comes first, so CBool is never applied to Nothing.
        If WebSupport.ReadSession("Login") Is Nothing OrElse CBool(WebSupport.ReadSession("Login")) = False Then
            Throw New ApplicationException(ErrorString.UserNotLoggedIn)
        End If

        If _logger.IsDebugEnabled Then
            _logger.Debug("User is logged in")
        End If

    End Sub

    Private Sub ReadInitialSessionValues()

        If _logger.IsDebugEnabled Then
            _logger.Debug("Reading initial session values")
        End If

        ' Get server object out of global configuration
        _server = WebSupport.GetBraravioServerObject()
        ' Get database object out of global configuration
        _database = WebSupport.GetBraravioDatabaseObject()

    End Sub

    ''' <summary>
    ''' Each of table, recordoid, txt and num must be present and non-empty; the first missing one
    ''' throws, so any later ones are not checked.
    ''' </summary>
    Private Sub CheckArguments()

        If String.IsNullOrEmpty(Request.QueryString("table")) Then
            Throw New NullReferenceException("table is null")
        Else
            _table = Request.QueryString("table")
        End If

        If String.IsNullOrEmpty(Request.QueryString("recordoid")) Then
            Throw New NullReferenceException("recordoid is null")
        Else
            _recordOid = Request.QueryString("recordoid")
        End If

        If String.IsNullOrEmpty(Request.QueryString("txt")) Then
            Throw New NullReferenceException("txt is null")
        Else
            _txt = Request.QueryString("txt")
        End If

        If String.IsNullOrEmpty(Request.QueryString("num")) Then
            Throw New NullReferenceException("num is null")
        Else
            _num = Request.QueryString("num")
        End If

    End Sub

    Private Sub SetDefaultValues()

        ' Runs only on the first load, so on postbacks the values the user edited are kept and not
        ' overwritten by the stored ones.
        If Not Page.IsPostBack Then

            ' _num is not used as plain text: it is handed to the parser as a request, and the
            ' evaluated result is shown in the heading; sms_btn_ok_Click evaluates it again as the
            ' receiver.
            page_title.Text = "SMS an " & _database.Parser.CreateRequest(_num).Evaluate

            sms_text.Text = _database.Parser.CreateRequest(_txt).Evaluate

            sms_dt.SelectedDate = Date.Now

            Try
                ' The registration link ends with the user's EMail public property; if reading it
                ' throws, the link uses a fixed placeholder address instead.
                sms_register.NavigateUrl = "https://www.confidencepost.de/Account/Registration/A-D001-P005/" & _database.Users.CurrentUser.PublicProperties("EMail").Value
            Catch ex As Exception
                sms_register.NavigateUrl = "https://www.confidencepost.de/Account/Registration/A-D001-P005/ihre@email.adresse"
            End Try


            Try
                ' Each stored SMS setting is read in its own Try, so a missing property leaves
                ' only that control at its markup default and the rest still load.
                sms_username.Text = _database.Users.CurrentUser.PrivateProperties("FNewDocumentSmsUsername").Value
            Catch ex As Exception

            End Try

            Try
                sms_passwd.Text = _database.Users.CurrentUser.PrivateProperties("FNewDocumentSmsPassword").Value
            Catch ex As Exception

            End Try

            Try
                sms_type.Text = _database.Users.CurrentUser.PrivateProperties("FNewDocumentSmsType").Value
            Catch ex As Exception

            End Try

            Try
                sms_sender.Text = _database.Users.CurrentUser.PrivateProperties("FNewDocumentSmsSender").Value
            Catch ex As Exception

            End Try

            Try
                ' The stored value is assigned straight to Checked; if it is missing or cannot be
                ' converted, the box keeps its default.
                sms_approved.Checked = _database.Users.CurrentUser.PrivateProperties("FNewDocumentSmsApproval").Value
            Catch ex As Exception

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Checks the credentials with the SMS service before storing them; an empty or whitespace
    ''' return value means success, anything else is the error text to show.
    ''' </summary>
    Private Sub sms_btn_check_Click(sender As Object, e As EventArgs) Handles sms_btn_check.Click

        If String.IsNullOrWhiteSpace(sms_username.Text) OrElse String.IsNullOrWhiteSpace(sms_passwd.Text) Then
            WebSupport.ShowError("E-Mail-Adresse oder Passwort fehlt!", Page, False, False)
            Return
        End If

        Dim ReturnValue As String = ConfidenceSupport.CheckAuth(sms_username.Text, sms_passwd.Text)

        If Not String.IsNullOrWhiteSpace(ReturnValue) Then
            WebSupport.ShowError(ReturnValue, Page, False, False)
            Return
        End If

        ' The credentials are written to the user's private properties only after the check
        ' succeeds; SetDefaultValues prefills them from there on later visits.
        _database.Users.CurrentUser.PrivateProperties("FNewDocumentSmsUsername").Value = sms_username.Text
        _database.Users.CurrentUser.PrivateProperties("FNewDocumentSmsPassword").Value = sms_passwd.Text

        WebSupport.ShowError("Die Zugangsdaten wurden gespeichert.", Page, False, False)

    End Sub

    ''' <summary>
    ''' Runs the checks in order and stops at the first failure, then sends the message, and on
    ''' success stores the settings and may log an activity.
    ''' </summary>
    Private Sub sms_btn_ok_Click(sender As Object, e As EventArgs) Handles sms_btn_ok.Click
        Dim passwd, returnvalue, receiver As String

        'Einige Prüfungen
        If String.IsNullOrWhiteSpace(sms_text.Text) Then
            WebSupport.ShowError("Kein SMS-Text angegeben.", Page, False, False)
            Return
        End If

        passwd = sms_passwd.Text
        ' An empty password field falls back to the stored password, so a user who saved
        ' credentials before does not have to type the password again.
        If String.IsNullOrWhiteSpace(passwd) Then passwd = _database.Users.CurrentUser.PrivateProperties("FNewDocumentSmsPassword").Value

        If String.IsNullOrWhiteSpace(sms_username.Text) OrElse String.IsNullOrWhiteSpace(passwd) Then
            WebSupport.ShowError("Keine Zugangsdaten angegeben.", Page, False, False)
            Return
        End If

        ' Type index 1 is the only type that needs a sender text; for index 0 the sender is
        ' cleared further down before sending.
        If sms_type.SelectedIndex = 1 AndAlso String.IsNullOrWhiteSpace(sms_sender.Text) Then
            WebSupport.ShowError("Kein Absender angegeben.", Page, False, False)
            Return
        End If

        ' When an activity is wanted, a process row must be selected; gvProcesses_DataBound
        ' preselects the first row so this normally passes.
        If sms_create_activity.Checked AndAlso gvProcesses.SelectedItems.Count = 0 Then
            WebSupport.ShowError("Kein Vorgang für Aktivität gewählt.", Page, False, False)
            Return
        End If

        ' The same fallback as for the password, reversed: the stored username is used unless the
        ' field has text.
        Dim _username As String = _database.Users.CurrentUser.PrivateProperties("FNewDocumentSmsUsername").Value
        If Not String.IsNullOrWhiteSpace(sms_username.Text) Then _username = sms_username.Text

        Dim _sender As String = sms_sender.Text
        ' The receiver is evaluated from _num again at send time, not read back from the page
        ' title.
        receiver = _database.Parser.CreateRequest(_num).Evaluate
        If sms_type.SelectedIndex = 0 Then
            _sender = String.Empty
            sms_sender.Text = String.Empty
        End If

        ' The approval box is passed inverted, together with the date chosen in sms_dt.
        returnvalue = ConfidenceSupport.SendSMS(_username, passwd, receiver, _sender, sms_text.Text, Not sms_approved.Checked, sms_dt.SelectedDate)

        ' The preferences are stored only after a successful send, so a failed attempt leaves the
        ' saved values unchanged.
        If String.IsNullOrWhiteSpace(returnvalue) Then
            WebSupport.ShowError("SMS erfolgreich an das CONFIDENCE CENTER übergeben.", Page, False, False)
            _database.Users.CurrentUser.PrivateProperties("FNewDocumentSmsUsername").Value = _username
            _database.Users.CurrentUser.PrivateProperties("FNewDocumentSmsPassword").Value = passwd
            ' The type is stored as the selected item's text; SetDefaultValues later writes it
            ' back through sms_type.Text.
            _database.Users.CurrentUser.PrivateProperties("FNewDocumentSmsType").Value = sms_type.SelectedItem.Text
            _database.Users.CurrentUser.PrivateProperties("FNewDocumentSmsSender").Value = _sender
            _database.Users.CurrentUser.PrivateProperties("FNewDocumentSmsApproval").Value = sms_approved.Checked

            If sms_create_activity.Checked Then
                ' A new record is created from DefaultRecord, filled with subject, type and
                ' message, and inserted at the bottom of the activities table.
                With _database.Tables("Aktivitaeten")
                    .Record = .DefaultRecord
                    .Fields("Betreff").Value = "SMS an " & receiver
                    .Fields("Typ").Value = "SMS"
                    .Fields("Memo").Value = sms_text.Text
                    .Insert(OrgDbNavEnum.orgNavBottom)
                End With
            End If

            ' The popup closes only on success; on failure it stays open with the service's
            ' message so the user can correct the input.
            ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "close", "window.close();", True)
        Else
            WebSupport.ShowError(returnvalue, Page, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the sender box editable only for type index 1, which is the same index the send check
    ''' requires a sender for.
    ''' </summary>
    Private Sub sms_type_SelectedIndexChanged(sender As Object, e As EventArgs) Handles sms_type.SelectedIndexChanged
        If sms_type.SelectedIndex = 1 Then
            sms_sender.ReadOnly = False
            sms_sender.ForeColor = Drawing.Color.Black
        Else
            sms_sender.ReadOnly = True
            sms_sender.ForeColor = Drawing.Color.LightGray
        End If
    End Sub

    Private Sub gvProcesses_DataBound(sender As Object, e As EventArgs) Handles gvProcesses.DataBound

        ' Only on the first load, and only when the grid has rows and none is selected, the first
        ' row is selected as the default process.
        If Not Page.IsPostBack AndAlso gvProcesses.SelectedItems.Count = 0 AndAlso gvProcesses.Items.Count > 0 Then
            gvProcesses.Items(0).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Builds the grid's data by walking the processes table from GoTop to Eof, one record per
    ''' Skip(1), so afterwards the table is positioned at its end.
    ''' </summary>
    Private Sub gvProcesses_NeedDataSource(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles gvProcesses.NeedDataSource

        Try

            Dim dt As New DataTable
            dt.Columns.Add(New DataColumn("process", GetType(String)))
            dt.Columns.Add(New DataColumn("start", GetType(DateTime)))
            dt.Columns.Add(New DataColumn("recordoid", GetType(String)))

            With _database.Tables("Vorgaenge")

                .GoTop()

                While Not .Eof

                    Dim dr As DataRow = dt.NewRow
                    dr("process") = .Fields("Betreff").Value()
                    dr("start") = .Fields("Start").Value()
                    ' The record oid fills the "recordoid" column, which
                    ' gvProcesses_SelectedIndexChanged reads back as the row's data key.
                    dr("recordoid") = .RecordOid()

                    dt.Rows.Add(dr)

                    .Skip(1)

                End While

            End With

            gvProcesses.DataSource = dt

        Catch ex As Exception

            If _logger.IsFatalEnabled Then
                _logger.Fatal("Exception while filling grid with processes", ex)
            End If

            WebSupport.ShowError(ErrorString.FatalError, Page, False, False)

        End Try

    End Sub

    ''' <summary>
    ''' Empty input is ignored; otherwise a new process is inserted and Rebind raises NeedDataSource
    ''' again, so the new row appears in the list.
    ''' </summary>
    Private Sub btn_sms_new_process_Click(sender As Object, e As EventArgs) Handles btn_sms_new_process.Click
        If String.IsNullOrWhiteSpace(sms_new_activity.Text) Then Return

        With _database.Tables("Vorgaenge")
            .Record = .DefaultRecord
            .Fields("Betreff").Value = sms_new_activity.Text
            .Insert()
        End With

        sms_new_activity.Text = String.Empty

        gvProcesses.Rebind()
    End Sub

    Private Sub gvProcesses_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gvProcesses.SelectedIndexChanged

        Dim dataItem As Telerik.Web.UI.GridEditableItem
        ' Takes the first selected item, so exactly one row is expected to be selected when this
        ' event fires.
        dataItem = CType(gvProcesses.SelectedItems(0), Telerik.Web.UI.GridEditableItem)

        ' Eintrag in _database suchen
        Dim _guid As New Guid(dataItem.GetDataKeyValue("recordoid").ToString)
        ' Parsing and reformatting the key gives a fixed form:
        ' "0F8FAD5B-D9CB-469F-A165-70867728950E", with or without braces, becomes
        ' "{0f8fad5b-d9cb-469f-a165-70867728950e}", lower case and in braces.
        Dim oid As String = "{" & _guid.ToString & "}"

        With _database.Tables("Vorgaenge")
            ' Moves the processes table to the chosen record, which makes it the table's current
            ' record.
            .FindOid(oid)
        End With

    End Sub

#End Region

End Class
End Namespace
