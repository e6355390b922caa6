' Shows calendar entries from a database in a scheduler, with a user grid that filters them, a
' date picker, a detail panel and an advanced edit form. Page_Load attaches the server and
' database objects kept in session (opening them first when absent) and creates the calendar
' service on every request. On the first request it then sets today's date, fills the user grid
' and loads appointments. GetScheduleValues is the one path that reads entries for the selected
' users and visible range and binds them; each bound appointment gets its entry copied into string
' attributes, which the detail panel, the edit form and the inline update handler read back. An
' advanced-form update sets a per-request flag so the inline update handler that follows in the
' same postback skips a second write.
Imports System.Linq
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Drawing
Imports braraVio.Interop.DbServer
Imports Telerik.Web.UI
Imports System.Web.Script.Serialization
Imports System.Web.Script.Services
Imports System.Web.Services
Imports braraVio.Calendar.Model
Imports braraVio.Calendar.Service
Imports log4net
Imports log4net.Config
Imports System.Globalization

Namespace braraVio.Web
Partial Class ctl_Calendar

    Inherits System.Web.UI.UserControl

#Region "Fields"

    ''' <summary>
    ''' Shared by every instance of the control; each method checks the level before logging, so no
    ''' message is built when that level is off.
    ''' </summary>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(navibar))

    ''' <summary>
    ''' Declared as Object, so calls on it such as Open are bound at run time.
    ''' </summary>
    Private _server As Object
    Private _database As Database

    ''' <summary>
    ''' A new control instance is built for every request, so both flags start False on each
    ''' postback and only carry state between handlers of that one request.
    ''' </summary>
    Private _advanceUpdate As Boolean = False
    Private _advanceInsert As Boolean = False
    ''' <summary>
    ''' Created anew in every Page_Load, before any postback event handler that uses it runs.
    ''' </summary>
    Private _calendarService As CalendarService

#End Region

#Region "Events"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If _logger.IsDebugEnabled Then
                _logger.Debug("Loading page...")
            End If

            ' The server and database are kept in session so they are opened once per session; the
            ' lock pairs these reads with the two writes in InitDatabase.
            If (Session("mServer") IsNot Nothing) Then
                SyncLock Session
                    _server = Session("mServer")
                    _database = CType(Session("mDatabase"), Database)
                End SyncLock
            Else
                InitDatabase()
            End If

            If _logger.IsDebugEnabled Then
                _logger.Debug("Initialize calendar service")
            End If

            _calendarService = New CalendarService()
            ' On postbacks the grid and scheduler keep their own state, and appointments are
            ' reloaded only by the handlers that call GetScheduleValues.
            If Not Me.Page.IsPostBack Then
                ' Dates are set and the grid filled before appointments are read, because
                ' GetScheduleValues uses the scheduler's range and the grid's selection; on this
                ' first load the grid has no selection, so an empty user list is passed.
                Me.InitializeCalendar()
                Me.GetUsers()
                Me.GetScheduleValues()
            End If

            Dim currentCulture As CultureInfo = System.Globalization.CultureInfo.CurrentCulture

            ' Set on every request, postbacks included, so dates and times follow the current
            ' thread culture.
            Me.schedule.Culture = currentCulture

        Catch ex As Exception
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while loading page", ex)
            End If

            ' Rethrown after logging so the failure still reaches the page's own error handling.
            Throw
        End Try
    End Sub

    Private Sub InitializeCalendar()
        Try
            If _logger.IsDebugEnabled Then
                _logger.Debug("Initialize calendar")
            End If

            ' A failure here is only logged; the page goes on loading with the controls' default
            ' dates.
            Me.schedule.SelectedDate = Today
            Me.calendar.SelectedDate = Today
        Catch ex As Exception
            If _logger.IsWarnEnabled Then
                _logger.Warn("Exception while setting selected date to current date", ex)
            End If
        End Try
    End Sub

    Private Sub GetScheduleValues()
        Try
            If _logger.IsDebugEnabled Then
                _logger.Debug("Reading appointments from database for visible dates")
            End If

            ' Only subject, start and end are cleared; the other detail labels keep their previous
            ' text until UpdateDetailPanel runs again.
            ClearDetailPanel()

            Dim selectedUsernames As New List(Of String)
            Dim current As GridDataItem
            Dim user As String
            ' Each selected row contributes its "Name" data key once; duplicates are skipped, and
            ' with no selection the list stays empty.
            If gridUsers.SelectedItems.Count > 0 Then
                For Each current In gridUsers.SelectedItems
                    user = CType(current.GetDataKeyValue("Name"), String)
                    If Not selectedUsernames.Contains(user) Then
                        selectedUsernames.Add(user)
                    End If
                Next
            End If

            ' get entries from database
            Dim visibleEntries As List(Of Entry) = CType(_calendarService.GetEntries( _
                                                         _database, selectedUsernames, schedule.VisibleRangeStart, schedule.VisibleRangeEnd), List(Of Entry))

            ' The service result is cast to List(Of Entry); any other type throws here and ends in
            ' the catch below as an alert.
            If _logger.IsDebugEnabled Then
                _logger.DebugFormat("Found {0} entries to display", visibleEntries.Count.ToString)
            End If

            ' delegate entry objects to scheduler
            schedule.DataSource = visibleEntries
            ' DataBind raises AppointmentDataBound once per entry, where its fields are copied
            ' into attributes and the user's colour is applied.
            schedule.DataBind()
        Catch ex As Exception
            If _logger.IsFatalEnabled Then
                _logger.Fatal("Exception while loading appointments", ex)
            End If
            ' Errors are shown in the browser as an alert instead of being thrown, so the page
            ' still renders.
            ShowError(ex)
        End Try
    End Sub

    Private Sub ClearDetailPanel()
        lblAppSubject.Text = String.Empty
        lblAppEnd.Text = String.Empty
        lblAppStart.Text = String.Empty
    End Sub

    Private Sub GetUsers()
        Try
            If _logger.IsDebugEnabled Then
                _logger.Debug("Loading all database users into users grid")
            End If

            ' create data table for users grid
            Dim userDataTable As New DataTable()
            ' NameDisplay is the text shown to the user; Name is the value GetScheduleValues reads
            ' back as the data key of a selected row.
            userDataTable.Columns.Add(New DataColumn("NameDisplay"))
            userDataTable.Columns.Add(New DataColumn("Name"))

            ' add users
            Dim newRow As DataRow
            Dim dbUser As User
            With _database
                For Each dbUser In .Users
                    newRow = userDataTable.NewRow()
                    newRow("Name") = dbUser.Name
                    ' For example, Name "ADM" and FullName "Administrator" give "ADM
                    ' (Administrator)".
                    newRow("NameDisplay") = dbUser.Name & " (" & dbUser.FullName & ")"
                    userDataTable.Rows.Add(newRow)
                Next
            End With

            ' delegate to grid
            Me.gridUsers.DataSource = userDataTable
            Me.gridUsers.DataBind()
        Catch ex As Exception
            ' Rethrown so Page_Load logs it and passes it on.
            Throw
        End Try
    End Sub

    Private Sub InitDatabase()
        ' get database instance
        _server = New Server
        _database = _server.Open("C:\orgdb50\braraVioCRM2010-Professional.odb", "ADMIN", "", OrgDbOpenEnum.OrgDbOpenDefault)

        SyncLock Session
            Session("mServer") = _server
            Session("mDatabase") = _database
        End SyncLock
    End Sub

    Private Sub calendar_SelectionChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.Calendar.SelectedDatesEventArgs) Handles calendar.SelectionChanged
        ' The scheduler follows the date picked in the calendar, then appointments are read again
        ' for the new view.
        Me.schedule.SelectedDate = calendar.SelectedDate
        GetScheduleValues()
    End Sub

    ''' <summary>
    ''' Fills the detail labels from the string attributes that UpdateAppointmentAttributes put on
    ''' the appointment; text values are HTML-encoded, start and end are written as they convert to
    ''' strings.
    ''' </summary>
    Private Sub UpdateDetailPanel(ByVal app As Appointment)
        Try
            If app Is Nothing Then
                ' A missing appointment, such as an ID not found by FindByID, ends here; the
                ' callers catch it and show an alert.
                Throw New NullReferenceException("appointment is null")
            End If

            Me.lblAppSubject.Text = HttpUtility.HtmlEncode(app.Subject)
            Me.lblAppStart.Text = app.Start
            Me.lblAppEnd.Text = app.End

            Dim infoPrq, recordOid As String
            ' The stored table name is only a key: it is replaced by the table's title, and by the
            ' evaluated TitlePrq when the table has one; if the lookup fails the raw key is shown.
            Dim tableName As String = app.Attributes("TableName")
            Try
                Dim table As braraVio.Interop.DbServer.Table = _database.Tables(CObj(tableName))
                tableName = table.Title
                If (table.TitlePrq IsNot Nothing) Then
                    tableName = (table.TitlePrq.Evaluate(braraVio.Interop.DbServer.OrgDbFieldEvalModesEnum.OrgDbFieldEvalDefault)).ToString
                End If
            Catch ex As Exception
                If _logger.IsWarnEnabled Then
                    _logger.Warn(String.Format("exception while reading table => {0}", app.Attributes("TableName")), ex)
                End If
            End Try

            Me.lblAppTablename.Text = HttpUtility.HtmlEncode(tableName)
            Me.lblAppResponsible.Text = HttpUtility.HtmlEncode(app.Attributes("Responsible"))
            Me.lblAppMemo.Text = HttpUtility.HtmlEncode(app.Attributes("Memo"))
            Me.lblAppType.Text = HttpUtility.HtmlEncode(app.Attributes("Type"))

            infoPrq = app.Attributes("InfoPrq")
            recordOid = app.Attributes("RecordOid")

            ' When both table name and record oid are present, the info text is kept only if
            ' FindOid reports the record; False or an exception clears it. When either is empty,
            ' FindOid is not called and the stored info text is kept.
            Dim uTableName As String = app.Attributes("TableName")
            If Not String.IsNullOrEmpty(uTableName) AndAlso _
                    Not String.IsNullOrEmpty(recordOid) Then

                ' On a failure the info text below is not evaluated, and the label shows a blank.
                Try
                    If Not _database.Tables(CObj(uTableName)).FindOid(recordOid) Then infoPrq = Nothing
                Catch ex As Exception
                    If _logger.IsWarnEnabled Then
                        _logger.Warn(String.Format("exception while finding record => {0}", recordOid), ex)
                    End If
                    infoPrq = Nothing
                End Try

            End If

            If Not String.IsNullOrEmpty(infoPrq) Then
                ' The request text is evaluated against the database and the result encoded before
                ' line breaks are replaced, so the added <br/> tags are not escaped.
                Dim infoPrqEval As _Request = _database.Parser.CreateRequest(infoPrq, 0)
                Me.lblAppInfo.Text = HttpUtility.HtmlEncode(infoPrqEval.Evaluate())
            Else
                ' A non-breaking space keeps the label from rendering empty.
                Me.lblAppInfo.Text = "&nbsp;"
            End If

            ' HtmlEncode leaves CR LF as they are, so "a" CR LF "b" becomes "a<br/>b".
            Me.lblAppInfo.Text = lblAppInfo.Text.Replace(vbCrLf, "<br/>")
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Protected Sub btnAppointmentDetails_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAppointmentDetails.Click
        Try
            ' Nothing is loaded while the detail panel is hidden.
            If Not pnlDetails.Visible Then
                Return
            End If

            Dim app As Appointment
            ' The ID comes from the appointmentId control and must match a loaded appointment;
            ' otherwise UpdateDetailPanel throws and an alert is shown.
            Dim id As String = appointmentId.Value
            app = Me.schedule.Appointments.FindByID(CType(id, Object))

            UpdateDetailPanel(app)

        Catch ex As Exception
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while filling detail values", ex)
            End If
            ShowError(ex)
        End Try
    End Sub

    Private Sub schedule_AppointmentCommand(ByVal sender As Object, ByVal e As AppointmentCommandEventArgs) Handles schedule.AppointmentCommand
        Try
            If _logger.IsDebugEnabled Then
                _logger.DebugFormat("Appointment command fired => {0}", e.CommandName)
            End If
            ' The flag is set before any form value is read, so even when building the entry
            ' fails, schedule_AppointmentUpdate in the same postback still returns without
            ' writing.
            If (e.CommandName = "Update") Then
                _advanceUpdate = True
                If _logger.IsDebugEnabled Then
                    _logger.Debug("Filling entry from advanced form values")
                End If

                Dim updatedApp As Appointment = Nothing
                ' The entry is built only from the advanced form's controls; Creator, Inbound and
                ' Confidential are written on this path and not on the inline one.
                Dim appEntry As New Entry(CType(e.Container.Appointment.ID, String))

                Dim cboBoxResponsible As RadComboBox = CType(e.Container.FindControl("cboResponsible"), RadComboBox)
                Dim cboBoxCreator As RadComboBox = CType(e.Container.FindControl("cboCreator"), RadComboBox)
                Dim cboBoxType As RadComboBox = CType(e.Container.FindControl("cboType"), RadComboBox)

                Dim txtSubject As TextBox = CType(e.Container.FindControl("txtSubject"), TextBox)
                Dim txtMemo As TextBox = CType(e.Container.FindControl("txtMemo"), TextBox)

                Dim chkInbound As CheckBox = CType(e.Container.FindControl("chkInbound"), CheckBox)
                Dim chkDone As CheckBox = CType(e.Container.FindControl("chkDone"), CheckBox)
                Dim chkConfidential As CheckBox = CType(e.Container.FindControl("chkConfidential"), CheckBox)

                Dim rdbAssociation As RadioButton = CType(e.Container.FindControl("rdbAppointment1"), RadioButton)
                Dim rdbFree As RadioButton = CType(e.Container.FindControl("rdbAppointment2"), RadioButton)

                Dim dtStart As RadDateTimePicker = CType(e.Container.FindControl("dtStart"), RadDateTimePicker)
                Dim dtEnd As RadDateTimePicker = CType(e.Container.FindControl("dtEnd"), RadDateTimePicker)

                With appEntry
                    .Responsible = cboBoxResponsible.SelectedValue
                    .Creator = cboBoxCreator.SelectedValue
                    ' Type is stored by item text, which is also what schedule_FormCreated matches
                    ' with FindItemByText.
                    .Type = cboBoxType.SelectedItem.Text
                    .Memo = txtMemo.Text

                    .Inbound = chkInbound.Checked
                    .Done = chkDone.Checked
                    .Confidential = chkConfidential.Checked
                    .Associated = rdbAssociation.Checked

                    .Subject = txtSubject.Text
                    .StartDate = dtStart.SelectedDate
                    .EndDate = dtEnd.SelectedDate
                    .TableName = e.Container.Appointment.Attributes("TableName")

                    ' The rendered appointment is updated in place, so the scheduler shows the new
                    ' time and subject without reloading from the database.
                    updatedApp = schedule.Appointments.FindByID(CType(.RecordOid, Object))
                    updatedApp.Start = .StartDate
                    updatedApp.End = .EndDate
                    updatedApp.Subject = .Subject

                End With

                If _logger.IsDebugEnabled Then
                    _logger.Debug("Updating appointment entry in database")
                End If

                ' Order matters: the database is written first, then the attributes are rebuilt
                ' from the entry, and the detail panel then reads those fresh attributes.
                _calendarService.UpdateEntry(_database, appEntry)
                UpdateAppointmentAttributes(appEntry, updatedApp)
                Me.UpdateDetailPanel(updatedApp)

            ElseIf (e.CommandName = "Insert") Then
                _advanceInsert = True
            End If

        Catch ex As Exception
            If _logger.IsFatalEnabled Then
                _logger.Fatal("Exception while processing appointment command", ex)
            End If
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the attributes and adds eleven keys, so no stale or duplicate key survives. Booleans
    ''' are stored as "True" or "False", which the handlers below convert back with CType. A failure
    ''' is only logged and leaves whatever keys were added before it.
    ''' </summary>
    Private Sub UpdateAppointmentAttributes(ByRef entry As Entry, ByVal app As Appointment)
        Try
            If _logger.IsDebugEnabled Then
                _logger.DebugFormat("Updating attributes for entry => {0}", entry.RecordOid)
            End If
            app.Attributes.Clear()

            app.Attributes.Add("TableName", entry.TableName)
            app.Attributes.Add("Associated", entry.Associated.ToString)
            app.Attributes.Add("Confidential", entry.Confidential.ToString)
            app.Attributes.Add("Creator", entry.Creator)
            app.Attributes.Add("Responsible", entry.Responsible)
            app.Attributes.Add("Memo", entry.Memo)
            app.Attributes.Add("Type", entry.Type)
            app.Attributes.Add("Inbound", CStr(entry.Inbound))
            app.Attributes.Add("Done", CStr(entry.Done))
            app.Attributes.Add("RecordOid", entry.RecordOid)
            app.Attributes.Add("InfoPrq", entry.Definition.InfoPrq)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while updating attributes", ex)
            End If
        End Try
    End Sub

    Private Sub schedule_AppointmentDataBound(ByVal sender As Object, ByVal e As SchedulerEventArgs) Handles schedule.AppointmentDataBound
        Try
            ' DataItem is an Entry because GetScheduleValues binds a List(Of Entry).
            Dim entry As Entry = CType(e.Appointment.DataItem, Entry)
            UpdateAppointmentAttributes(entry, e.Appointment)
            SetAppointmentColorForUser(e.Appointment, entry)

        Catch ex As Exception
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while processing databinding", ex)
            End If
        End Try
    End Sub

    Private Sub SetAppointmentColorForUser(ByVal app As Appointment, ByVal entry As Entry)
        With app
            Try
                Dim userColor As Integer = _calendarService.GetUserColor(entry.Responsible, _database)
                ' A colour of zero or less leaves the appointment's default foreground.
                If userColor > 0 Then
                    .ForeColor = Color.FromArgb(userColor)
                End If
            Catch ex As Exception
                If _logger.IsWarnEnabled Then
                    _logger.Warn("Exception while updating color for appointment", ex)
                End If
            End Try
        End With
    End Sub

    Private Sub schedule_AppointmentDelete(ByVal sender As Object, ByVal e As SchedulerCancelEventArgs) Handles schedule.AppointmentDelete
        ' nop
    End Sub

    ''' <summary>
    ''' This handles inline moves and resizes. It saves time, subject and table name and gives memo,
    ''' type, responsible and done back as they stand (UpdateEntry writes them too).
    ''' </summary>
    Private Sub schedule_AppointmentUpdate(ByVal sender As Object, ByVal e As AppointmentUpdateEventArgs) Handles schedule.AppointmentUpdate
        Try
            If _logger.IsDebugEnabled Then
                _logger.Debug("Updating appointment entry in database")
            End If

            ' The advanced form's Update command has already written the full entry in
            ' schedule_AppointmentCommand during this postback. Returning here stops a second
            ' write from an entry that carries only start, end, subject, memo, type, responsible,
            ' done, table name and the Associated flag.
            If (_advanceUpdate) Then
                Return
            End If

            ' The inline path takes its values from the modified appointment and from the
            ' attributes set at data binding, so memo, type, responsible and done go back
            ' unchanged.
            Dim id As String = CType(e.ModifiedAppointment.ID, String)
            Dim appEntry As New Entry(id)

            appEntry.StartDate = e.ModifiedAppointment.Start
            appEntry.EndDate = e.ModifiedAppointment.End
            appEntry.Subject = e.ModifiedAppointment.Subject
            appEntry.TableName = e.ModifiedAppointment.Attributes("TableName")
            appEntry.Memo = e.ModifiedAppointment.Attributes("Memo")
            appEntry.Type = e.ModifiedAppointment.Attributes("Type")
            appEntry.Responsible = e.ModifiedAppointment.Attributes("Responsible")
            appEntry.Done = CType(e.ModifiedAppointment.Attributes("Done"), Boolean)

            appEntry.Associated = CType(e.ModifiedAppointment.Attributes("Associated"), Boolean)

            Me._calendarService.UpdateEntry(Me._database, appEntry)

        Catch ex As Exception
            If _logger.IsFatalEnabled Then
                _logger.Fatal("Exception while updating entry", ex)
            End If
            ShowError(ex)
        End Try
    End Sub

    Private Sub gridUsers_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridUsers.SelectedIndexChanged
        ' A changed user selection reloads the appointments for the new set of users.
        GetScheduleValues()
    End Sub

    Private Sub schedule_FormCreated(ByVal sender As Object, ByVal e As SchedulerFormCreatedEventArgs) Handles schedule.FormCreated
        Dim scheduler As RadScheduler = CType(sender, RadScheduler)

        If (e.Container.Mode = SchedulerFormMode.Edit) Then

        ElseIf (e.Container.Mode = SchedulerFormMode.AdvancedEdit) Then
            Dim id As String = CType(e.Appointment.ID, String)
            Dim aTablename As String = e.Appointment.Attributes("TableName")

            ' An appointment whose end lies before now shows a warning notice in the advanced
            ' form.
            If (e.Appointment.End < DateTime.Now) Then
                Dim pnlWarning As Panel = CType(e.Container.FindControl("pnlNotice"), Panel)
                Dim lblNotice As Label = CType(e.Container.FindControl("lblNotice"), Label)

                pnlWarning.Visible = True
                lblNotice.Text = "Warnung: Dieser Termin liegt in der Vergangenheit!"
            End If

            Dim rdbAppointment As RadioButton = CType(e.Container.FindControl("rdbAppointment1"), RadioButton)
            Dim rdbFree As RadioButton = CType(e.Container.FindControl("rdbAppointment2"), RadioButton)

            Dim chkBoxConfient As CheckBox = CType(e.Container.FindControl("chkConfidential"), CheckBox)
            Dim chkBoxInbound As CheckBox = CType(e.Container.FindControl("chkInbound"), CheckBox)
            Dim chkBoxDone As CheckBox = CType(e.Container.FindControl("chkDone"), CheckBox)
            Dim txtMemo As TextBox = CType(e.Container.FindControl("txtMemo"), TextBox)

            ' The memo box is prefilled from the appointment's Memo attribute.
            txtMemo.Text = CType(e.Container, SchedulerAppointmentContainer).Appointment.Attributes("Memo")

            ' Uses the radio's state as the form template creates it, before the Associated
            ' attribute below sets it.
            If (rdbAppointment.Checked AndAlso Not _database Is Nothing) Then
                Dim txtInfo As TextBox = CType(e.Container.FindControl("txtInfo"), TextBox)
                txtInfo.Text = _database.Parser.CreateRequest("FormatPostAdresse(0, False)").Evaluate.ToString()
            End If

            ' The Associated attribute selects one radio and disables the other; the confidential
            ' box is enabled and checked only for free appointments.
            If CType(e.Appointment.Attributes("Associated"), Boolean) Then
                rdbAppointment.Checked = True
                rdbAppointment.Enabled = True

                rdbFree.Enabled = False
                rdbFree.Checked = False

                chkBoxConfient.Enabled = False
                chkBoxConfient.Checked = False
            Else
                rdbAppointment.Checked = False
                rdbAppointment.Enabled = False

                rdbFree.Enabled = True
                rdbFree.Checked = True

                chkBoxConfient.Enabled = True
                chkBoxConfient.Checked = True
            End If

            Dim cboBoxResponsible As RadComboBox = CType(e.Container.FindControl("cboResponsible"), RadComboBox)
            Dim cboBoxCreator As RadComboBox = CType(e.Container.FindControl("cboCreator"), RadComboBox)
            Dim cboBoxType As RadComboBox = CType(e.Container.FindControl("cboType"), RadComboBox)

            ' The lists are rebuilt each time the form is created; each item shows the full name
            ' and carries the user name as value, which is what the Update command saves.
            If Not _database Is Nothing Then

                cboBoxResponsible.Items.Clear()
                cboBoxCreator.Items.Clear()
                Dim u As User
                With _database
                    For Each u In .Users
                        ' zuständiger
                        cboBoxResponsible.Items.Add(New RadComboBoxItem(u.DisplayName(OrgDbDisplayNameEnum.OrgDbFullName), u.Name))
                        ' ersteller
                        cboBoxCreator.Items.Add(New RadComboBoxItem(u.DisplayName(OrgDbDisplayNameEnum.OrgDbFullName), u.Name))
                    Next
                End With

                ' get types
                cboBoxType.Items.Clear()
                Dim value As String
                ' The type choices are the lookup values of the "Typ" field in the appointment's
                ' own table.
                For Each value In _database.Tables(CObj(e.Appointment.Attributes("TableName"))).Fields("Typ").LookupValues.Value
                    cboBoxType.Items.Add(New RadComboBoxItem(value))
                Next

                ' Each preselection has its own Try: when a stored value is not in the list,
                ' FindItemByValue returns Nothing, setting Selected throws, and the combo keeps
                ' its default without stopping the steps below.
                Try
                    cboBoxResponsible.FindItemByValue(e.Appointment.Attributes("Responsible")).Selected = True
                Catch ex As Exception
                End Try

                Try
                    cboBoxCreator.FindItemByValue(e.Appointment.Attributes("Creator")).Selected = True
                Catch ex As Exception
                End Try

                Try
                    cboBoxType.FindItemByText(e.Appointment.Attributes("Type")).Selected = True
                Catch ex As Exception
                End Try

                Try
                    ' A Done value that is not a Boolean string throws here and leaves the box as
                    ' the template made it.
                    chkBoxDone.Checked = CType(e.Appointment.Attributes("Done"), Boolean)
                Catch ex As Exception
                End Try

                Try
                    chkBoxInbound.Checked = CType(e.Appointment.Attributes("Inbound"), Boolean)
                Catch ex As Exception

                End Try

            End If

        End If
    End Sub

    Private Sub schedule_NavigationCommand(ByVal sender As Object, ByVal e As SchedulerNavigationCommandEventArgs) Handles schedule.NavigationCommand
        Dim start As DateTime = schedule.VisibleRangeStart
        Dim [end] As DateTime = schedule.VisibleRangeEnd
    End Sub

    Private Sub schedule_NavigationComplete(ByVal sender As Object, ByVal e As SchedulerNavigationCompleteEventArgs) Handles schedule.NavigationComplete
        ' Navigation changes the visible range, so appointments are read again for the new range.
        GetScheduleValues()
    End Sub

    Private Sub rdbAppInterval_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdbAppInterval.SelectedIndexChanged
        ' The selected item's value is read as minutes, for example "30" gives half-hour rows; a
        ' non-numeric value makes CInt throw.
        Me.schedule.MinutesPerRow = CInt(Me.rdbAppInterval.SelectedValue)
    End Sub

    Private Sub schedule_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles schedule.PreRender
        ' The label text serves as the format string; for example, "{0} entries" with 12
        ' appointments becomes "12 entries". The label keeps no view state, so every request
        ' starts again from the markup's format.
        Me.lblAppEntries.Text = String.Format(lblAppEntries.Text, Me.schedule.Appointments.Count)
    End Sub

    Private Sub ShowError(ByVal ex As Exception)
        ' Only the exception's message reaches the user; details stay in the log.
        ShowError(ex.Message)
    End Sub

    Private Sub ShowError(ByVal message As String)
        ' The message is escaped for a JavaScript string so quotes or line breaks cannot break the
        ' alert; with the fixed key, a second error in the same request does not add another
        ' block.
        ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "alertError", "alert('" & HttpUtility.JavaScriptStringEncode(message) & "');", True)
    End Sub

    Private Sub RadAjaxManager1_AjaxSettingCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.AjaxSettingCreatedEventArgs) Handles RadAjaxManager1.AjaxSettingCreated
        If e.Initiator.ClientID = "schedule" Then
            Dim updatePanel As String = e.UpdatePanel.ClientID
        End If
    End Sub


#End Region

End Class
End Namespace
