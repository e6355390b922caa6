' A user control that creates a new "Vorgaenge" record from a standard subject, or lists released
' workflow records for the two other modes. Each request reuses the server and database objects
' cached in session state, or opens and caches them when none exist. Page_Load must therefore run
' before every other handler, which all read _database. On the first request the subject and
' responsible-user comboboxes are filled. Grid selection and the radio buttons switch which
' responsible-user controls are enabled, and OK writes the record and then reloads the opener
' window or shows an alert.
Imports braraVio.Interop.DbServer
Imports log4net
Imports System.Collections.Generic

Imports Telerik
Imports Telerik.Web
Imports Telerik.Web.UI
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace braraVio.Web
Partial Public Class ctl_OSWFG_FAutoVorgaenge
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Shared by all instances of the control, so every request logs through one logger.
    ''' </summary>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(ctl_OSWFG_FAutoVorgaenge))

    ''' <summary>
    ''' Set only in Page_Load, from session or through InitDatabase, and read by every handler
    ''' below.
    ''' </summary>
    Private _server As Object
    Private _database As Database

    ''' <summary>
    ''' Any failure here disables btnOk, so the user cannot submit when the database or the
    ''' comboboxes failed to load.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If Session("mServer") IsNot Nothing Then
                ' Locks on the session object so the server and database pair is read together,
                ' matching the lock InitDatabase takes when it stores them.
                SyncLock (Session)
                    _server = Session("mServer")
                    _database = CType(Session("mDatabase"), Database)
                End SyncLock
            Else
                Call InitDatabase()
            End If

            ' Filling only on the first request keeps postbacks from clearing the items and
            ' resetting the user's selection.
            If Not Page.IsPostBack Then
                Call LoadStandardSubjectCombobox()
                Call LoadUsers()
            End If
        Catch ex As Exception
            btnOk.Enabled = False
            If _logger.IsErrorEnabled Then _logger.Error("Exception while loading page", ex)
        End Try
    End Sub

    Private Sub LoadStandardSubjectCombobox()
        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Loading default values from lt_StandardVorgang")
            Me.cboStandardSubject.Items.Clear()
            Dim value As String

            ' Each element of the persisted variable is assigned to a String, so an element that
            ' cannot convert throws; the rethrow below sends the failure to Page_Load.
            For Each value In CType(_database.Parser.PersistVars("lt_StandardVorgang").Value, IEnumerable)
                Me.cboStandardSubject.Items.Add(New RadComboBoxItem(value))
            Next

        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while loading standard subject cbo", ex)
            Throw
        End Try
    End Sub

    Private Sub LoadUsers()
        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Loading all database users into combobox")
            Me.cboResponsible.Items.Clear()

            Dim singleUser As User
            For Each singleUser In _database.Users
                ' Item text is the short display name, while the value is the user's Name. If the
                ' current user matches more than one entry, the last match stays selected; with no
                ' match, the default selection is kept.
                Me.cboResponsible.Items.Add(New RadComboBoxItem(singleUser.DisplayName(OrgDbDisplayNameEnum.orgDbDisplayNameEnum_Short), singleUser.Name))
                If singleUser.Name = _database.Users.CurrentUser.Name Then
                    Me.cboResponsible.SelectedIndex = Me.cboResponsible.Items.Count - 1
                End If
            Next
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while filling user cbo", ex)
            Throw
        End Try
    End Sub

    Private Sub InitDatabase()
        Try
            _server = New ServerClass
            _database = CType(_server.Open("C:\orgdb50\braraVioCRM2010-Professional.odb", "ADMIN", "", OrgDbOpenEnum.orgDbOpenEnum_Normal), Database)

            ' Stores both objects so later requests in this session skip opening the database
            ' again.
            SyncLock (Session)
                Session("mServer") = _server
                Session("mDatabase") = _database
            End SyncLock

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds a two-column table for the grid, whose RecordOID column is read back as the data key
    ''' in gridWorkflows_SelectedIndexChanged. On an exception the grid still binds to whatever rows
    ''' were collected before it, possibly none.
    ''' </summary>
    Private Sub gridWorkflows_NeedDataSource(ByVal source As Object, ByVal e As GridNeedDataSourceEventArgs) Handles gridWorkflows.NeedDataSource

        Dim mDt As New DataTable
        mDt.Columns.Add(New DataColumn("Workflow", GetType(String)))
        mDt.Columns.Add(New DataColumn("RecordOID", GetType(String)))

        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Loading records from OSWFG_Vorgaenge")
            Dim osWfgVorgaenge As braraVio.Interop.DbServer.Table = _database.Tables.Item("OSWFG_Vorgaenge")

            ' Activating the default index and moving to the top makes the loop start at the first
            ' record in default order.
            osWfgVorgaenge.Indexes.ActivateDefault()
            osWfgVorgaenge.GoTop()
            Dim mRow As DataRow
            Dim mActTable As String
            Dim mActStatus As String

            While Not osWfgVorgaenge.Eof
                mActTable = CType(osWfgVorgaenge.Fields("Aktivitaetentabelle").Value, String)
                mActStatus = CType(osWfgVorgaenge.Fields("Status").Value, String)

                If _logger.IsDebugEnabled Then _logger.Debug("Checking for table and/or status")
                ' A record is listed only when its status is "freigegeben" and its activity table
                ' is "Aktivitaeten" or empty. For example, an empty table name with status
                ' "freigegeben" is listed, but "Aktivitaeten" with any other status is not.
                If (mActTable = "Aktivitaeten" Or String.IsNullOrEmpty(mActTable)) And mActStatus = "freigegeben" Then
                    mRow = mDt.NewRow()
                    mRow("RecordOID") = osWfgVorgaenge.RecordOid
                    mRow("Workflow") = osWfgVorgaenge.Fields("Betreff").Value
                    mDt.Rows.Add(mRow)
                End If

                ' Advances the cursor; without it Eof never becomes true.
                osWfgVorgaenge.Skip(1)
            End While
            osWfgVorgaenge = Nothing
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while loading workflow records", ex)
        End Try

        Me.gridWorkflows.DataSource = mDt
    End Sub

    Private Sub gridWorkflows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridWorkflows.SelectedIndexChanged
        Dim osWfgVorgaenge As braraVio.Interop.DbServer.Table = _database.Tables.Item("OSWFG_Vorgaenge")

        ' Only the first selected item is used, and its OID comes from the grid's data key.
        Dim workfowtItem As GridEditableItem = CType(Me.gridWorkflows.SelectedItems(0), GridEditableItem)
        Dim mRecordOID As String = workfowtItem.GetDataKeyValue("RecordOID").ToString

        ' If no record has this OID, the controls are left as they were.
        If osWfgVorgaenge.FindOid(mRecordOID) Then
            ' When benutzerabhaengig is 0, the "use" option is forced on and the responsible
            ' combobox is disabled.
            If osWfgVorgaenge.Fields("benutzerabhaengig").Value = 0 Then
                Me.cboResponsible.Enabled = False
                Me.rdbResCreate.Checked = False
                Me.rdbResUse.Checked = True
            Else
                Me.cboResponsible.Enabled = True
                Me.rdbResCreate.Enabled = True
                Me.rdbResUse.Enabled = True
            End If

            ' This block runs after the previous one and overrides its enabled states. If
            ' voreinstellungaenderbar is true, cboResponsible ends up enabled even when
            ' benutzerabhaengig is 0.
            If Not osWfgVorgaenge.Fields("voreinstellungaenderbar").Value Then
                Me.cboResponsible.Enabled = False
                Me.rdbResUse.Enabled = False
                Me.rdbResCreate.Enabled = False
            Else
                Me.cboResponsible.Enabled = True
                Me.rdbResUse.Enabled = True
                Me.rdbResCreate.Enabled = True
            End If
        End If
        osWfgVorgaenge = Nothing
    End Sub

    ''' <summary>
    ''' Handles the three mode radio buttons, told apart by control ID; any other ID changes
    ''' nothing. Standard mode disables the workflow controls, and both workflow modes enable them.
    ''' </summary>
    Protected Sub rdb_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If TypeOf sender Is RadioButton Then
            Dim rdb As RadioButton = CType(sender, RadioButton)
            Dim mID As String = rdb.ID

            Select Case mID
                Case "rdbStandardActivity"
                    Me.gridWorkflows.Enabled = False
                    Me.cboResponsible.Enabled = False
                    Me.rdbResUse.Enabled = False
                    Me.rdbResCreate.Enabled = False
                Case "rdbNewWorkflowActivity"
                    Me.gridWorkflows.Enabled = True
                    Me.cboResponsible.Enabled = True
                    Me.rdbResUse.Enabled = True
                    Me.rdbResCreate.Enabled = True
                Case "rdbAddWorkflowToActivity"
                    Me.gridWorkflows.Enabled = True
                    Me.cboResponsible.Enabled = True
                    Me.rdbResUse.Enabled = True
                    Me.rdbResCreate.Enabled = True
            End Select
        End If
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        Try
            ' Only the standard-activity mode writes a record. An empty subject throws, and the
            ' catch below turns it into a browser alert.
            If Me.rdbStandardActivity.Checked Then
                If String.IsNullOrEmpty(Me.cboStandardSubject.Text) Then
                    Throw New Exception(Resources.ErrorString.EmptyVorgangName)
                End If

                Dim mVorgaenge As braraVio.Interop.DbServer.Table = _database.Tables.Item("Vorgaenge")
                ' Starting from the table's default record means unset fields keep their defaults.
                ' Only the subject, the current user as responsible, and the start time are set.
                mVorgaenge.Record = mVorgaenge.DefaultRecord
                mVorgaenge.Fields("Betreff").Value = Me.cboStandardSubject.Text
                mVorgaenge.Fields("Verantwortlich").Value = _database.Users.CurrentUser.Name
                mVorgaenge.Fields("Start").Value = Date.Now
                mVorgaenge.Insert()
                mVorgaenge = Nothing
            ElseIf Me.rdbNewWorkflowActivity.Checked Then
            ElseIf Me.rdbAddWorkflowToActivity.Checked Then
            End If

            ' On success, the script reloads the opener page and closes this window.
            ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "OkClose", "window.opener.location.href=window.opener.location.href;window.close();", True)
        Catch ex As Exception
            Dim mErrMessage As String = ex.Message

            ' For COM exceptions, the message also names the field in Vorgaenge whose last save
            ' failed.
            If TypeOf ex Is System.Runtime.InteropServices.COMException Then
                mErrMessage &= " Feld: " & _database.Tables.Item("Vorgaenge").LastSaveErrorField.Name
            End If

            ' JavaScriptStringEncode escapes quotes and line breaks so the message cannot break
            ' the alert's string literal.
            ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "AlertError", "alert('" & HttpUtility.JavaScriptStringEncode(mErrMessage) & "');", True)
        End Try
    End Sub

End Class
End Namespace
