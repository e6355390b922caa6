Imports braraVio.Web.Resources
Imports System.Web
Imports System.Web.UI

Imports log4net

Namespace braraVio.Web
Partial Public Class navibar
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' The logger is shared by every instance of the page. Each debug, warn and error call below
    ''' first checks the matching Is...Enabled flag, so the message is only built when that level is
    ''' switched on.
    ''' </summary>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(navibar))
#Region "Members"
    ''' <summary>
    ''' Page_Load fills these fields and FillAjaxNavibar reads them, so FillAjaxNavibar has to run
    ''' after Page_Load has set them.
    ''' </summary>
    Private _server As Object
    Private _database As Interop.DbServer.Database
    ''' <summary>
    ''' This flag picks where the menu definition comes from. True loads config.xml from the layout
    ''' folder. False parses the embedded Static2.Config and also keeps only a fixed set of group
    ''' and workspace names.
    ''' </summary>
    Private _isGeneric As Boolean = False

    ''' <summary>
    ''' The layout path is where config.xml is found. In generic mode the template path is the
    ''' prefix for workspace icons.
    ''' </summary>
    Private _layoutPath As String = String.Empty
    Private _templatePath As String = String.Empty

    Private _fullConfigFile As String = String.Empty
    ''' <summary>
    ''' This is set only on the first build in a session, when the "IsFirst" key is missing. The
    ''' first visible workspace uses it to write one redirect script and then clears it, so only one
    ''' redirect is written.
    ''' </summary>
    Private mFirstStart As Boolean = False
#End Region

    ''' <summary>
    ''' Load runs in this order: check the login, seed the session defaults, copy session values
    ''' into the fields, make sure config.xml exists, apply the WorkspaceGroup query value, then
    ''' build the panel. Any failure ends with a client alert and the top window sent to login.aspx.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Checking if user is logged in")
            ' If the login value is missing or false, an ApplicationException is thrown. The first
            ' Catch below then shows its message to the user.
            If ReadSession("Login") Is Nothing OrElse Not CBool(ReadSession("Login")) Then
                Throw New ApplicationException(ErrorString.UserNotLoggedIn)
            End If
            If _logger.IsDebugEnabled Then _logger.Debug("User is logged in")

            ' The default is "big". FillAjaxNavibar compares NavibarStyle with "big" to choose the
            ' icon layout, so new sessions start with icons until the context menu changes the
            ' style.
            If ReadSession("NavibarStyle") Is Nothing Then
                WriteSession("NavibarStyle", "big")
            End If

            If _logger.IsDebugEnabled Then _logger.Debug("Reading session values")
            ' CBool of Nothing is False in VB, so a session without mGeneric is treated as static
            ' mode.
            _isGeneric = CBool(ReadSession("mGeneric"))
            _layoutPath = ReadSession("mLayoutPath").ToString
            _templatePath = ReadSession("mTemplatePath").ToString
            _server = GetBraravioServerObject()
            _database = GetBraravioDatabaseObject()
            ' The user name is stored in the log4net logical thread context so that later log
            ' entries for this request can include it.
            log4net.LogicalThreadContext.Properties("Username") = _database.Users.CurrentUser.Name

            ' The path is joined with a backslash. For example, a layout path of C:\lay\x gives
            ' C:\lay\x\config.xml. The existence check below runs before the mode is looked at, so
            ' the file must exist even in static mode.
            _fullConfigFile = _layoutPath & "\config.xml"

            If _logger.IsDebugEnabled Then _logger.Debug("Checking for config.xml")
            If Not IO.File.Exists(_fullConfigFile) Then
                Throw New Exception(String.Format(ErrorString.ConfigXmlNotFound, _layoutPath))
            End If

            ' Both keys are seeded with empty strings, so the later selection comparisons read a
            ' string instead of Nothing.
            If ReadSession("WorkspaceGroup") Is Nothing Then
                WriteSession("WorkspaceGroup", "")
            End If

            If ReadSession("Workspace") Is Nothing Then
                WriteSession("Workspace", "")
            End If

            ' A non-empty WorkspaceGroup query value replaces the stored group. That stored group
            ' decides which group FillAjaxNavibar opens and selects.
            If Not String.IsNullOrEmpty(Request.QueryString("WorkspaceGroup")) Then
                WriteSession("WorkspaceGroup", Request.QueryString("WorkspaceGroup"))
            End If


            FillAjaxNavibar()

        Catch ex As ApplicationException
            If _logger.IsWarnEnabled Then _logger.Warn("Error while loading navibar", ex)
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "login", "alert('" & ex.Message & "'); top.location.href='login.aspx';", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while loading navibar", ex)
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "login", "alert('" & ErrorString.FatalError & "'); top.location.href='login.aspx';", True)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds radPanel1 from scratch. Each permitted, visible workspace group becomes a top-level
    ''' item with its workspaces as child items. After them come the alarm list (unless disabled),
    ''' the calendar and logout. Page_Load calls it, and so does the context-menu handler after a
    ''' style change.
    ''' </summary>
    Private Sub FillAjaxNavibar()
        If _logger.IsDebugEnabled Then _logger.Debug("Filling navibar with objects")

        ' Clearing first stops a second call in the same request, such as from
        ' radContext1_ItemClick, from adding the items twice.
        radPanel1.Items.Clear()

        Dim generateItem As Telerik.Web.UI.RadPanelItem
        Dim itemCounter As Integer

        Dim iconPath As String = String.Empty

        iconPath = _templatePath & "/Icons/"

        If Not _isGeneric Then
            iconPath = "Library/Images/Icons/Default/"
        End If

        Dim logout As Telerik.Web.UI.RadPanelItem

        Dim xmlConfig As System.Xml.XmlDocument

        ' The mode branch sets iconPath again. In generic mode the effective prefix is the
        ' template path plus "/Icons/"; in static mode it is the default icon folder.
        If _isGeneric Then
            If _logger.IsDebugEnabled Then _logger.Debug("Loading config.xml for generic mode")
            xmlConfig = WebSupport.LoadXmlDocumentFromFile(_fullConfigFile)
            iconPath = _templatePath & "/Icons/"

        Else
            If _logger.IsDebugEnabled Then _logger.Debug("Loading config.xml for static mode")
            xmlConfig = New System.Xml.XmlDocument()
            xmlConfig.LoadXml(Static2.Config)
            iconPath = "Library/Images/Icons/Default/"

        End If

        radPanel1.Width = System.Web.UI.WebControls.Unit.Parse("100%")

        itemCounter = 0
        If _logger.IsDebugEnabled Then _logger.Debug("Loading WorkspaceGroups")

        ' The groups are the children of the root element's fourth child node (index 3). In static
        ' mode only the group whose upper-cased name is KONTAKTE is kept.
        For Each workspacegroup As Xml.XmlNode In xmlConfig.DocumentElement.ChildNodes(3).ChildNodes
            Dim workspacegroupName As String = workspacegroup.Attributes("Name").Value

            If Not _isGeneric Then
                If workspacegroupName.ToUpper <> "KONTAKTE" Then Continue For
            End If

            If _logger.IsDebugEnabled Then _logger.DebugFormat("Found workspacegroup => {0}", workspacegroupName)

            Dim doContinue As Boolean = False

            ' A non-empty Permission attribute requires the current user to be a member of that
            ' database permission. An empty one lets everyone through. Any exception, including
            ' reading Value from a missing Permission attribute, leaves doContinue False, so the
            ' group is hidden.
            Try
                If Not String.IsNullOrEmpty(workspacegroup.Attributes("Permission").Value) Then
                    If _database.Permissions("" & workspacegroup.Attributes("Permission").Value & "").Users(Interop.DbServer.OrgDbMemberPermissionsEnum.OrgDbGetPermission).IsMember("" & _database.Users.CurrentUser.Name & "") Then
                        doContinue = True
                    End If
                Else
                    doContinue = True
                End If
            Catch ex As Exception
                _logger.Warn("Exception while checking persmission", ex)
            End Try


            If Not doContinue Then
                'no permission
                If _logger.IsDebugEnabled Then _logger.DebugFormat("No Permission for workspacegroup => {0}", workspacegroupName)
                Continue For
            End If

            Dim workspacegroupProperties As String = String.Empty
            If workspacegroup.Attributes("Properties") IsNot Nothing Then
                workspacegroupProperties = workspacegroup.Attributes("Properties").Value
            End If

            ' The check is a case-insensitive substring match. For example,
            ' Properties="Visible_=False;x" hides the group even if the user has permission.
            If workspacegroupProperties.ToLower.Contains("visible_=false") Then
                'dont show this group by intention
                Continue For
            End If

            Dim newitem1 As New Telerik.Web.UI.RadPanelItem()
            newitem1.PostBack = False


            ' On the first build in a session, the first group that passes the checks becomes the
            ' current group, and mFirstStart asks its first visible workspace to redirect.
            If ReadSession("IsFirst") Is Nothing Then
                WriteSession("IsFirst", False)
                mFirstStart = True
                WriteSession("WorkspaceGroup", workspacegroupName)
            End If

            ' itemCounter is still 0 only for the first group added to the panel.
            If itemCounter = 0 And ReadSession("Workspace") Is Nothing Then
                newitem1.Selected = True
                newitem1.Expanded = True
            End If

            Dim label1 As New System.Web.UI.WebControls.Label()
            Dim titleAttrib As Xml.XmlAttribute = workspacegroup.Attributes("Title")
            Dim titleAttribPrq As Xml.XmlAttribute = workspacegroup.Attributes("TitlePrq")


            Dim strTitlePrq As String = String.Empty

            ' Title rules: with no Title the Name is used; with Title only, the Title is used;
            ' with Title and TitlePrq, the TitlePrq expression is evaluated by the database
            ' parser. The Title remains the text when that expression is blank or its evaluation
            ' throws. TitlePrq is ignored when Title is missing.
            If titleAttrib IsNot Nothing Then
                label1.Text = titleAttrib.Value
                newitem1.Text = titleAttrib.Value

                If titleAttribPrq IsNot Nothing Then
                    strTitlePrq = titleAttrib.Value

                    If Not String.IsNullOrWhiteSpace(titleAttribPrq.Value) Then
                        Try
                            If _logger.IsDebugEnabled Then _logger.DebugFormat("Evaluating titlePrq => {0}", titleAttribPrq.Value)
                            strTitlePrq = _database.Parser.CreateRequest(titleAttribPrq.Value).Evaluate()
                            If _logger.IsDebugEnabled Then _logger.DebugFormat("Evaluated value => {0}", strTitlePrq)
                        Catch ex As Exception
                            _logger.Warn("Exception evaluating titlePrq", ex)
                        End Try
                    End If

                    label1.Text = strTitlePrq
                    newitem1.Text = strTitlePrq
                End If

            Else
                label1.Text = workspacegroupName
                newitem1.Text = workspacegroupName
            End If


            ' The group that matches the session WorkspaceGroup is opened and selected, so a
            ' reload keeps the current group expanded.
            If ReadSession("WorkspaceGroup") IsNot Nothing AndAlso ReadSession("WorkspaceGroup") = workspacegroupName Then
                newitem1.Selected = True
                newitem1.Expanded = True
            End If

            ' The workspaces are the children of the group's first child node. In static mode only
            ' ADRESSEN_ANSPRECHPARTNER and VORGAENGE are kept, compared in upper case.
            For Each workspace As Xml.XmlNode In workspacegroup.ChildNodes(0).ChildNodes
                Dim workspaceName As String = workspace.Attributes("Name").Value

                If Not _isGeneric Then
                    If workspaceName.ToUpper <> "ADRESSEN_ANSPRECHPARTNER" AndAlso workspaceName.ToUpper <> "VORGAENGE" Then
                        Continue For
                    End If
                End If


                If _logger.IsDebugEnabled Then _logger.DebugFormat("Found workspace => {0}", workspaceName)
                ' This uses the same permission rules as the group check. Here a visible_=false
                ' property also hides a workspace the user is allowed to see.
                Dim showWorkspace As Boolean = False
                Try
                    If Not String.IsNullOrEmpty(workspace.Attributes("Permission").Value) Then
                        If _database.Permissions("" & workspace.Attributes("Permission").Value & "").Users(Interop.DbServer.OrgDbMemberPermissionsEnum.OrgDbGetPermission).IsMember("" & _database.Users.CurrentUser.Name & "") Then
                            showWorkspace = True
                        End If
                    Else
                        showWorkspace = True
                    End If
                Catch ex As Exception
                    _logger.Warn("Exception while checking sub persmission", ex)
                End Try

                Dim workspaceProperties As String = String.Empty
                If workspace.Attributes("Properties") IsNot Nothing Then
                    workspaceProperties = workspace.Attributes("Properties").Value
                End If

                If workspaceProperties.ToLower.Contains("visible_=false") Then
                    showWorkspace = False
                End If

                If Not showWorkspace Then
                    If _logger.IsDebugEnabled Then _logger.DebugFormat("No permission or invisible set for workspace => {0}", workspaceName)
                    Continue For
                End If


                Dim itemitem1 As New Telerik.Web.UI.RadPanelItem()

                ' radPanel1_ItemClick reads these two attributes to learn which group and
                ' workspace was clicked.
                itemitem1.Attributes.Add("WorkspaceGroup", workspacegroupName)
                itemitem1.Attributes.Add("Workspace", workspaceName)

                ' The first visible workspace of the session's first build becomes the current
                ' workspace. A script that sends the top window to generateFrames.aspx with that
                ' group and workspace is written straight into the response.
                If mFirstStart Then
                    mFirstStart = False
                    WriteSession("Workspace", workspaceName)
                    Response.Write("<script>top.location.href='generateFrames.aspx?WorkspaceGroup=" & ReadSession("WorkspaceGroup") & "&Layout=" & ReadSession("Workspace") & "';</script>")
                End If

                ' The big style puts HTML markup in Text: a centered icon with the title under it.
                ' For example, in generic mode with template path "t" and Icon "a.gif", the image
                ' source is "t/Icons/a.gif". An empty Icon uses the default workspace gif.
                If ReadSession("NavibarStyle") = "big" Then
                    If _logger.IsDebugEnabled Then _logger.DebugFormat("Adding Workspace with big style => {0}", workspaceName)
                    itemitem1.Text = "<center>"
                    Dim IconPathWs = "Library/Images/Icons/default_workspace.gif"
                    If Not String.IsNullOrEmpty(workspace.Attributes("Icon").Value) Then
                        IconPathWs = iconPath & workspace.Attributes("Icon").Value
                    End If
                    itemitem1.Text &= "<img border=""0"" src=""" & IconPathWs & """ alt=""" & HttpUtility.HtmlEncode(workspace.Attributes("Title").Value) & """ /><br />"
                    Dim tooltip As String = String.Empty

                    Dim itemItem1Title As Xml.XmlAttribute = workspace.Attributes("Title")
                    Dim itemItem1TitlePrq As Xml.XmlAttribute = workspace.Attributes("TitlePrq")

                    Dim strSubTitlePrq As String = String.Empty

                    ' The sub title is only evaluated when both Title and TitlePrq exist. If the
                    ' result is empty, the Title is used, or the Name when the Title is empty. The
                    ' tooltip always matches the text that was added.
                    If itemItem1Title IsNot Nothing AndAlso itemItem1TitlePrq IsNot Nothing Then
                        strSubTitlePrq = itemItem1Title.Value

                        If Not String.IsNullOrEmpty(itemItem1TitlePrq.Value) Then
                            Try
                                If _logger.IsDebugEnabled Then _logger.DebugFormat("Evaluating subTitlePrq => {0}", itemItem1TitlePrq.Value)
                                strSubTitlePrq = _database.Parser.CreateRequest(itemItem1TitlePrq.Value).Evaluate()
                                If _logger.IsDebugEnabled Then _logger.DebugFormat("Evaluated value => {0}", strSubTitlePrq)
                            Catch ex As Exception
                                _logger.Warn("Exception evaluating sub titlePrq", ex)
                            End Try

                        End If
                    End If

                    If String.IsNullOrEmpty(strSubTitlePrq) Then

                        If Not String.IsNullOrEmpty(itemItem1Title.Value) Then
                            itemitem1.Text &= itemItem1Title.Value
                            tooltip = itemItem1Title.Value
                        Else
                            itemitem1.Text &= workspaceName
                            tooltip = workspaceName
                        End If

                    Else

                        itemitem1.Text &= strSubTitlePrq
                        tooltip = strSubTitlePrq

                    End If


                    itemitem1.Text &= "</center>"
                    itemitem1.ToolTip = tooltip
                Else
                    ' The small style shows the Title, or the Name when the Title is empty.
                    If _logger.IsDebugEnabled Then _logger.DebugFormat("Adding Workspace with small style => {0}", workspaceName)
                    itemitem1.Text = workspaceName
                    If Not String.IsNullOrEmpty(workspace.Attributes("Title").Value) Then
                        itemitem1.Text = workspace.Attributes("Title").Value
                    End If

                    ' When DisableNavibarIcons is true, the skin of the whole panel is changed,
                    ' not just this item's.
                    If ReadSession("DisableNavibarIcons") IsNot Nothing AndAlso CBool(ReadSession("DisableNavibarIcons")) = True Then
                        'no icons
                        radPanel1.Skin = "braraVio2010NoImages"
                    Else
                        Dim setLogo = False
                        itemitem1.ImagePosition = Telerik.Web.UI.RadPanelItemImagePosition.Left
                        itemitem1.Font.Size = New System.Web.UI.WebControls.FontUnit(System.Web.UI.WebControls.FontSize.Small)
                        itemitem1.Style.Add("white-space", "nowrap")

                        ' A missing IconSmall attribute throws here and the exception is
                        ' swallowed. In every case where no icon was set, Finally assigns the
                        ' default small icon.
                        Try
                            If Not String.IsNullOrEmpty(workspace.Attributes("IconSmall").Value) Then
                                itemitem1.ImageUrl = iconPath & workspace.Attributes("IconSmall").Value
                                setLogo = True
                            End If
                        Catch ex As Exception
                        Finally
                            If Not setLogo Then
                                itemitem1.ImageUrl = "Library/Images/Icons/default_workspace_small.gif"
                            End If
                        End Try
                    End If
                End If

                ' The workspace is selected and shown in bold only when both the session workspace
                ' and the session group match, because the same workspace name can appear in more
                ' than one group.
                If ReadSession("Workspace") IsNot Nothing AndAlso ReadSession("WorkspaceGroup") IsNot Nothing Then
                    If ReadSession("Workspace") = workspaceName AndAlso ReadSession("WorkspaceGroup") = workspacegroupName Then
                        itemitem1.Selected = True
                        itemitem1.Expanded = True
                        itemitem1.Text = "<b>" & itemitem1.Text.Trim & "</b>"

                    End If
                End If

                newitem1.Items.Add(itemitem1)


            Next

            ' The group item is added even when none of its workspaces passed the filters, so it
            ' can appear with no children.
            radPanel1.Items.Add(newitem1)
            itemCounter += 1
        Next
        ' The alarm list is added unless DisableAlarmList is true. PostBack is off, so a click
        ' only runs the client onclick, which opens generateFrames.aspx with the URL-encoded
        ' plugin path.
        If ReadSession("DisableAlarmList") IsNot Nothing AndAlso CBool(ReadSession("DisableAlarmList")) = True Then
        Else
            Dim alarmliste As New Telerik.Web.UI.RadPanelItem()
            alarmliste.PostBack = False
            alarmliste.Text = "Alarmliste"
            alarmliste.Style.Add("cursor", "pointer")
            alarmliste.Attributes.Add("onclick", "top.location.href='generateFrames.aspx?Plugin=" & HttpUtility.UrlEncode("Library/Plugin/Alarm.aspx") & "';")
            radPanel1.Items.Add(alarmliste)
        End If


        ' The calendar item is always added. Like the alarm list, it navigates on the client only.
        Dim calendar As New Telerik.Web.UI.RadPanelItem()
        calendar.PostBack = False
        calendar.Text = "Kalender"
        calendar.Style.Add("cursor", "pointer")
        calendar.Attributes.Add("onclick", "top.location.href='generateFrames.aspx?Plugin=" & HttpUtility.UrlEncode("Library/Plugin/Calendar.aspx") & "';")
        radPanel1.Items.Add(calendar)

        logout = New Telerik.Web.UI.RadPanelItem()
        logout.PostBack = False
        logout.Text = "Abmelden"
        logout.Style.Add("cursor", "pointer")
        ' Any value stored under OSWEBCL_Demo, even False, triggers the demo-license alert before
        ' the logout redirect.
        If Not ReadSession("OSWEBCL_Demo") Is Nothing Then
            logout.Attributes.Add("onclick", "alert('" & ErrorString.IsDemoLicense & "'); top.location.href='login.aspx?logout=1'")
        Else
            logout.Attributes.Add("onclick", "top.location.href='login.aspx?logout=1'")
        End If

        radPanel1.Items.Add(logout)

    End Sub

    ''' <summary>
    ''' Runs on a server postback for items that keep PostBack on, such as the workspace items.
    ''' Session keys starting with "dt_" are first copied into a list and then removed, because
    ''' removing them while looping over Session.Keys would break the loop.
    ''' </summary>
    Protected Sub radPanel1_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadPanelBarEventArgs) Handles radPanel1.ItemClick
        'Normale Sessions löschen
        Dim sessionKeys As New List(Of String)
        For Each sessionKey As String In Session.Keys
            If sessionKey.StartsWith("dt_") Then
                sessionKeys.Add(sessionKey)
            End If
        Next

        For Each sessionKey As String In sessionKeys
            SyncLock Session.SyncRoot
                Session.Remove(sessionKey)
            End SyncLock
        Next

        ViewState("isWrite") = "False"
        ViewState("isNew") = "False"

        ' Only workspace items carry the WorkspaceGroup and Workspace attributes, so only they
        ' change the selection.
        If e.Item.HasAttributes Then
            Dim attrWorkspaceGroup As String = e.Item.Attributes("WorkspaceGroup")
            Dim attrWorkspace As String = e.Item.Attributes("Workspace")

            ' The report-related session values are cleared only when both names are present, and
            ' only then is the redirect to the chosen workspace registered.
            If Not String.IsNullOrEmpty(attrWorkspaceGroup) And Not String.IsNullOrEmpty(attrWorkspace) Then

                SyncLock Session
                    Session("GetReportIndex") = Nothing
                    Session("TableNavibarLoaded") = Nothing
                    Session("SelectReportIndex") = Nothing
                End SyncLock

                ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "naviLoad", "top.location.href='generateFrames.aspx?WorkspaceGroup=" & attrWorkspaceGroup & "&Layout=" & attrWorkspace & "';", True)
            End If

            ' These two assignments run for any item with attributes, outside the both-present
            ' check above.
            Session.Contents("WorkspaceGroup") = attrWorkspaceGroup
            Session.Contents("Workspace") = attrWorkspace

        End If

    End Sub

    ''' <summary>
    ''' Loads the config the same way FillAjaxNavibar does. It scans the groups under the root's
    ''' third child node (index 2) and returns the name of the first group whose workspace list
    ''' contains exactly this workspace name, matched case-sensitively. If no group matches, it
    ''' returns an empty string.
    ''' </summary>
    Private Function GetWorkspaceGroupForWorkspace(ByVal workspaceName As String) As String
        Dim xmlConfig As System.Xml.XmlDocument

        If _isGeneric Then
            If _logger.IsDebugEnabled Then _logger.Debug("Loading config.xml for generic mode")
            xmlConfig = WebSupport.LoadXmlDocumentFromFile(_fullConfigFile)
        Else
            If _logger.IsDebugEnabled Then _logger.Debug("Loading config.xml for static mode")
            xmlConfig = New System.Xml.XmlDocument()
            xmlConfig.LoadXml(Static2.Config)
        End If

        For Each workspacegroup As Xml.XmlNode In xmlConfig.DocumentElement.ChildNodes(2).ChildNodes
            ' Groups with no child nodes are skipped, so ChildNodes(0) below always exists.
            If workspacegroup.HasChildNodes Then
                For Each workspace As Xml.XmlNode In workspacegroup.ChildNodes(0).ChildNodes
                    If (workspaceName = workspace.Attributes("Name").Value) Then
                        Return workspacegroup.Attributes("Name").Value
                    End If
                Next
            End If
        Next
        Return String.Empty
    End Function


    ''' <summary>
    ''' Handles a LinkButton whose CommandName holds the group and CommandArgument the workspace. It
    ''' saves both in the session, clears the report indexes and redirects the top window. Every
    ''' exception is swallowed, including the cast failure when the sender is not a LinkButton.
    ''' </summary>
    Protected Sub SelectWorkSpace(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim link1 As System.Web.UI.WebControls.LinkButton
            link1 = DirectCast(sender, System.Web.UI.WebControls.LinkButton)

            SyncLock Session
                Session.Contents("WorkspaceGroup") = link1.CommandName
                Session.Contents("Workspace") = link1.CommandArgument
                Session("GetReportIndex") = Nothing
                Session("SelectReportIndex") = Nothing
            End SyncLock

            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "reloadNavi", "top.location.href = 'generateFrames.aspx?WorkspaceGroup=" & link1.CommandName & "&Layout=" & link1.CommandArgument & "';", True)


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The clicked menu item's Value becomes the NavibarStyle. "big" gives the icon layout and any
    ''' other non-empty value gives the small one. The panel is rebuilt at once so the change shows
    ''' in this response. An empty value is ignored and exceptions are swallowed.
    ''' </summary>
    Private Sub radContext1_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs) Handles radContext1.ItemClick
        Try
            Dim boxValue = e.Item.Value

            If Not String.IsNullOrEmpty(boxValue) Then
                Session.Contents("NavibarStyle") = boxValue
                FillAjaxNavibar()
            End If

        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
