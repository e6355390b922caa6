' Signs a user in to a database chosen from the folders under Templates, and signs them out when
' the page is requested with a non-empty logout query value. Page_Load creates the server
' component, sets up the application-wide user counter and, on the first request only, fills the
' database list and restores the username and database from cookies. A login click runs
' CheckDatabase, CheckInput and DoLogin in that order. DoLogin reads the folder's config.xml to
' find the database file, opens it, checks the license, stores the opened objects and paths in
' Session, and redirects on. DoLogout reads those same Session entries back to close and release
' them, and lowers the counter that DoLogin raised.
Option Explicit On

Imports log4net
Imports System.Xml
Imports System.IO
Imports System.Web
Imports System.Drawing
Imports Telerik.Web.UI

Namespace braraVio.Web
Partial Public Class login
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Per-request references. They carry over between requests only through the Session keys
    ''' "mServer" and "mDatabase" that DoLogin writes and DoLogout reads.
    ''' </summary>
    Private _server As braraVio.Interop.DbServer.VersionIndependentServer
    Private _database As braraVio.Interop.DbServer.Database
    ''' <summary>
    ''' One logger is shared by all instances of the page. The log4net context properties set in
    ''' Page_Load are attached to each message it writes.
    ''' </summary>
    Private Shared ReadOnly _logger As ILog = LogManager.GetLogger(GetType(login))

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' These log4net context values tag every log line of this request with the session, and
        ' mark it as anonymous with no workspace, because no one is signed in on this page yet.
        LogicalThreadContext.Properties("Session") = Session.SessionID
        LogicalThreadContext.Properties("Username") = "anonymous"
        LogicalThreadContext.Properties("WorkspaceGroup") = String.Empty
        LogicalThreadContext.Properties("Workspace") = String.Empty

        If _logger.IsDebugEnabled Then
            _logger.Debug("Page load")
        End If

        'check for logout
        If Not String.IsNullOrEmpty(Me.Request.QueryString("logout")) Then
            ' DoLogout ends by redirecting to this page without the query. The default Redirect
            ' ends the response, so the rest of this load does not run for a logout request.
            DoLogout()
        End If

        'Have to set notice and errortext visible/invisible here, because it (error) 
        'can occur in eighter page_load, page_prerender event or ajax panel which serves 
        'the dropdownbox
        HideError()
        ' Runs on every load, so the optional notice from web.config is shown again after each
        ' postback.
        ShowNotice()
        'Initialise orgDbServer component
        Try
            If _logger.IsDebugEnabled Then
                _logger.Debug("Initialising orgDbServer")
            End If
            ' A new server component is created on each load. If creating it fails, _server stays
            ' Nothing and all inputs are disabled, so no later step can call it.
            _server = New braraVio.Interop.DbServer.VersionIndependentServer
        Catch ex As Exception
            If _logger.IsFatalEnabled Then
                _logger.Fatal("Exception while initialising orgDbServer", ex)
            End If
            ShowError(braraVio.Web.Resources.ErrorString.CanNotLoadOrgDbServer)
            btnLogin.Enabled = False
            btnCancel.Enabled = False
            txtUsername.Enabled = False
            txtPassword.Enabled = False
            cboDatabase.Enabled = False
            ' Leaving here skips the counter setup, the labels and the database list. PreRender
            ' then sees an empty list, but it adds no second message because the error label is
            ' already visible.
            Exit Sub
        End Try
        'Initialise online user counter
        If (CType(Application("User"), Object) Is Nothing) Then
            ' The counter is created only once per application, starting at 0. AddUser and
            ' RemoveUser later change it under the same lock.
            Application.Lock()
            Application("User") = 0
            Application.UnLock()
        End If

        'Display user online
        lblbraraVioWebVersion.Text = String.Format(lblbraraVioWebVersion.Text, _server.Version)
        lblUserOnline.Text = String.Format(lblUserOnline.Text, Application("User"))

        'Fill Form, if necessary => here, or in ajaxmanager_ajaxarequest
        If Not Page.IsPostBack Then
            ' The list is filled before the cookie values are read, so the stored database value
            ' can match an existing item when it is selected.
            FillComboDatabase()
            ''Get user settings and save them
            Try
                'Get cookie values
                chkSave.Checked = True

                ' Cookie values were UrlEncoded when DoLogin wrote them, so they are decoded here.
                ' A missing cookie leaves the field as it is.
                Dim apptmp As HttpCookie
                apptmp = Request.Cookies("OSWEBCL_Username")
                If apptmp Is Nothing = False Then
                    txtUsername.Text = HttpContext.Current.Server.UrlDecode(apptmp.Value)
                End If
                apptmp = Request.Cookies("OSWEBCL_Database")
                If apptmp Is Nothing = False Then
                    ' If the stored value matches no current template folder, the selection stays
                    ' unchanged. A failure here is only logged as a warning and does not stop the
                    ' page from loading.
                    cboDatabase.SelectedValue = HttpContext.Current.Server.UrlDecode(apptmp.Value)
                End If
            Catch ex As Exception
                If _logger.IsWarnEnabled Then
                    _logger.Warn("Exception while loading cookie values", ex)
                End If
            End Try
        End If
    End Sub

    Private Sub ShowNotice()
        'If xml tag exists then show it
        Try
            If (_logger.IsDebugEnabled()) Then
                _logger.Debug("Displaying noticetext from web.config")
            End If
            'Show noticetext if available
            If Not String.IsNullOrEmpty(System.Configuration.ConfigurationManager.
                AppSettings("LoginScreenNoticeText")) Then
                ' The notice label becomes visible only when the setting is non-empty. Otherwise
                ' it keeps the visibility it has in the markup.
                lblNoticeMessage.Text = System.Configuration.ConfigurationManager.
                    AppSettings("LoginScreenNoticeText")
                lblNoticeMessage.Visible = True
            End If
        Catch ex As Exception
            If _logger.IsWarnEnabled Then
                _logger.Warn("Exception", ex)
            End If
        End Try
    End Sub

    Private Sub DoLogout()
        If _logger.IsDebugEnabled Then
            _logger.Debug("Logging out current user")
        End If
        ' Any failure while closing or releasing moves on to the next statement, so the session is
        ' always cleared and the counter decremented for a logged-in session.
        On Error Resume Next
        Dim wasLoggedIn As Boolean = False
        SyncLock Session.SyncRoot
            ' The Login flag is read before the session is cleared, because it decides later
            ' whether the online counter is lowered.
            wasLoggedIn = CBool(Session("Login"))
            _server = CType(Session("mServer"), braraVio.Interop.DbServer.VersionIndependentServer)
            _database = CType(Session("mDatabase"), braraVio.Interop.DbServer.Database)
        End SyncLock

        If _database Is Nothing = False Then
            _database.Close()
        End If
        If _database Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(_database) Then
            ' ReleaseComObject returns the remaining reference count, so looping until it reaches
            ' 0 drops every reference this runtime holds to the COM object.
            While (System.Runtime.InteropServices.Marshal.ReleaseComObject(CObj(_database)) <> 0)
            End While
        End If
        If _server Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(_server) Then
            While (System.Runtime.InteropServices.Marshal.ReleaseComObject(CObj(_server)) <> 0)
            End While
        End If

        _server = Nothing
        _database = Nothing

        ' Clear and RemoveAll empty the session state now, and Abandon ends the session once the
        ' request is over, so the next request starts with a new session.
        SyncLock Session
            Session.Clear()
            Session.RemoveAll()
        End SyncLock
        Session.Abandon()

        ' Forcing a collection and waiting for finalizers lets the released COM wrappers be
        ' finalized before the redirect.
        GC.Collect()        'Garbage-Collector force
        GC.WaitForPendingFinalizers()

        ' Only a session that DoLogin marked as logged in lowers the counter. A logout link opened
        ' without signing in leaves the count unchanged.
        If wasLoggedIn Then
            RemoveUser()
        End If
        'Umleiten auf Anmeldeseite
        Response.Redirect("login.aspx")
    End Sub

    ''' <summary>
    ''' This function fills the combobox with the subdirectories of the Templates-Directory
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillComboDatabase()
        ' GetDirectories returns full paths. Each one is split on the platform's separator, and
        ' its last piece is used as the folder name.
        Dim DirsTemplates() As String
        Dim strTemp() As String
        Dim strActPath As String

        Try
            If (_logger.IsDebugEnabled()) Then
                _logger.Debug("Filling database combobox")
            End If
            'Get all subdirs in Templates-Directory
            cboDatabase.Items.Clear()
            If _logger.IsDebugEnabled Then
                _logger.DebugFormat("Checking {0} for templates", Server.MapPath("Templates/"))
            End If
            ' A missing Templates folder is reported as an ApplicationException, so the first
            ' Catch below disables the form and shows that specific message.
            If Directory.Exists(Server.MapPath("Templates/")) = False Then
                Throw New ApplicationException(braraVio.Web.Resources.ErrorString.DatabaseTemplateDirectoryNotFound)
            End If
            DirsTemplates = Directory.GetDirectories(Server.MapPath("Templates/"))
            'Now split to get only the name
            For Each dir As String In DirsTemplates
                strTemp = Split(dir, IO.Path.DirectorySeparatorChar)
                ' Example: a folder ending in Templates/Demo gives the item text "Demo" and the
                ' value "Templates/Demo". DoLogin later passes that value to MapPath.
                strActPath = "Templates/" + strTemp(UBound(strTemp))
                ' Folders named ".svn" and "_svn" are skipped, so they never appear as choices.
                If strTemp(UBound(strTemp)) <> ".svn" And strTemp(UBound(strTemp)) <> "_svn" Then
                    cboDatabase.Items.Add(New Telerik.Web.UI.RadComboBoxItem(strTemp(UBound(strTemp)), strActPath))
                    If _logger.IsInfoEnabled Then
                        _logger.InfoFormat("Adding ""{0}"" to database combobox", strTemp(UBound(strTemp)))
                    End If
                End If
            Next
        Catch ex As ApplicationException
            DisableControls()
            ShowError(ex.Message)
            If _logger.IsErrorEnabled Then
                _logger.Error(String.Format("Templates directory not found => {0}", Server.MapPath("Templates/")), ex)
            End If
            Exit Sub
        Catch ex As Exception
            If _logger.IsFatalEnabled Then
                _logger.Fatal("Exception while filling database combobox", ex)
            End If
            ShowError(braraVio.Web.Resources.ErrorString.FatalError)
            Exit Sub
        End Try
    End Sub

    Private Sub HideError()
        If _logger.IsDebugEnabled Then
            _logger.Debug("Hiding error label and resetting label colors")
        End If
        lblErrorMessage.Visible = False
        'Message labels reset colours - no error!
        lblUsername.ForeColor = Color.Black
        lblDatabase.ForeColor = Color.Black
    End Sub

    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        Try

            If _logger.IsDebugEnabled Then
                _logger.Debug("Login clicked")
            End If
            ' The order matters: a missing database selection is reported before a missing
            ' username. ApplicationException messages are shown to the user as they are, while any
            ' other exception shows only the generic error, with the details written to the log.
            CheckDatabase()
            CheckInput()
            DoLogin()
        Catch ex As ApplicationException
            If _logger.IsWarnEnabled Then
                _logger.Warn("Error while logging in", ex)
            End If
            ShowError(ex.Message)
            Exit Sub
        Catch ex As Exception
            If _logger.IsFatalEnabled Then
                _logger.Fatal("Exception while logging in", ex)
            End If
            ShowError(braraVio.Web.Resources.ErrorString.FatalError)
            Exit Sub
        End Try
    End Sub

    Private Function GetDatabasePath(filename As String) As String
        Dim databasepath As String = String.Empty
        Dim ss As XmlNodeList

        Try
            If _logger.IsDebugEnabled Then
                _logger.DebugFormat("Try reading database filepath from config: {0}", filename)
            End If
            'Get dbfile content as XmlDocument
            Dim databaseXml As XmlDocument = WebSupport.LoadXmlDocumentFromFile(filename)
            ' Only the first Config element counts, and the path is the trimmed text of its first
            ' child node.
            ss = databaseXml.GetElementsByTagName("Config")
            For Each S As XmlElement In ss
                databasepath = S.ChildNodes.Item(0).InnerText.Trim
                Exit For
            Next
        Catch ex As Exception
            Throw
        Finally
            ' The Finally block runs even when loading fails. An empty path therefore always ends
            ' in this exception, which names the selected template and replaces any earlier one.
            If String.IsNullOrEmpty(databasepath) Then
                Throw New Exception(String.Format(braraVio.Web.Resources.ErrorString.ConfigXmlNoDatabasePath, cboDatabase.SelectedValue))
            End If
        End Try
        'Return result
        GetDatabasePath = databasepath
    End Function

    Private Sub AddUser()
        Try
            If _logger.IsDebugEnabled Then
                _logger.Debug("Updating logged in users counter")
            End If
            'Change value
            Application.Lock()
            ' The counter is stored as Object and increased with late binding. It is changed under
            ' the application lock so that parallel logins do not lose updates.
            Application("User") = CType(Application("User"), Object) + 1
            Application.UnLock()
        Catch ex As Exception
            If _logger.IsWarnEnabled Then
                _logger.Warn("Exception while updating users counter", ex)
            End If
        End Try
    End Sub

    Private Sub RemoveUser()
        Try
            If _logger.IsDebugEnabled Then
                _logger.Debug("Updating logged in users counter")
            End If
            'Change value
            Application.Lock()
            ' A missing counter, or one already below 1, is reset to 0, so the count never goes
            ' negative.
            If Application("User") Is Nothing = False AndAlso Application("User") >= 1 Then
                Application("User") = CType(Application("User"), Object) - 1
            Else
                Application("User") = 0
            End If
            Application.UnLock()
        Catch ex As Exception
            If _logger.IsWarnEnabled Then
                _logger.Warn("Exception while updating users counter", ex)
            End If
        End Try
    End Sub

    Private Function CheckLicense(database As braraVio.Interop.DbServer.Database, ByRef errorString As String, ByRef bGeneric As Boolean) As Boolean
        If _logger.IsDebugEnabled Then
            _logger.Debug("Checking licence")
        End If
        Dim blnRet As Boolean
        Dim strMessage As String = String.Empty
        Dim [license] As braraVio.Interop.DbServer.License
        If Not database Is Nothing Then
            blnRet = False
            ' Demo and Ferien license types allow the login at once and set bGeneric, without
            ' looking up the OSWEBCL license.
            If CType(database.LicenseType, braraVio.Interop.DbServer.OrgDbLicenseEnum) = braraVio.Interop.DbServer.OrgDbLicenseEnum.OrgDbLicenseDemo Or CType(database.LicenseType, braraVio.Interop.DbServer.OrgDbLicenseEnum) = braraVio.Interop.DbServer.OrgDbLicenseEnum.OrgDbLicenseFerien Then
                'Wenn Demo-Lizenz vorhanden ist dann über alle Login's freischalten
                blnRet = True
                bGeneric = True
            Else
                'Lizenzschlüssel auslesen
                On Error Resume Next
                ' If this lookup fails, execution continues with [license] still Nothing, and the
                ' message becomes LicenceNotFound.
                [license] = database.Licenses("OSWEBCL")
                If Not [license] Is Nothing Then
                    'Versuchen einzutragen
                    On Error Resume Next
                    [license].Login()
                    ' Err.Number now holds the result of license.Login(). Zero means success, a
                    ' few known numbers map to specific resource messages, and any other number is
                    ' shown in hex inside LicenceError.
                    Select Case Err.Number
                        Case 0
                            blnRet = True
                        Case &H80045011
                            strMessage = braraVio.Web.Resources.ErrorString.LicenceWrongNumber
                        Case &H80045004
                            strMessage = braraVio.Web.Resources.ErrorString.LicenceWrongVersion
                        Case &H8004500B
                            strMessage = braraVio.Web.Resources.ErrorString.LicenceNotForYou
                        Case &H80045010
                            strMessage = String.Format(braraVio.Web.Resources.ErrorString.LicenceExpired, [license].ValidUntil)
                        Case Else
                            strMessage = String.Format(braraVio.Web.Resources.ErrorString.LicenceError, Hex(Err.Number()))
                    End Select
                    'OSWEBCL lizenz ok, aber kann es noch eine gültige Generic-Lizenz geben?
                    If blnRet Then
                        bGeneric = True
                    End If
                    '`Ende von OSWEBCL
                Else
                    strMessage = braraVio.Web.Resources.ErrorString.LicenceNotFound
                End If

                ' errorString is set only when there is a message. On success the caller's value
                ' is left unchanged.
                If Not String.IsNullOrEmpty(strMessage) Then
                    errorString = String.Format(braraVio.Web.Resources.ErrorString.LicenceMessage, strMessage)
                End If
            End If
        End If
        ' If database is Nothing, this returns the Boolean default of False and leaves errorString
        ' untouched.
        Return blnRet
    End Function

    ''' <summary>
    ''' Check for static mode-setting in config.xml file
    ''' XML tag is not available => False
    ''' Tag value is not true or false => False
    ''' </summary>
    ''' <param name="filename">config.xml</param>
    ''' <returns>True, when xml tag value is "True".</returns>
    ''' <remarks></remarks>
    Private Function CheckStaticModus(filename As String) As Boolean
        Dim staticmodus As Boolean = False
        Dim ss As XmlNodeList

        Try
            If _logger.IsDebugEnabled Then
                _logger.DebugFormat("Checking for static mode in file => {0}", filename)
            End If
            Dim Config_XML As XmlDocument = WebSupport.LoadXmlDocumentFromFile(filename)

            'File loaded and ready to work
            ss = Config_XML.GetElementsByTagName("Config")
            For Each S As XmlElement In ss
                ' The fourth child node of the first Config element holds the flag. CBool accepts
                ' "True" or "False" in any letter case, and any other text throws, which is caught
                ' below, so False is returned.
                staticmodus = CBool(S.ChildNodes.Item(3).InnerText.Trim)
                Exit For
            Next
        Catch ex As Exception
            If _logger.IsFatalEnabled Then
                _logger.Fatal("Exception while checking static mode", ex)
            End If
            ' An error here is also shown on the login page, but the calling DoLogin still goes on
            ' to redirect.
            ShowError(braraVio.Web.Resources.ErrorString.FatalError)
        End Try
        Return staticmodus
    End Function

    Private Sub GetDefaultFonts(configFile As String)
        ' Fetches the default fonts for this config file through CacheSupport, passing the page.
        Dim _DefaultFonts As DefaultFonts = CacheSupport.GetDefaultFonts(Page, configFile)
    End Sub

    Private Sub GetUserFonts(configFile As String)
        ' Fetches the user fonts for this config file through CacheSupport, passing the page. They
        ' come back as a list sorted by name.
        Dim _CalendarUserFonts As Generic.SortedList(Of String, BaseFont) = CacheSupport.GetUserFonts(Page, configFile)
    End Sub
    ''' <summary>
    ''' Lesen der OSWEBCL-Properties
    ''' </summary>
    ''' <param name="configFile">File, das die Properties enthält (config.xml)</param>
    ''' <remarks>
    ''' Ablauf:
    ''' 1.  Configdatei (XML) laden
    ''' 
    ''' 2.  Test auf Vorhandensein der Aufrufargumente
    ''' 
    ''' 2.1 Wenn in Config.xml "ClientDatabase"-Argumente (4.Argument) vorhanden sind, dann übernehmen
    ''' 
    ''' 3.  Sessionvariabale belegen
    '''   3.1     OSWEBCL_ + NAME = Wert  
    '''           z.B. OSWEBCL_CLIENTPICTURE = "Image/clientpicture.jpg"
    ''' </remarks>
    Private Sub GetOSWEBCLProperties(configFile As String)
        Dim xml As Xml.XmlDocument
        Dim Name As String
        Dim xmlNode As XmlNode
        Dim Value As String
        Try
            If File.Exists(configFile) = False Then
                Throw New FileNotFoundException("config file not found => " & configFile)
            End If
            'Kopfdaten einlesen
            xml = WebSupport.LoadXmlDocumentFromFile(configFile)
            ' The fifth child of the root element holds the properties. If the root has fewer than
            ' five children, Item(4) is Nothing and no session values are added.
            If xml.DocumentElement.ChildNodes.Item(4) Is Nothing = False Then
                For Each xmlNode In xml.DocumentElement.ChildNodes.Item(4).ChildNodes
                    Name = xmlNode.Name
                    Value = xmlNode.FirstChild.Value
                    ' The session key is the element name exactly as it appears, and the value is
                    ' the text of its first child. An element with no child throws, which stops
                    ' the loop, and only a log entry is written.
                    Session(Name) = Value
                Next
            End If
        Catch ex As Exception
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while reading web properties", ex)
            End If
        End Try
    End Sub

    Private Sub CheckDatabase()
        If (_logger.IsDebugEnabled()) Then
            _logger.Debug("Checking if database is selected")
        End If
        ' An empty SelectedValue means no template is chosen, for example after Cancel has set
        ' SelectedIndex to -1.
        If String.IsNullOrEmpty(cboDatabase.SelectedValue) Then
            Throw New ApplicationException(braraVio.Web.Resources.ErrorString.NoDatabaseSelected)
        End If
    End Sub

    Private Sub CheckInput()
        If (_logger.IsDebugEnabled()) Then
            _logger.Debug("Checking if username is entered")
        End If
        If String.IsNullOrEmpty(txtUsername.Text) Then
            ' The username label turns red to mark the field. HideError resets it to black on the
            ' next load.
            lblUsername.ForeColor = Color.Red
            Throw New ApplicationException(braraVio.Web.Resources.ErrorString.NoUsername)
        End If
    End Sub

    Private Sub DoLogin()
        Dim UseGenericLogin As Boolean
        Dim errorString As String = String.Empty
        Dim strLayoutPath As String = String.Empty
        Dim strConfigDBFile As String = String.Empty
        Dim strTemplatePath As String = String.Empty
        Dim strDatenbankFile As String = String.Empty

        UseGenericLogin = False
        strTemplatePath = cboDatabase.SelectedValue
        ' The combobox value, such as "Templates/Demo", is mapped to a physical folder, and that
        ' folder's config.xml is the source of every setting below.
        strLayoutPath = Server.MapPath(strTemplatePath)

        strConfigDBFile = IO.Path.Combine(strLayoutPath, "config.xml")

        ' This plain Exception is not an ApplicationException, so btnLogin_Click shows only the
        ' generic error, and the missing file appears only in the log.
        If File.Exists(strConfigDBFile) = False Then
            'Datei nicht gefunden => Anzeigen
            Throw New Exception(String.Format(braraVio.Web.Resources.ErrorString.ConfigXmlNotFound, cboDatabase.SelectedValue))
        End If

        strDatenbankFile = GetDatabasePath(strConfigDBFile)

        If File.Exists(strDatenbankFile) = False Then
            Throw New FileNotFoundException(String.Format("database file {0} not found", strDatenbankFile))
        End If
        'Try logging in
        Try
            If _logger.IsInfoEnabled Then
                _logger.DebugFormat("Try opening database at {0}", strDatenbankFile)
            End If
            ' Username and password are trimmed before opening the database, but the username
            ' cookie later stores the untrimmed text.
            _database = _server.Open(strDatenbankFile, txtUsername.Text.Trim, txtPassword.Text.Trim, braraVio.Interop.DbServer.OrgDbOpenEnum.OrgDbOpenNormal)
        Catch ex As System.Runtime.InteropServices.COMException

            Dim strMessage As String = String.Empty
            'Qualifizieren (Was für Meldung)
            strMessage = braraVio.Web.Resources.braraVioErrorCodes.ResourceManager.GetString(ex.ErrorCode.ToString().Replace("-", "_"))
            If String.IsNullOrEmpty(strMessage) Then
                strMessage = braraVio.Web.Resources.ErrorString.UnknownBraraVioErrorCode
            End If
            Throw New ApplicationException(
                String.Format(braraVio.Web.Resources.ErrorString.BraraVioErrorCode, ex.Message, strMessage))
        Catch ex As Exception
            Throw
        End Try
        ''Check license
        If Not CheckLicense(_database, errorString, UseGenericLogin) Then
            Throw New ApplicationException(errorString)
        End If
        ''As it is not demo version we can add a new user
        AddUser()
        SyncLock Session.SyncRoot
            If _logger.IsDebugEnabled Then
                _logger.Debug("Saving session values")
            End If
            ' Clearing first drops all values from any earlier session before the new login's
            ' objects and paths are stored.
            Session.RemoveAll()
            Session.Contents("Login") = True
            Session.Contents("mDatabase") = _database
            Session.Contents("mServer") = _server

            Session.Contents("mLayoutPath") = strLayoutPath
            Session.Contents("mTemplatePath") = strTemplatePath
            Session.Contents("mDatenbankFile") = strDatenbankFile
            ' Two keys hold the same database file path.
            Session.Contents("mDatabasePath") = strDatenbankFile

            'for deactivate load the workspace
            Session.Contents("FirstStart") = True

            'Allgemeines Login?
            Session.Contents("mGeneric") = False
            ' Not applies to the whole comparison, and And evaluates both sides, so
            ' CheckStaticModus is always called. mGeneric becomes True only when the license
            ' allowed generic login and the config's static flag is not True.
            If UseGenericLogin And Not CheckStaticModus(strConfigDBFile) = True Then
                Session.Contents("mGeneric") = UseGenericLogin
            End If
        End SyncLock

        'User settings
        If chkSave.Checked Then
            If _logger.IsDebugEnabled Then
                _logger.Debug("Saving cookie values")
            End If
            ''Cookies for Demo and Calendar
            Dim dtmCookieExpiration As DateTime = DateTime.Now
            ' A span of 168 hours makes both cookies last seven days from now.
            Dim timServerOffset As New TimeSpan(168, 0, 0)
            Dim aCookie As New HttpCookie("OSWEBCL_Database", HttpContext.Current.Server.UrlEncode(cboDatabase.SelectedValue))
            aCookie.Expires = dtmCookieExpiration.Add(timServerOffset)
            Response.Cookies.Add(aCookie)

            Dim aCookieUsername As New HttpCookie("OSWEBCL_Username", HttpContext.Current.Server.UrlEncode(txtUsername.Text))
            aCookieUsername.Expires = dtmCookieExpiration.Add(timServerOffset)
            Response.Cookies.Add(aCookieUsername)

        Else
            ' The cookies are dropped from this response and sent again already expired, so the
            ' browser discards any stored values.
            Response.Cookies.Remove("OSWEBCL_Database")
            Response.Cookies.Remove("OSWEBCL_Username")
            Dim expiredDatabase As New HttpCookie("OSWEBCL_Database")
            ' An expiry one day in the past tells the browser to delete any stored cookie of that
            ' name.
            expiredDatabase.Expires = DateTime.Now.AddDays(-1)
            Response.Cookies.Add(expiredDatabase)
            Dim expiredUsername As New HttpCookie("OSWEBCL_Username")
            expiredUsername.Expires = DateTime.Now.AddDays(-1)
            Response.Cookies.Add(expiredUsername)
        End If

        'Get default fonts
        GetDefaultFonts(strConfigDBFile)
        'Get user fonts
        GetUserFonts(strConfigDBFile)
        ' add the OSWEBCL-Properties to the Session
        ' eg. if db.config.webproperties contains a "CLIENTPICTURE"
        '     property, then the "CLIENTPICTURE" is added with OSWEBCL_
        '     OSWEBCL_CLIENTPICTURE = "pic/clientpicture.jpg"
        GetOSWEBCLProperties(strConfigDBFile)
        If _logger.IsDebugEnabled Then
            _logger.Debug("Redirecting to web application")
        End If
        'Test zu Redirect
        If CType(_database.LicenseType, braraVio.Interop.DbServer.OrgDbLicenseEnum) = braraVio.Interop.DbServer.OrgDbLicenseEnum.OrgDbLicenseDemo OrElse CType(_database.LicenseType, braraVio.Interop.DbServer.OrgDbLicenseEnum) = braraVio.Interop.DbServer.OrgDbLicenseEnum.OrgDbLicenseFerien Then
            ' Demo and Ferien licenses set these session flags for the pages that follow.
            Session("OSWEBCL_Demo") = True
            Session("OSWEBCL_DemoNotice") = True
        End If
        ' The config path is stored in the session through WebSupport under its own key, which is
        ' separate from the values written inside the lock above.
        WebSupport.WriteSession("__OSWEBCL_Config", strConfigDBFile)
        ' Passing False lets the response go on without ending the request, so no abort is raised
        ' inside the Try block of btnLogin_Click.
        Response.Redirect("generateFrames.aspx", False)
    End Sub

    Private Sub ShowError(message As String)
        ' Only one message is kept. A later call in the same request replaces the text of an
        ' earlier one.
        lblErrorMessage.Text = message
        lblErrorMessage.Visible = True
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        HideError()
        txtUsername.Text = String.Empty
        txtPassword.Text = String.Empty
        ' A SelectedIndex of -1 clears the database selection, and the inputs stay enabled.
        cboDatabase.SelectedIndex = -1
    End Sub

    Private Sub login_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' PreRender runs after load and the click events. Example: a Templates folder that holds
        ' only .svn leaves 0 items, so the form is disabled and NoDatabaseTemplates is shown,
        ' unless another error was already shown.
        If cboDatabase.Items.Count = 0 AndAlso Not lblErrorMessage.Visible Then
            DisableControls()
            ShowError(braraVio.Web.Resources.ErrorString.NoDatabaseTemplates)
        End If
    End Sub

    Private Sub DisableControls()
        cboDatabase.Enabled = False
        txtPassword.Enabled = False
        txtUsername.Enabled = False

        btnLogin.Enabled = False
        ' Unlike the server setup failure in Page_Load, this also disables the remember-me
        ' checkbox.
        chkSave.Enabled = False
        btnCancel.Enabled = False
    End Sub
    ''' <summary>
    ''' Fängt JavaScript Javascript Fehler ab
    ''' </summary>    
    ''' <remarks></remarks>
    Private Sub RadScriptManager1_AsyncPostBackError(sender As Object, e As System.Web.UI.AsyncPostBackErrorEventArgs) Handles scriptManager2.AsyncPostBackError
        If _logger.IsFatalEnabled Then
            _logger.Fatal("Exception while postback", e.Exception)
        End If
        ' The client receives only the generic error text for a failed async postback, while the
        ' real exception goes to the log.
        scriptManager2.AsyncPostBackErrorMessage = braraVio.Web.Resources.ErrorString.FatalError
    End Sub
End Class
End Namespace
