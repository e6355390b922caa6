Imports log4net
Imports braraVio.Interop.DbServer
Imports Telerik.Web.UI
Imports braraVio.Web.DataSupport
Imports System.IO
Imports System.Web
Imports braraVio.Web.WebSupport

Namespace braraVio.Web
''' <summary>
''' Toolbar page that steers one data table. The server and database objects come from session, and
''' the table name comes from the selectedTable control's Value. Most handlers change that table's
''' state on the server (active index, cursor position, marked filter, tenant) and then register
''' client script that reloads or posts back the table frames in the surrounding frameset.
''' </summary>
Public Class tablenavibar
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' One shared log4net logger for every instance of the page. Each log call below checks the
    ''' matching Is...Enabled flag first, so no message text is built when that level is off.
    ''' </summary>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(tablenavibar))

    'the current server
    Private _server As Object
    'the current opened data server
    Private _database As Database

    Private WithEvents _table As Table


    ''' <summary>
    ''' des held, der unten noch 'verwendet' wird
    ''' </summary>
    ''' <remarks></remarks>
    Dim _done As Boolean = False


    ''' <summary>
    ''' The steps run in order. The login check must come first, so that a user without a session
    ''' never reaches the database. ReadInitialSessionValues must run before EnableTenants, because
    ''' EnableTenants reads _database.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            'Put user code to initialize the page here
            CheckLogin()

            ' Fills _server and _database from session. Every later handler in this request uses
            ' _database, so nothing may run before this call.
            ReadInitialSessionValues()

            ' EnableTenants catches its own ApplicationExceptions and only logs them, so a missing
            ' licence feature or a single tenant never reaches the login redirect in the catch
            ' below.
            EnableTenants()

            ' Runs on every request, including postbacks. Handlers attached with AddHandler do not
            ' persist between requests, and the combobox change events are raised only after Load,
            ' so they must be attached here each time.
            EnableDropDownHandler()

        Catch noAccessEx As ApplicationException
            ' An ApplicationException here comes from CheckLogin or ReadInitialSessionValues. The
            ' user sees the message and the whole frameset (top) is sent to login.aspx, not just
            ' this frame.
            If _logger.IsWarnEnabled Then _logger.Warn("Error while loading page", noAccessEx)
            ' The script key "login" is shared with the generic error branch below. Only one of
            ' the two branches can run in a request, so they never collide.
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "login", "alert('" & noAccessEx.Message & "'); top.location.href='login.aspx';", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while loading page", ex)
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "login",
                                                    "alert('" & Resources.ErrorString.FatalError & "');",
                                                    True)
        End Try

    End Sub

    ''' <summary>
    ''' Finds both comboboxes inside their toolbar button templates by command name and wires their
    ''' change events to the handlers further down. The empty catch leaves the page loading even
    ''' when a combobox cannot be found, but its change handler then never runs.
    ''' </summary>
    Private Sub EnableDropDownHandler()
        Try
            Dim frame As RadToolBarButton

            frame = DirectCast(tbBraravio.FindButtonByCommandName("Index"), RadToolBarButton)
            Dim cboIndex As DropDownList = DirectCast(frame.FindControl("cboIndex"), DropDownList)

            frame = DirectCast(tbBraravio.FindButtonByCommandName("Tenants"), RadToolBarButton)
            Dim cboTenants As DropDownList = DirectCast(frame.FindControl("cboTenants"), DropDownList)

            ' Both handlers use the sender argument to get their combobox, so they do not depend
            ' on this lookup at run time.
            AddHandler cboIndex.SelectedIndexChanged, AddressOf cboIndex_SelectedIndexChanged
            AddHandler cboTenants.SelectedIndexChanged, AddressOf cboTenants_SelectedIndexChanged
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Hide/show tenant selector combobox
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EnableTenants()

        ' Declared outside the Try so the Finally block can test them. If the lookup never runs,
        ' for example on a postback, cboTenants stays Nothing and Finally leaves visibility
        ' untouched.
        Dim cboTenants As DropDownList = Nothing
        Dim btnTenants As RadToolBarButton = Nothing

        Try
            ' The list is filled only on the first load. On postbacks the items and the selection
            ' come from the posted control state, and cboTenants_SelectedIndexChanged can compare
            ' against them.
            If Page.IsPostBack Then
                Return
            End If
            btnTenants = DirectCast(tbBraravio.FindButtonByCommandName("Tenants"), RadToolBarButton)
            cboTenants = DirectCast(btnTenants.FindControl("cboTenants"), DropDownList)

            ' The MD licence feature gates tenant switching. Throwing here skips filling the list,
            ' and Finally then hides the selector.
            If Not _database.LicenseHasFeature("MD") Then
                Throw New ApplicationException("addon license MD is missing")
            End If
            ' With exactly one tenant there is nothing to switch to. The exception ends the fill
            ' early, and the Finally block hides the controls.
            If _database.Tenants.Count = 1 Then
                Throw New ApplicationException("no tenants found")
            End If

            cboTenants.Items.Clear()
            'load tenants 
            For Each currentTenant As Tenant In _database.Tenants
                'add only if permitted
                If currentTenant.Permission Is Nothing OrElse (Not currentTenant.Permission Is Nothing AndAlso currentTenant.Permission.IsPermitted(_database.Users.CurrentUser())) Then
                    ' The display name is shown to the user, while the tenant Name is the value.
                    ' cboTenants_SelectedIndexChanged looks up _database.Tenants by that value.
                    cboTenants.Items.Add(New ListItem(currentTenant.DisplayName, currentTenant.Name))

                    'select current
                    If _database.Tables.ActiveTenant.Name = currentTenant.Name Then
                        ' Preselects the tenant that is currently active on the table collection,
                        ' so the list opens on the current state rather than the first entry.
                        cboTenants.SelectedValue = currentTenant.Name
                    End If
                End If
            Next

        Catch noAccess As ApplicationException
            If _logger.IsWarnEnabled Then _logger.Warn("Exception while loading tenants", noAccess)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while loading tenants", ex)
        Finally
            ' Runs on every non-postback path, whether the list was filled, a licence or
            ' tenant-count exception occurred, or another error happened.
            If Not cboTenants Is Nothing Then
                ' A list with zero or one permitted tenant gives no choice. For example, three
                ' tenants of which the user may see only one leave one item, so the selector is
                ' hidden.
                If cboTenants.Items.Count <= 1 Then
                    'hide controls
                    cboTenants.Visible = False

                    ' The toggle that shows records for all tenants is hidden together with the
                    ' selector, because it has no use without tenant switching.
                    Dim btn = DirectCast(tbBraravio.FindButtonByCommandName("SwitchShowTenants"), RadToolBarButton)
                    btn.Visible = False
                    btnTenants.Visible = False
                End If
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Checks if user is logged in
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckLogin()
        If _logger.IsDebugEnabled Then _logger.Debug("Checking if user is logged in")

        ' The session value must be present and convert to True. A missing value or False throws
        ' the ApplicationException that Page_Load turns into the login redirect.
        If ReadSession("Login") Is Nothing OrElse Not CBool(ReadSession("Login")) Then
            Throw New ApplicationException(Resources.ErrorString.UserNotLoggedIn)
        End If

        If _logger.IsDebugEnabled Then _logger.Debug("User is logged in")
    End Sub

    ''' <summary>
    ''' Reads the initial server and database object from session.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadInitialSessionValues()
        If _logger.IsDebugEnabled Then _logger.Debug("Reading initial session values")

        ' The GetBraravio...Object helpers come from the imported support namespaces. Everything
        ' below relies on _database being set by this call.
        _server = GetBraravioServerObject()
        _database = GetBraravioDatabaseObject()
    End Sub

    ''' <summary>
    ''' Returns the value as a quoted javascript string literal.
    ''' </summary>
    Private Shared Function JsString(ByVal value As String) As String
        ' Produces a double-quoted, escaped JavaScript literal. For example, the table name
        ' Or"ders becomes "Or\"ders", including the quotes. The generated scripts insert it
        ' directly as a frame index, as in top.frames["Orders"].
        Return HttpUtility.JavaScriptStringEncode(value, True)
    End Function

    ''' <summary>
    ''' Rebuilds the index combobox for the table in selectedTable. Items are cleared first, so
    ''' switching tables does not leave the previous table's indexes in the list.
    ''' </summary>
    Protected Sub btnUpdateIndex_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpdateIndex.Click
        Try
            'recreate the index combobox
            Dim btnIndex = DirectCast(tbBraravio.FindButtonByCommandName("Index"), RadToolBarButton)
            Dim cboIndex As DropDownList = DirectCast(btnIndex.FindControl("cboIndex"), DropDownList)
            ' Clearing the items also drops the old selection. The active index is selected again
            ' after the loop.
            cboIndex.Items.Clear()

            'This table is active
            Dim tbl As Table = _database.Tables.Item(selectedTable.Value)

            ' A separate Try, so that a failure while setting the search placeholder does not stop
            ' the index list from being rebuilt.
            Try
                Dim btnSearchtext = DirectCast(tbBraravio.FindButtonByCommandName("SearchText"), RadToolBarButton)
                Dim txtSearch As RadTextBox = DirectCast(btnSearchtext.FindControl("txtSearch"), RadTextBox)
                If Not txtSearch Is Nothing Then
                    ' The placeholder names the table the search will run in, using the German
                    ' prompt text the page shows to users.
                    txtSearch.EmptyMessage = "Suchen in '" & tbl.Title & "'"
                End If
            Catch ex As Exception

            End Try

            ' The display name is shown and the index Name is the value, which
            ' cboIndex_SelectedIndexChanged passes to SetActiveIndex.
            For Each idx As Index In tbl.Indexes
                cboIndex.Items.Add(New ListItem(idx.DisplayName, idx.Name))
            Next
            Try
                ' Setting SelectedValue to a value that is not among the items throws. That case
                ' is logged as a warning, and the list stays filled without a matching selection.
                cboIndex.SelectedValue = tbl.Indexes.ActiveIndex.Name
            Catch ex As Exception
                ' Reads ActiveIndex again for the log message, so the same lookup runs a second
                ' time here.
                If _logger.IsWarnEnabled Then _logger.WarnFormat("Index {0} in table {1} not found", tbl.Indexes.ActiveIndex.Name, tbl.Name)
            End Try
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while binding table indexes to combobox", ex)
        End Try
    End Sub

#Region "Find"
    ''' <summary>
    ''' Called when the search link is clicked. Searches for the entered value in the active table
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub lnkSearch_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Tries every index of the table in turn and keeps the first index under which Find
        ' succeeds. If none succeeds, it restores the previous index and record.
        Try
            ' The _done flag lives on the page instance, which exists for one request only, so
            ' this guard limits the search to one run per request.
            If _done Then
                Return
            End If
            _done = True

            ' An empty table name is reported by throwing NullReferenceException. The matching
            ' catch below turns it into the "no table selected" alert.
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If
            Dim frm As RadToolBarButton

            frm = DirectCast(tbBraravio.FindButtonByCommandName("Index"), RadToolBarButton)
            Dim cboIndex As DropDownList = DirectCast(frm.FindControl("cboIndex"), DropDownList)

            frm = DirectCast(tbBraravio.FindButtonByCommandName("SearchText"), RadToolBarButton)
            Dim txtSearch As RadTextBox = DirectCast(frm.FindControl("txtSearch"), RadTextBox)

            ' All calls in the With block go to the table object, whose index and cursor state
            ' this search moves.
            With _database.Tables(selectedTable.Value)
                ' Saves the starting index name and record oid so that an unsuccessful search can
                ' put the table back where it was.
                Dim activeIndex = .Indexes.ActiveIndex.Name
                Dim found = False
                ' Read before the loop, because SetActiveIndex, GoTop and Find all move the
                ' cursor.
                Dim activeOid = .RecordOid

                ' Example: with indexes A, B and C, where the text matches only under B, A fails,
                ' B is found, and the loop exits before C is tried.
                For i = 0 To .Indexes.Count - 1
                    Dim indexName = .Indexes.Item(i).Name
                    ' Each index is activated with the broadcast navigation option before
                    ' searching, so Find runs against that index's sort order.
                    .Indexes.SetActiveIndex(indexName, OrgDbNavEnum.orgNavBroadCast)
                    ' Moves to the top before every Find, so each index is searched from its start
                    ' rather than from wherever the previous attempt left the cursor.
                    .GoTop() 'first try
                    ' The first index that returns True decides the result. Its name is selected
                    ' in the combobox and the frames are reloaded.
                    If .Find(txtSearch.Text, OrgDbNavEnum.orgNavBroadCast) Then
                        Dim oid = .RecordOid
                        found = True
                        ' Keeps the combobox in step with the index the table now uses, so the
                        ' user can see which index produced the match.
                        cboIndex.SelectedValue = indexName
                        ReloadTargetTable()
                        Exit For
                    End If
                Next
                ' Nothing was found under any index. The table would otherwise be left on the last
                ' index tried, at the position where its search ended.
                If Not found Then
                    ' Restores the index first, then the record by its saved oid, so the position
                    ' is found under the original index.
                    .Indexes.SetActiveIndex(activeIndex)
                    .FindOid(activeOid, OrgDbNavEnum.orgNavBroadCast)
                End If


            End With
        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while searching", ex)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Builds one client script that reloads the frame of the selected table and the frames of its
    ''' related tables. The selected table's frame gets the active=true flag in its URL and the
    ''' others lose it.
    ''' </summary>
    Private Sub ReloadTargetTable()
        Try
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If
            Dim Script = String.Empty

            ' The selected table always comes first, so it is always processed and the script is
            ' never empty once the loop runs.
            Dim workarea As New List(Of String)
            workarea.Add(selectedTable.Value)

            'ermittle das target table objekt
            Dim tblactive As Table = _database.Tables(selectedTable.Value)

            ' The check only runs when the Tables lookup returns Nothing. It is logged through the
            ' generic catch, not shown as an alert.
            If tblactive Is Nothing Then
                Throw New ApplicationException("table not found")
            End If
            ' AddDetailTables and AddMasterTables receive the work list and the relations. They
            ' are called only when relations exist.
            If tblactive.DetailRelations.Count > 0 Then
                AddDetailTables(workarea, tblactive.DetailRelations)
            End If
            If tblactive.MasterRelations.Count > 0 Then
                AddMasterTables(workarea, tblactive.MasterRelations)
            End If

            'reload the other tables
            For Each tableName As String In workarea
                ' The table name is quoted as a JavaScript string, so it can be used directly as a
                ' frame index in the script.
                Dim quotedName = JsString(tableName)
                ' The quoted name already appearing in the script means that frame has been
                ' handled. This skips duplicates, such as a table that is both a master and a
                ' detail of the selected one.
                If Not Script.Contains(quotedName) Then
                    ' For the selected table, every "&active=true" is first removed, then one is
                    ' appended. For example, "t.aspx?x=1&active=true" stays with a single flag
                    ' instead of gaining another on each reload. For the other tables, only the
                    ' first "active=true" is removed. Each part is wrapped in if
                    ' (top.frames[...]), so a frame missing from the frameset is skipped without a
                    ' script error.
                    If tableName = selectedTable.Value Then
                        ' add the active parameter
                        Script &= "if (top.frames[" & quotedName & "]) { var m = top.frames[" & quotedName & "].location.href; m = m.replace(/&active=true/g,""""); m = m + '&active=true'; top.frames[" & quotedName & "].location = m; }"
                    Else
                        'remove the active parameter
                        Script &= "if (top.frames[" & quotedName & "]) { var m = top.frames[" & quotedName & "].location.href; m = m.replace(/active=true/,""""); top.frames[" & quotedName & "].location = m; }"
                    End If
                End If
            Next
            ' The whole reload is registered under one script key per response.
            If Not String.IsNullOrEmpty(Script) Then
                ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "reloadDetailTables", Script, True)
            End If
        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while reloading target", ex)
        End Try
    End Sub

#Region "Show All, marked..."
    ''' <summary>
    ''' The handler body is empty. The postback it is attached to still runs Page_Load and the
    ''' PreRender refresh of the toolbar buttons.
    ''' </summary>
    Protected Sub btnUpdateButtons_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpdateButtons.Click

    End Sub
    ''' <summary>
    ''' Handles the show all link
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub lnkShowAll_Click()
        ' Turns on both the marked and the unmarked filter flags, so the table shows every record.
        ' PreRender then checks the Show All button based on these two flags.
        Try
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If

            ' The flags belong to the table object, so their effect lasts beyond this request for
            ' as long as the session keeps that object.
            With _database.Tables(selectedTable.Value)
                .ShowMarked = True
                .ShowNotMarked = True
            End With

            ' The frames are reloaded after the flags change, so the table frames render with the
            ' new filter.
            ReloadTargetTable()
        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while showing all records", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the show marked link
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub lnkShowMarked_Click()
        ' Same pattern as lnkShowAll_Click with only ShowMarked set, which PreRender shows as the
        ' Show Marked button being checked.
        Try
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If

            With _database.Tables(selectedTable.Value)
                .ShowMarked = True
                .ShowNotMarked = False
            End With

            ReloadTargetTable()
        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while showing only marked records", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the show not marked link
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub lnkShowNotMarked_Click()
        ' Same pattern with only ShowNotMarked set. Setting both flags to False is never done
        ' here, and in that state PreRender would check none of the three buttons.
        Try
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If

            With _database.Tables(selectedTable.Value)
                .ShowMarked = False
                .ShowNotMarked = True
            End With

            ReloadTargetTable()
        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while showing only not marked records", ex)
        End Try

    End Sub
#End Region

#Region " Navigation/Datasets "

    ''' <summary>
    ''' Moves the cursor to the first record, then reloads the frames so they show the new position.
    ''' The other navigation handlers differ only in the move call.
    ''' </summary>
    Protected Sub lnkNavi_First_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If

            With _database.Tables(selectedTable.Value)
                .GoTop()
            End With
            ReloadTargetTable()
        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while go gtop", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Moves the cursor to the last record, then reloads the frames.
    ''' </summary>
    Protected Sub lnkNavi_Last_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If

            With _database.Tables(selectedTable.Value)
                .GoBottom()
            End With
            ReloadTargetTable()
        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while go bottom", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Moves one record back. Skip takes a signed record count: negative values move toward the top
    ''' and positive values toward the bottom.
    ''' </summary>
    Protected Sub lnkNavi_1Up_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If

            With _database.Tables(selectedTable.Value)
                ' What happens at the first record is decided by the table's Skip and is not
                ' checked here.
                .Skip(-1)
            End With
            ReloadTargetTable()
        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while go bottom", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Moves one record forward, then reloads the frames.
    ''' </summary>
    Protected Sub lnkNavi_1Down_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If

            With _database.Tables(selectedTable.Value)
                .Skip(+1)
            End With
            ReloadTargetTable()
        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while go bottom", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Moves ten records back in one Skip call.
    ''' </summary>
    Protected Sub lnkNavi_10Up_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If

            With _database.Tables(selectedTable.Value)
                .Skip(-10)
            End With
            ReloadTargetTable()
        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while go bottom", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Moves ten records forward in one Skip call.
    ''' </summary>
    Protected Sub lnkNavi_10Down_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If

            With _database.Tables(selectedTable.Value)
                .Skip(+10)
            End With
            ReloadTargetTable()
        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while go bottom", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The save itself does not happen on this page. The script posts back the table frame with
    ''' event target 'btnSaveDS', so the page in that frame runs its own save handler. New, mark and
    ''' delete below work the same way with their own event targets.
    ''' </summary>
    Protected Sub lnkSaveDS_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If

            If _logger.IsDebugEnabled Then _logger.DebugFormat("Calling save record on {0}", selectedTable.Value)

            ' The frame is reached through parent, indexed by the quoted table name. If no such
            ' frame exists, the user gets a 'target not found' alert instead of a script error.
            Dim target = JsString(selectedTable.Value)
            ' Each action registers under its own script key, so actions in the same response do
            ' not replace each other's script.
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "saveDsTarget", "if (parent[" + target + "]) { parent[" + target + "].__doPostBack('btnSaveDS',''); } else { alert('target not found'); }", True)

        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while calling save ds", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Posts back the table frame with 'btnNewDS' to create a record there.
    ''' </summary>
    Protected Sub lnkNewDS_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If

            If _logger.IsDebugEnabled Then _logger.DebugFormat("Calling new record on {0}", selectedTable.Value)

            Dim target = JsString(selectedTable.Value)
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "newDsTarget", "if (parent[" + target + "]) { parent[" + target + "].__doPostBack('btnNewDS',''); } else { alert('target not found'); }", True)

        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while calling new ds", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Posts back the table frame with 'btnMarkDS' to mark the current record there.
    ''' </summary>
    Protected Sub lnkMarkDS_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If

            If _logger.IsDebugEnabled Then _logger.DebugFormat("Calling mark record on {0}", selectedTable.Value)

            Dim target = JsString(selectedTable.Value)
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "markDsTarget", "if (parent[" + target + "]) { parent[" + target + "].__doPostBack('btnMarkDS',''); } else { alert('target not found'); }", True)

        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while calling mark ds", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Posts back the table frame with 'btnDelDS' to delete the current record there.
    ''' </summary>
    Protected Sub lnkDelDS_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If

            If _logger.IsDebugEnabled Then _logger.DebugFormat("Calling delete record on {0}", selectedTable.Value)

            Dim target = JsString(selectedTable.Value)
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "delDsTarget", "if (parent[" + target + "]) { parent[" + target + "].__doPostBack('btnDelDS',''); } else { alert('target not found'); }", True)

        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while calling del ds", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the user picks another index. It writes a timestamp into the table's cache file,
    ''' activates the chosen index and reloads the table frame.
    ''' </summary>
    Private Sub cboIndex_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim cboIndex As DropDownList = DirectCast(sender, DropDownList)

            If String.IsNullOrEmpty(selectedTable.Value) Then
                Throw New NullReferenceException("no tablename given")
            End If

            If _logger.IsDebugEnabled Then _logger.DebugFormat("Calling change index on {0}", selectedTable.Value)

            'delete cache of this table 
            Dim filename = Server.MapPath("Cache/" & _database.Tables(selectedTable.Value).Name & ".cache")
            ' Overwrites Cache/<table name>.cache with the current UTC time instead of deleting
            ' it. The file is replaced on every change, and the call fails if the Cache folder
            ' does not exist.
            File.WriteAllText(filename, Date.UtcNow.ToString)

            ' The combobox value is the index Name, filled that way in btnUpdateIndex_Click.
            _database.Tables(selectedTable.Value).Indexes.SetActiveIndex(cboIndex.SelectedValue)

            Dim target = JsString(selectedTable.Value)
            ' Assigning the frame's location to itself reloads only that table frame. Related
            ' frames are not reloaded here, unlike ReloadTargetTable.
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "delDsTarget", "if (parent[" + target + "]) { parent[" + target + "].location=parent[" + target + "].location; } else { alert('target not found'); }", True)


            ' Clears the session flag under this key after the index change.
            Session("TableNavibarLoaded") = Nothing
        Catch nr As NullReferenceException
            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "exception", "alert('" & Resources.ErrorString.NoTableSelected & "');", True)
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while calling cboIndex changed", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The combobox value is the tenant Name from EnableTenants. The chosen tenant becomes the
    ''' active tenant of the whole table collection, not of one table.
    ''' </summary>
    Private Sub cboTenants_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim cboTenants As DropDownList = DirectCast(sender, DropDownList)
            ' ReloadTargetTable follows, so the frames show records for the new tenant. An empty
            ' table name there only produces the alert and leaves the tenant set.
            _database.Tables().ActiveTenant = _database.Tenants(cboTenants.SelectedValue)

            ReloadTargetTable()
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while calling cobTendants changed", ex)
        End Try
    End Sub

    

#End Region

#Region "Clicked"
    ''' <summary>
    ''' Single dispatcher for the toolbar. Most command names forward to the handlers above with Me
    ''' and Nothing as arguments, and those handlers do not read the arguments.
    ''' </summary>
    Private Sub tbBraravio_ButtonClick(ByVal sender As Object, ByVal e As RadToolBarEventArgs) Handles tbBraravio.ButtonClick
        Dim script = String.Empty

        ' Toolbar items that are not buttons, such as templated or separator items, fall through
        ' and do nothing.
        If TypeOf e.Item Is RadToolBarButton Then
            Dim button = DirectCast(e.Item, RadToolBarButton)
            Select Case button.CommandName
                ' Exits quietly when _database is Nothing, which happens when Page_Load failed
                ' before or while reading the session objects.
                Case "SwitchShowTenants"
                    If _database Is Nothing Then
                        Exit Sub
                    End If
                    ' Flips the flag for showing records of all tenants. It lives on the table
                    ' collection, so every table is affected, and PreRender mirrors it in the
                    ' button's Checked state.
                    _database.Tables().ShowRecordsForAllTenants = Not _database.Tables().ShowRecordsForAllTenants
                    ReloadTargetTable()

                Case "lnkShowAll"
                    lnkShowAll_Click()

                Case "lnkShowMarked"
                    lnkShowMarked_Click()

                Case "lnkShowNotMarked"
                    lnkShowNotMarked_Click()

                Case "Search"
                    lnkSearch_Click(Me, Nothing)

                Case "lnkNavi_First"
                    lnkNavi_First_Click(Me, Nothing)


                Case "lnkNavi_10Up"
                    lnkNavi_10Up_Click(Me, Nothing)

                Case "lnkNavi_1Up"
                    lnkNavi_1Up_Click(Me, Nothing)

                Case "lnkNavi_1Down"
                    lnkNavi_1Down_Click(Me, Nothing)

                Case "lnkNavi_10Down"
                    lnkNavi_10Down_Click(Me, Nothing)

                Case "lnkNavi_Last"
                    lnkNavi_Last_Click(Me, Nothing)

                Case "lnkNewDS"
                    lnkNewDS_Click(Me, Nothing)

                Case "lnkSaveDS"
                    lnkSaveDS_Click(Me, Nothing)

                Case "lnkDelDS"
                    lnkDelDS_Click(Me, Nothing)

                Case "lnkMarkDS"
                    lnkMarkDS_Click(Me, Nothing)

                ' Navigates the whole frameset (top) to generateFrames.aspx with the calendar
                ' plugin, replacing the current table view.
                Case "Calendar"
                    ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "ShowCal", "top.location.href='generateFrames.aspx?Plugin=Library/Plugin/Calendar.aspx';", True)


                Case "Alarmlist"
                    ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "ShowAlarm", "top.location.href='generateFrames.aspx?Plugin=Library/Plugin/Alarm.aspx'", True)

                Case "TechInfo"
                    ' Without a selected table there is no record to describe, so nothing happens.
                    If String.IsNullOrEmpty(selectedTable.Value) Then
                        Exit Sub
                    End If
                    Dim tbl As Table = _database.Tables.Item(selectedTable.Value)
                    ' Opens a separate small window with the table name and the current record oid
                    ' in the query string, so the information page reads that exact record.
                    ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "ShowTechInfo", "window.open('Library/Plugin/DisplayTechnicalRecordInfo.aspx?table=" & tbl.Name & "&recordoid=" & tbl.RecordOid & "', 'braraVioWebAlarm', 'width=400,height=280,left=0,top=0,scrollbars=yes,status=no,toolbar=no,resizable=yes,menubar=no,location=no');", True)
                Case "MarkAssistent"

            End Select
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Refreshes the toolbar state on every request. The record buttons start disabled and are
    ''' enabled only when a table is selected and that table allows the action.
    ''' </summary>
    Private Sub tablenavibar_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim MoveFirst As RadToolBarButton = DirectCast(tbBraravio.FindButtonByCommandName("SearchText"), RadToolBarButton)
            Dim LastFind As RadTextBox = DirectCast(MoveFirst.FindControl("txtSearch"), RadTextBox)

            Dim btnNewDS As RadToolBarButton = DirectCast(tbBraravio.FindButtonByCommandName("lnkNewDS"), RadToolBarButton)
            Dim btnSaveDS As RadToolBarButton = DirectCast(tbBraravio.FindButtonByCommandName("lnkSaveDS"), RadToolBarButton)
            Dim btnDelDS As RadToolBarButton = DirectCast(tbBraravio.FindButtonByCommandName("lnkDelDS"), RadToolBarButton)
            Dim btnMarkDS As RadToolBarButton = DirectCast(tbBraravio.FindButtonByCommandName("lnkMarkDS"), RadToolBarButton)
            Dim btnTechInfo As RadToolBarButton = DirectCast(tbBraravio.FindButtonByCommandName("TechInfo"), RadToolBarButton)

            ' Disabling the buttons first means an empty table name or an error below leaves them
            ' disabled rather than keeping a stale state.
            btnNewDS.Enabled = False
            btnSaveDS.Enabled = False
            btnDelDS.Enabled = False
            btnMarkDS.Enabled = False
            btnTechInfo.Enabled = False

            Dim tbl As Table = Nothing

            ' Without a selected table the filter buttons and the tenant toggle are left as they
            ' are, and only the record buttons stay disabled.
            If Not String.IsNullOrEmpty(selectedTable.Value) Then
                tbl = _database.Tables.Item(selectedTable.Value)

                Dim btnShowAll As RadToolBarButton = DirectCast(tbBraravio.FindButtonByCommandName("lnkShowAll"), RadToolBarButton)
                Dim btnShowMarked As RadToolBarButton = DirectCast(tbBraravio.FindButtonByCommandName("lnkShowMarked"), RadToolBarButton)
                Dim btnShowNotMarked As RadToolBarButton = DirectCast(tbBraravio.FindButtonByCommandName("lnkShowNotMarked"), RadToolBarButton)
                Dim btnShowTenants As RadToolBarButton = DirectCast(tbBraravio.FindButtonByCommandName("SwitchShowTenants"), RadToolBarButton)

                'enable/disable buttons
                Dim marked = tbl.ShowMarked()
                Dim notmarked = tbl.ShowNotMarked()
                Dim showtenants = _database.Tables().ShowRecordsForAllTenants()

                btnShowTenants.Checked = showtenants

                ' Both flags set means Show All is checked. Only marked checks Show Marked, and
                ' only not-marked checks Show Not Marked. With neither flag set, no button is
                ' checked.
                If marked And notmarked Then
                    btnShowAll.Checked = True
                ElseIf marked Then
                    btnShowMarked.Checked = True
                ElseIf notmarked Then
                    btnShowNotMarked.Checked = True
                End If

                'new and save only if table is not readonly 
                btnSaveDS.Enabled = tbl.CanWrite
                ' Each record action follows the table's own permission flag. Saving uses
                ' CanWrite, and the delete and mark buttons use CanDelete and CanMark.
                btnNewDS.Enabled = tbl.CanInsert
                btnDelDS.Enabled = tbl.CanDelete
                btnMarkDS.Enabled = tbl.CanMark

                'tech info is always possible
                btnTechInfo.Enabled = True

            End If
        Catch ex As Exception
            Dim t = String.Empty
            If _logger.IsErrorEnabled Then _logger.Error("Exception while preparing toolbar buttons", ex)
        End Try
    End Sub

    Private Sub tbBraravio_PreRender(sender As Object, e As EventArgs) Handles tbBraravio.PreRender

    End Sub

    ''' <summary>
    ''' This is the handler attached to the page's PreRender event. It delegates to
    ''' tablenavibar_PreRender, which has no Handles clause and runs only through this call.
    ''' </summary>
    Private Sub tablenavibar_PreRender1(sender As Object, e As EventArgs) Handles Me.PreRender
        tablenavibar_PreRender(sender, e)
    End Sub

End Class
End Namespace
