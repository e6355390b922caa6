''' <summary>
''' Lets a user build the save configuration for a table: which call-data items go into which table
''' fields, plus optional record-display settings and master-table data. The caller fills
''' m_rSaveTable, m_bEdit, m_aTables and m_DbAdmin before showing the dialog, and reads m_rSaveTable
''' back after an OK result. The list view is the working copy. Every edit, focus loss or table
''' switch goes through SaveListViewToRecord, so m_rSaveTable always mirrors the visible table. When
''' the table selection changes, the outgoing table's state is cached in m_cTmpRecords under its
''' name. Switching back to that table restores it instead of resetting it to defaults.
''' </summary>
Friend Class frmSaveConf
    inherits System.Windows.Forms.Form

	'''''''''' Declarations ''''''''''
	Private Const gcMod As String = "frmSaveConf"

    ''' <summary>
    ''' Configuration passed in and out of the dialog. On close it holds only the table currently
    ''' shown, with table set from m_sLastTable.
    ''' </summary>
    Friend m_rSaveTable As clsConfiguration.rSaveTable
	''' <summary>
	''' When True, the table combobox is locked, so an existing configuration cannot be moved to
	''' another table.
	''' </summary>
	Friend m_bEdit As Boolean
	''' <summary>
	''' Table list handed to LoadFilterTablesToCombo to decide which tables the combobox offers.
	''' </summary>
	Friend m_aTables() As String

    ''' <summary>
    ''' Per-table snapshots of unsaved edits, keyed by table name, so that switching tables in the
    ''' combobox does not lose work.
    ''' </summary>
    Private m_cTmpRecords As New Collection

    ''' <summary>
    ''' Master-table form data has no visible control, so it is carried here. It is copied into each
    ''' saved record and handed to frmMasterTbl for editing.
    ''' </summary>
    Private m_HiddendField_oMasterForm As New Collection
	''' <summary>
	''' Name of the table whose data the list view currently shows. It lags behind cbTable.Text
	''' during a switch, which is how the outgoing table is identified.
	''' </summary>
	Private m_sLastTable As String
	Private ExprEdit As New braraVio.Interop.ExprEditor.ExprEditor

    ''' <summary>
    ''' Gates every editing control. Without it, the dialog can only be viewed.
    ''' </summary>
    Friend m_DbAdmin As Boolean

    Private Sub frmSaveConf_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' Esc closes with Cancel, so the caller ignores whatever m_rSaveTable now holds.
        If e.KeyCode = Keys.Escape Then
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The order matters: the combobox must be filled before the list view, because LoadListView
    ''' reads cbTable.Text. m_sLastTable is set only afterwards. This keeps the SelectedIndexChanged
    ''' events raised while filling the combobox harmless, since SaveAndLoadListView does nothing
    ''' while m_sLastTable is empty.
    ''' </summary>
    Private Sub frmSaveConf_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Name = gcMod
            'Translate form.
            myApp.Lang.TranslateForm(Me)

            'Initialize columns
            InitColumns()

            'Load combobox.
            LoadCombo()

            ' Starts with no cached tables, so earlier edits in a reused form instance cannot leak
            ' in.
            m_cTmpRecords.Clear()

            'Load Listview
            LoadListView()

            ' Marks the loaded table as the one on screen, so the first save and the first switch
            ' are attributed to it.
            m_sLastTable = cbTable.Text

            'Save Records from Listview to rSaveRecords()
            SaveListViewToRecord()

            ' In both branches Edit and Delete end up disabled until a row is selected, and New
            ' follows m_DbAdmin. SelectedItemChanged enables the other two later.
            New_Button.Enabled = m_DbAdmin
            Edit_Button.Enabled = m_DbAdmin
            Delete_Button.Enabled = m_DbAdmin
            If m_DbAdmin = True Then
                New_Button.Enabled = m_DbAdmin
                Edit_Button.Enabled = False
                Delete_Button.Enabled = False
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    '''''''''' Subs & Functions ''''''''''
    Private Sub InitColumns()
        Try
            'ListView
            Dim sText As String

            ' Column texts come from the language table, with English fallbacks when an entry is
            ' missing.
            sText = myApp.Lang.Text(38, "Call data")
            lvTable.Columns.Item(0).Text = sText

            sText = myApp.Lang.Text(39, "Field")
            lvTable.Columns.Item(1).Text = sText

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    Private Sub LoadCombo()
        Try
            'Load combobox.
            myApp.oDatabase.LoadFilterTablesToCombo(cbTable, m_rSaveTable.table, m_aTables)
            If m_bEdit = True Then
                cbTable.Enabled = False
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    Private Sub LoadListView()
        Try
            ' With no table selected, the list view and display settings stay as the designer left
            ' them.
            If Not cbTable.Text = "" Then
                'Load the ListView to the current table selected in the Combobox!

                If cbTable.Text = m_rSaveTable.table Then
                    ' Stored rows are used only when they belong to the selected table and there
                    ' is at least one. Otherwise the 11 default rows and default display settings
                    ' are shown.
                    If m_rSaveTable.cRecordsCollection.Count > 0 Then
                        'Loop through all records and insert them into the
                        'ListView.
                        Dim recList As clsConfiguration.rSaveRecord
                        Dim itmListItem As System.Windows.Forms.ListViewItem
                        lvTable.Items.Clear()
                        For Each recList In m_rSaveTable.cRecordsCollection
                            itmListItem = New ListViewItem
                            itmListItem.Text = recList.field_c
                            itmListItem.SubItems.Add(recList.field_t)
                            ' The record's index doubles as the item's Name. SaveListViewToRecord
                            ' uses it as the collection key, so it must stay unique.
                            itmListItem.Name = recList.index
                            lvTable.Items.Add(itmListItem)
                        Next

                        'Load Display config.
                        LoadDisplayConfig()
                    Else
                        lvTable.Items.Clear()
                        LoadListViewDefault()
                        LoadDisplayConfigDefault()
                    End If
                Else
                    'From default values!
                    lvTable.Items.Clear()
                    LoadListViewDefault()
                    LoadDisplayConfigDefault()
                End If
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the 11 fixed rows named SAR_0 to SAR_10, each with an empty field. These occupy list
    ''' positions 0 to 10, which the "&gt; 10" checks elsewhere rely on to treat them as
    ''' non-deletable, with a fixed call-data name.
    ''' </summary>
    Private Sub LoadListViewDefault()
        Try
            Dim itmListItem As System.Windows.Forms.ListViewItem

            itmListItem = New ListViewItem
            itmListItem.Text = myApp.Lang.Text(40, "Name")
            itmListItem.SubItems.Add("")
            itmListItem.Name = "SAR_0"
            lvTable.Items.Add(itmListItem)

            itmListItem = New ListViewItem
            itmListItem.Text = myApp.Lang.Text(41, "Subject")
            itmListItem.SubItems.Add("")
            itmListItem.Name = "SAR_1"
            lvTable.Items.Add(itmListItem)

            itmListItem = New ListViewItem
            itmListItem.Text = myApp.Lang.Text(42, "Notice")
            itmListItem.SubItems.Add("")
            itmListItem.Name = "SAR_2"
            lvTable.Items.Add(itmListItem)

            itmListItem = New ListViewItem
            itmListItem.Text = myApp.Lang.Text(43, "Duration")
            itmListItem.SubItems.Add("")
            itmListItem.Name = "SAR_3"
            lvTable.Items.Add(itmListItem)

            itmListItem = New ListViewItem
            itmListItem.Text = myApp.Lang.Text(44, "Charges")
            itmListItem.SubItems.Add("")
            itmListItem.Name = "SAR_4"
            lvTable.Items.Add(itmListItem)

            itmListItem = New ListViewItem
            itmListItem.Text = myApp.Lang.Text(45, "External Number")
            itmListItem.SubItems.Add("")
            itmListItem.Name = "SAR_5"
            lvTable.Items.Add(itmListItem)

            itmListItem = New ListViewItem
            itmListItem.Text = myApp.Lang.Text(46, "Date")
            itmListItem.SubItems.Add("")
            itmListItem.Name = "SAR_6"
            lvTable.Items.Add(itmListItem)

            itmListItem = New ListViewItem
            itmListItem.Text = myApp.Lang.Text(47, "Time")
            itmListItem.SubItems.Add("")
            itmListItem.Name = "SAR_7"
            lvTable.Items.Add(itmListItem)

            itmListItem = New ListViewItem
            itmListItem.Text = myApp.Lang.Text(48, "Internal Name")
            itmListItem.SubItems.Add("")
            itmListItem.Name = "SAR_8"
            lvTable.Items.Add(itmListItem)

            itmListItem = New ListViewItem
            itmListItem.Text = myApp.Lang.Text(49, "Internal Number")
            itmListItem.SubItems.Add("")
            itmListItem.Name = "SAR_9"
            lvTable.Items.Add(itmListItem)

            itmListItem = New ListViewItem
            itmListItem.Text = myApp.Lang.Text(50, "Incoming/outgoing")
            itmListItem.SubItems.Add("")
            itmListItem.Name = "SAR_10"
            lvTable.Items.Add(itmListItem)
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the display settings of m_rSaveTable. The record-display checkbox is usable only for
    ''' admins and only when IsMasterOK accepts the table. If IsMasterOK fails, the box is forced
    ''' off whatever displayflag says.
    ''' </summary>
    Private Sub LoadDisplayConfig()
        Try
            If myApp.oDatabase.IsMasterOK(cbTable.Text) Then
                cbRecord.Enabled = m_DbAdmin
                If m_rSaveTable.displayflag = "1" Then
                    cbRecord.Checked = True
                Else
                    cbRecord.Checked = False
                End If
            Else
                cbRecord.Enabled = False
                cbRecord.Checked = False
            End If
            ' The print panel is enabled only when display is on and the user is an admin. For
            ' example, with displayflag "1" but m_DbAdmin False, the box shows checked but the
            ' panel stays locked.
            EnableDisplayConfig(cbRecord.Checked And m_DbAdmin)
            tbPrint.Text = m_rSaveTable.displayexp
            tbMax.Text = m_rSaveTable.displayrecmax
            tbMasterTable.Text = m_rSaveTable.mastertable

            ' Takes over the stored master-form collection, so later saves write the same one
            ' back.
            m_HiddendField_oMasterForm = m_rSaveTable.cMasterTableFormCollection

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Same logic as the parameterless overload, but applied to a snapshot taken from m_cTmpRecords
    ''' during a table switch.
    ''' </summary>
    Private Sub LoadDisplayConfig(ByVal recSaveTable As clsConfiguration.rSaveTable)
        Try
            If myApp.oDatabase.IsMasterOK(cbTable.Text) Then
                cbRecord.Enabled = m_DbAdmin
                If recSaveTable.displayflag = "1" Then
                    cbRecord.Checked = True
                Else
                    cbRecord.Checked = False
                End If
            Else
                cbRecord.Enabled = False
                cbRecord.Checked = False
            End If
            EnableDisplayConfig(cbRecord.Checked And m_DbAdmin)
            tbPrint.Text = recSaveTable.displayexp
            tbMax.Text = recSaveTable.displayrecmax
            tbMasterTable.Text = recSaveTable.mastertable

            m_HiddendField_oMasterForm = recSaveTable.cMasterTableFormCollection

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Resets the display settings for a table with no stored rows: display off, empty expression
    ''' and master table, maximum "10", and no master-form data.
    ''' </summary>
    Private Sub LoadDisplayConfigDefault()
        Try
            If myApp.oDatabase.IsMasterOK(cbTable.Text) Then
                cbRecord.Enabled = m_DbAdmin
            Else
                cbRecord.Enabled = False
            End If
            cbRecord.Checked = False
            EnableDisplayConfig(cbRecord.Checked And m_DbAdmin)
            tbPrint.Text = ""
            tbMax.Text = "10"
            tbMasterTable.Text = ""

            m_HiddendField_oMasterForm = Nothing

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    Private Sub EnableDisplayConfig(ByVal bEnable As Boolean)
        pPrint.Enabled = bEnable
    End Sub
    ''' <summary>
    ''' Return and double-click both edit the selected row, but only when CheckCanEdit confirms a
    ''' table and a row are selected.
    ''' </summary>
    Private Sub lvTable_KeyUp(ByVal sender As Object, ByVal Eventargs As System.Windows.Forms.KeyEventArgs) Handles lvTable.KeyUp
        If Eventargs.KeyCode = Keys.Return Then
            If CheckCanEdit() Then
                _Edit()
            End If
        End If
    End Sub
    Private Sub lvTable_MouseDoubleClick(ByVal sender As Object, ByVal Eventargs As System.Windows.Forms.MouseEventArgs) Handles lvTable.MouseDoubleClick
        If CheckCanEdit() Then
            _Edit()
        End If
    End Sub
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvTable.SelectedIndexChanged
        SelectedItemChanged()
    End Sub
    ''' <summary>
    ''' Changing the table first caches the outgoing table and then loads the incoming one.
    ''' </summary>
    Private Sub cbTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTable.SelectedIndexChanged

        SaveAndLoadListView()
    End Sub
    Private Sub Edit_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Edit_Button.Click
        If CheckCanEdit() Then
            _Edit()
        End If
    End Sub
    Private Sub New_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles New_Button.Click
        _New()
    End Sub
    Private Sub Delete_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Delete_Button.Click
        _Delete()
    End Sub
    Private Sub cbRecord_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbRecord.CheckedChanged
        EnableDisplayConfig(cbRecord.Checked And m_DbAdmin)
    End Sub
    ''' <summary>
    ''' Leaving any display-setting control commits it to m_rSaveTable, so OK and table switches see
    ''' the current values.
    ''' </summary>
    Private Sub tbPrint_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbPrint.LostFocus
        SaveListViewToRecord()
    End Sub
    Private Sub tbMax_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbMax.LostFocus
        SaveListViewToRecord()
    End Sub
    Private Sub cbRecord_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbRecord.LostFocus
        SaveListViewToRecord()
    End Sub
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' OK closes only when CheckDisplayConfig passes. On failure the focus stays on the
        ' offending box.
        If CheckDisplayConfig() Then
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Opens the expression editor on the current display expression. Only when the returned sExpr
    ''' differs from the box is it written back and saved.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        Try
            Dim sExpr As String
            Dim sCaption As String

            sExpr = tbPrint.Text

            ' The caption comes from the language table, falling back to "Print Display".
            sCaption = myApp.Lang.Text(100, "Print Display")

            ExprEdit.ShowDialog(Me.Handle.ToInt32, sExpr, myApp.Database, Nothing, sCaption, False, False, False, False)

            If sExpr <> tbPrint.Text Then
                tbPrint.Text = sExpr
                SaveListViewToRecord()
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Edit needs any selected row plus admin rights. Delete additionally needs a list position
    ''' above 10. With the 11 default rows at positions 0 to 10, only rows the user added can be
    ''' deleted, e.g. a row at position 11 or beyond.
    ''' </summary>
    Private Sub SelectedItemChanged()
        Try
            Dim iIndex As Integer
            Dim bEnable As Boolean

            iIndex = getSelectedListViewIndex(lvTable)
            ' The selection test counts any value above -1 from getSelectedListViewIndex as a row.
            bEnable = iIndex > -1 And m_DbAdmin
            Edit_Button.Enabled = bEnable
            bEnable = iIndex > -1 And iIndex > 10 And m_DbAdmin
            Delete_Button.Enabled = bEnable
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds m_rSaveTable from the controls, replacing its record collection rather than
    ''' appending. A fresh Collection is needed each time, or rows would accumulate across saves.
    ''' </summary>
    Private Sub SaveListViewToRecord()
        Try
            Dim itmListItem As System.Windows.Forms.ListViewItem
            Dim recList As clsConfiguration.rSaveRecord
            m_rSaveTable.table = m_sLastTable 'cbTable.Text in SaveAndLoadListView() verändert!
            If cbRecord.Checked Then
                m_rSaveTable.displayflag = "1"
            Else
                m_rSaveTable.displayflag = "0"
            End If
            m_rSaveTable.displayexp = tbPrint.Text
            m_rSaveTable.displayrecmax = tbMax.Text
            m_rSaveTable.cRecordsCollection = New Collection
            For Each itmListItem In lvTable.Items
                ' Appending "" turns a Nothing text into an empty string before it is stored.
                recList.field_c = itmListItem.Text & ""
                recList.field_t = itmListItem.SubItems.Item(1).Text & ""
                recList.index = itmListItem.Name & ""
                ' The item Name is the collection key. A repeated Name would make Collection.Add
                ' raise an error, which ErrorAction reports and which leaves the rows after it
                ' unsaved.
                m_rSaveTable.cRecordsCollection.Add(recList, recList.index)
            Next itmListItem
            m_rSaveTable.mastertable = tbMasterTable.Text
            m_rSaveTable.cMasterTableFormCollection = m_HiddendField_oMasterForm

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub
    ''' <summary>
    ''' Switching tables works in three steps. The outgoing table (m_sLastTable) is snapshotted into
    ''' m_cTmpRecords, replacing any older snapshot of it. The incoming table is then restored from
    ''' its snapshot or reset to defaults. Finally m_rSaveTable is rewritten for the incoming table.
    ''' Nothing happens while m_sLastTable is still empty, which is the case during form load.
    ''' </summary>
    Private Sub SaveAndLoadListView()
        Dim recLoadTmp As clsConfiguration.rSaveTable
        Try
            Dim itmListItem As System.Windows.Forms.ListViewItem
            Dim recList As clsConfiguration.rSaveRecord
            Dim recSaveTmp As New clsConfiguration.rSaveTable

            If Not m_sLastTable = "" Then
                recSaveTmp.table = m_sLastTable
                If cbRecord.Checked Then
                    recSaveTmp.displayflag = "1"
                Else
                    recSaveTmp.displayflag = "0"
                End If
                recSaveTmp.displayexp = tbPrint.Text
                recSaveTmp.displayrecmax = tbMax.Text

                'Fehler reset the Collection containing the Records!
                'Otherwise the items will be added to the current!
                recSaveTmp.cRecordsCollection = Nothing
                recSaveTmp.cRecordsCollection = New Collection
                For Each itmListItem In lvTable.Items
                    recList.field_c = itmListItem.Text & ""
                    recList.field_t = itmListItem.SubItems.Item(1).Text & ""
                    recList.index = itmListItem.Name & ""
                    recSaveTmp.cRecordsCollection.Add(recList, recList.index)
                Next itmListItem
                recSaveTmp.mastertable = tbMasterTable.Text
                recSaveTmp.cMasterTableFormCollection = m_HiddendField_oMasterForm

                ' Collection keys cannot be overwritten, so an existing snapshot is removed before
                ' the new one is added.
                If m_cTmpRecords.Contains(m_sLastTable) Then
                    m_cTmpRecords.Remove(m_sLastTable)
                End If
                m_cTmpRecords.Add(recSaveTmp, m_sLastTable)

                ' The lagging name is advanced before SaveListViewToRecord runs, so the save is
                ' stamped with the new table.
                m_sLastTable = cbTable.Text
                If m_cTmpRecords.Contains(cbTable.Text) Then
                    'Table was edited

                    'Reset the current collection!
                    'Otherwise the old collection is shown in the Listview
                    'that belongs to this table!!
                    recLoadTmp.cRecordsCollection = Nothing
                    recLoadTmp.cRecordsCollection = New Collection
                    ' The snapshot for the incoming table carries its own display settings and
                    ' master-form collection, which LoadDisplayConfig applies.
                    recLoadTmp = m_cTmpRecords.Item(cbTable.Text)

                    LoadDisplayConfig(recLoadTmp)
                    ' A snapshot with no rows (every row deleted) falls back to defaults, just as
                    ' an unseen table does.
                    If recLoadTmp.cRecordsCollection.Count > 0 Then
                        'Loop through all records and insert them into the
                        'ListView.

                        Dim recList1 As clsConfiguration.rSaveRecord
                        Dim itmListItem1 As System.Windows.Forms.ListViewItem
                        lvTable.Items.Clear()
                        For Each recList1 In recLoadTmp.cRecordsCollection
                            itmListItem1 = New ListViewItem
                            itmListItem1.Text = recList1.field_c
                            itmListItem1.SubItems.Add(recList1.field_t)
                            itmListItem1.Name = recList1.index
                            lvTable.Items.Add(itmListItem1)
                        Next
                    Else
                        'from default values!
                        lvTable.Items.Clear()
                        LoadListViewDefault()
                        LoadDisplayConfigDefault()
                    End If
                Else
                    'Load the table and set
                    'default values!!!

                    lvTable.Items.Clear()
                    LoadListViewDefault()
                    LoadDisplayConfigDefault()
                End If

                ' Makes m_rSaveTable describe the newly shown table. The previous table survives
                ' only in m_cTmpRecords.
                SaveListViewToRecord()
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' True only when a table is chosen and a list row is selected. This guards _Edit, which reads
    ''' cbTable.SelectedIndex and the selected item.
    ''' </summary>
    Private Function CheckCanEdit() As Boolean
        Dim bReturn As Boolean
        bReturn = False
        Try
            If cbTable.SelectedIndex >= 0 Then
                If getSelectedListViewIndex(lvTable) > -1 Then
                    bReturn = True
                End If
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' The call-data name may be changed only for rows beyond list position 10. The 11 default rows
    ''' keep their fixed names.
    ''' </summary>
    Private Function CheckCanEditFieldC() As Boolean
        Dim bReturn As Boolean
        bReturn = False
        Try
            If cbTable.SelectedIndex >= 0 Then
                If getSelectedListViewIndex(lvTable) > 10 Then
                    bReturn = True
                End If
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Opens frmFieldAlloc for the selected row. On OK it writes the returned texts back into the
    ''' row and saves.
    ''' </summary>
    Private Sub _Edit()
        Try
            Dim bEdit As Boolean
            Dim sSelTable As String
            Dim sSelFieldC As String
            Dim sSelFieldT As String
            Dim sIndex As String
            Dim recSaveRecord As clsConfiguration.rSaveRecord
            Dim oForm As frmFieldAlloc
            Dim itmListItem As System.Windows.Forms.ListViewItem

            bEdit = True

            'Get table to edit.
            sSelTable = CStr(cbTable.Items.Item(cbTable.SelectedIndex))
            'Get selected field to edit!
            itmListItem = getSelectedListViewItem(lvTable)
            If Not itmListItem Is Nothing Then
                sSelFieldC = itmListItem.Text
                sSelFieldT = itmListItem.SubItems.Item(1).Text
                sIndex = itmListItem.Name

                'Get current allocated fields!
                oForm = New frmFieldAlloc
                oForm.m_bEdit = bEdit
                oForm.m_sTable = sSelTable
                oForm.m_sFieldC = sSelFieldC
                oForm.m_sFieldT = sSelFieldT
                ' The row's Name is passed along, so the allocation dialog knows which entry it
                ' edits.
                oForm.m_sIndex = sIndex
                'The user can edit the Field C-field only
                'for user-defined entries (Index > 10)
                oForm.m_bFieldCEdit = CheckCanEditFieldC()

                ' Hands over the table fields already in use, keyed by table field with the
                ' call-data name as value. Empty fields are skipped, and when two rows share a
                ' field only the first is added. The Contains check prevents a duplicate-key
                ' error.
                For Each recSaveRecord In m_rSaveTable.cRecordsCollection
                    If Not recSaveRecord.field_t = "" Then
                        If Not oForm.m_cAllocations.Contains(recSaveRecord.field_t) Then
                            oForm.m_cAllocations.Add(recSaveRecord.field_c, recSaveRecord.field_t)
                        End If
                    End If
                Next recSaveRecord

                ' On Cancel the row is left untouched and nothing is saved.
                If oForm.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                    'Save changes to ListView
                    itmListItem.Text = oForm.m_sFieldC
                    itmListItem.SubItems.Item(1).Text = oForm.m_sFieldT

                    SaveListViewToRecord()

                End If

                oForm.Dispose()
                oForm = Nothing
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a user-defined row through frmFieldAlloc, where the call-data name is editable. The row
    ''' gets the lowest free SAR_n name.
    ''' </summary>
    Private Sub _New()
        Try
            Dim bEdit As Boolean
            Dim sSelTable As String
            Dim recSaveRecord As clsConfiguration.rSaveRecord
            Dim oForm As frmFieldAlloc
            Dim itmListItem As System.Windows.Forms.ListViewItem
            Dim iIndex As Integer
            Dim sNewIndex As String = ""
            Dim bIsFalse As Boolean

            bEdit = False

            'Get table to edit.
            sSelTable = CStr(cbTable.Items.Item(cbTable.SelectedIndex))

            'Get current allocated fields!
            oForm = New frmFieldAlloc
            oForm.m_bEdit = bEdit
            oForm.m_sTable = sSelTable
            'FieldC-Field is always editable if new
            oForm.m_bFieldCEdit = True

            For Each recSaveRecord In m_rSaveTable.cRecordsCollection
                If Not recSaveRecord.field_t = "" Then
                    If Not oForm.m_cAllocations.Contains(recSaveRecord.field_t) Then
                        oForm.m_cAllocations.Add(recSaveRecord.field_c, recSaveRecord.field_t)
                    End If
                End If
            Next recSaveRecord

            If oForm.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                'Save changes to ListView
                itmListItem = New ListViewItem
                itmListItem.Text = oForm.m_sFieldC
		        itmListItem.SubItems.Add(oForm.m_sFieldT)

                'Get new Index!
                iIndex = 0
                bIsFalse = False
                Do Until bIsFalse = True
                    bIsFalse = True
                    sNewIndex = "SAR_" & CStr(iIndex)
                    Dim lvlst As System.Windows.Forms.ListViewItem
                    For Each lvlst In lvTable.Items
                        If lvlst.Name = sNewIndex Then
                            bIsFalse = False
                        End If
                    Next lvlst
                    ' iIndex is advanced after the name was built, so the final sNewIndex is the
                    ' free name, not iIndex.
                    iIndex = iIndex + 1
                Loop

		        itmListItem.Name = sNewIndex

		        lvTable.Items.Add(itmListItem)

                ' Persists the new row immediately, so the next _Edit or _New sees it in the
                ' allocations.
                SaveListViewToRecord()
            End If

            oForm.Dispose()
            oForm = Nothing
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Removes the first selected row after a Yes/No confirmation and resaves. The rule that only
    ''' added rows are deletable is enforced by the Delete button state, not here.
    ''' </summary>
    Private Sub _Delete()
        Try
            If lvTable.SelectedItems.Count > 0 Then
                If lvTable.SelectedItems.Item(0).Index > -1 Then
                    If MsgBoxResult.Yes = MsgBox(myApp.Lang.Text(51, "Do you really want to delete this entry?"), MsgBoxStyle.YesNo) Then
                        lvTable.Items.Remove(lvTable.SelectedItems.Item(0))
					    SaveListViewToRecord()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Validation runs only when record display is on. In that case the maximum must be non-empty
    ''' and pass IsNumber, and the expression must be non-empty and accepted by IsExprOK. Each
    ''' failure shows a message, focuses the box and jumps to ExitLine with False. Any exception
    ''' also yields False.
    ''' </summary>
    Private Function CheckDisplayConfig() As Boolean
        ' Three slots, used as format arguments: {0} is a line break and {1} the expression text.
        Dim sParam(2) As String
        Dim sMsg As String
        Dim bReturn As Boolean

        bReturn = False

        Try
            If Me.cbRecord.Checked Then

                'Check Maximum.
                If Me.tbMax.Text = "" Or Not IsNumber(Me.tbMax.Text) Then
                    ' the Maximum isn"t numeric!
                    MsgBox(myApp.Lang.Text(63, "Please enter an integer."), MsgBoxStyle.Exclamation)
                    Me.tbMax.Focus()
                    bReturn = False
                    ' The jump keeps bReturn False and skips the later checks, so only the first
                    ' problem is reported.
                    GoTo ExitLine
                Else
                    'the Maximum is numeric!
                    bReturn = True
                End If

                'Check Print Display expression
                If Me.tbPrint.Text = "" Then
                    'Build new msg.
                    MsgBox(myApp.Lang.Text(64, "Please enter an expression otherwise no records can be shown."), MsgBoxStyle.Exclamation)
                    Me.tbPrint.Focus()
                    bReturn = False
                    GoTo ExitLine
                End If


                If Not myApp.oDatabase.IsExprOK(Me.tbPrint.Text) Then
                    'The Print Display expression is invalid.
                    'Build new msg.
                    sMsg = myApp.Lang.Text(62, "The expression ""{1}"" is invalid. Please check the expression.")
                    sParam(0) = vbNewLine
                    sParam(1) = tbPrint.Text
                    ' The string array fills String.Format's arguments. With the default text,
                    ' "{1}" is replaced by the expression, e.g. The expression "abc" is invalid.
                    MsgBox(String.Format(sMsg, sParam), MsgBoxStyle.Exclamation)
                    Me.tbPrint.Focus()
                    bReturn = False
                    GoTo ExitLine
                Else
                    'Valid Display Print, so we are ok!
                    bReturn = True
                    'Ok
                End If
            Else
                'record DIsplay is not selected. No Test needed
                bReturn = True
            End If

' Shared exit for the failure jumps, inside the Try so the Return below still runs.
ExitLine:
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            bReturn = False
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Edits the master table and its hidden form collection in frmMasterTbl. Only an OK result
    ''' takes the new values and saves them into m_rSaveTable.
    ''' </summary>
    Private Sub EditMasterTable()
        Dim oEditForm As New frmMasterTbl
        Try

            oEditForm.m_sTable = cbTable.Text
            oEditForm.m_sMasterTable = tbMasterTable.Text
            ' The current collection is handed over and, on OK, replaced by the one frmMasterTbl
            ' returns.
            oEditForm.m_oMasterTableFormCollection = m_HiddendField_oMasterForm
            If oEditForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                tbMasterTable.Text = oEditForm.m_sMasterTable
                m_HiddendField_oMasterForm = oEditForm.m_oMasterTableFormCollection
                SaveListViewToRecord()
            End If
            ' The dialog is disposed explicitly, as in _Edit and _New, since a form shown with
            ' ShowDialog is not disposed on close.
            oEditForm.Dispose()
            oEditForm = Nothing
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    Private Sub btnEditMasterTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditMasterTable.Click
        EditMasterTable()
    End Sub
End Class
