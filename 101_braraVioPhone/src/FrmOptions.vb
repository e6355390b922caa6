' Runs a modal options dialog for the phone application. On Load it copies settings from
' myApp.oConfiguration into the controls. The user can then edit the line, PBX internal-number
' length, storage location, search rules, save tables, default table and record limit, hotkeys,
' and incoming-number descriptions. Search rules and incoming numbers exist only as list view rows
' until OK, when they are rebuilt into collections keyed "SR_n" and "IR_n"; save tables live in
' m_cSaveTablesCollection under "SAT_n" keys. OK writes everything back and calls Save once, but
' only after CheckConfiguration passes; Cancel or Escape close without writing. The caller must
' set m_Db and m_DbAdmin before the form loads, because they decide which pages and buttons are
' visible and enabled.
Imports braraVio.Interop.DbServer

<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class frmOptions
    Inherits System.Windows.Forms.Form
    Const gcMod = "frmOptions"
    ''' <summary>
    ''' Working set of save-table records, keyed "SAT_n". SaveLoadTables fills it, SaveAddTable,
    ''' SaveReWriteTable and SaveRemoveTable change it, SaveReLoadTables mirrors it into
    ''' lbTablesSaving, and SaveSaveRecords hands it back to the configuration on OK.
    ''' </summary>
    Private m_cSaveTablesCollection As Collection
    ''' <summary>
    ''' When False, IncomingLoad hides the incoming-number list and its buttons and disables the
    ''' three notification options, and IncomingSave skips writing the records.
    ''' </summary>
    Friend m_Db As Boolean
    ''' <summary>
    ''' Read during Load and by the selection handlers to enable the editing buttons. It must be set
    ''' before the form is shown; setting it later does not refresh the buttons already laid out.
    ''' </summary>
    Friend m_DbAdmin As Boolean

    ''' <summary>
    ''' Escape takes the same path as the Cancel button, so no setting is written.
    ''' </summary>
    Private Sub frmOptions_KeyUp(ByVal sender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.Escape
                DoCancel()
        End Select

    End Sub

    ''' <summary>
    ''' The calls run in a fixed order. Translation runs before ImproveLooksUserDefine so the limit
    ''' controls are placed after any size change. SaveLoadTables runs before UserLoadTables because
    ''' the latter iterates m_cSaveTablesCollection. Any exception is reported through modError and
    ''' leaves the remaining controls at their designer defaults.
    ''' </summary>
    Private Sub frmOptions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Try
            myApp.Lang.TranslateFormQuick(Me)
            ImproveLooksUserDefine()
            ' Only the exact string "1" counts as set; any other stored value leaves the PBX box
            ' unchecked.
            If "1" = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_PBXFlag", "0") Then
                cbPBX.Checked = True
            Else
                cbPBX.Checked = False
            End If
            tbLengthInternal.Text = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_LenInternalNum", "3")
            ' The stored flag means "0" for saving on the machine and anything else, including the
            ' default "1", for saving per user.
            If "0" = myApp.oConfiguration.GetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag", "1") Then
                rbSaveMachine.Checked = True
                rbSaveUser.Checked = False
            Else
                rbSaveMachine.Checked = False
                rbSaveUser.Checked = True
            End If
            ' Without a database the per-user option is unavailable. Machine storage is then
            ' forced regardless of the stored flag, and that choice is written back on OK.
            If myApp.oDatabase.IsDb() = False Then
                rbSaveMachine.Checked = True
                rbSaveUser.Checked = False
                rbSaveUser.Enabled = False
            End If
            If "1" = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_DisplayCanonicalFlag", "1") Then
                cbDispplayIncoming.Checked = True
            Else
                cbDispplayIncoming.Checked = False
            End If
            ' Mirrors cbPBX_CheckedChanged. Assigning Checked raises CheckedChanged only when the
            ' value actually changes, so the enabled state is set explicitly here.
            If cbPBX.Checked = False Then
                tbLengthInternal.Enabled = False
                lLengthInternal.Enabled = False
            Else
                tbLengthInternal.Enabled = True
                lLengthInternal.Enabled = True
            End If

            ' Search columns must exist before SearchLoadRecords adds rows with two subitems each.
            SearchInitColumns()
            SearchLoadRecords()
            SaveLoadTables()

            ' The default used when nothing is stored is the German word for direct dial.
            tbUserDirectDial.Text = myApp.oConfiguration.GetConfigValueC("PELDEVEX_DatabaseSettings.PELDEVEX_DirectDial", "Durchwahl")
            UserLoadTables()
            UserLoadConfig()
            HotKeysLoad()
            IncomingLoad()

            ' Without admin rights every database-editing control is disabled. dbTablesEdit_Button
            ' keeps the state SaveReLoadTables gave it, so non-admins can still open a save table
            ' for viewing or editing.
            tbUserDirectDial.Enabled = m_DbAdmin
            dbTablesNew_Button.Enabled = m_DbAdmin
            dbTablesDelete_Button.Enabled = m_DbAdmin
            SearchListUp_Button.Enabled = m_DbAdmin
            SearchListDown_Button.Enabled = m_DbAdmin
            SearchNew_Button.Enabled = m_DbAdmin
            SearchEdit_Button.Enabled = m_DbAdmin
            SearchDelete_Button.Enabled = m_DbAdmin
            ' For admins, only the "new" buttons start enabled. The move, edit and delete buttons
            ' wait for a selection, which the SelectedIndexChanged handlers then enable.
            If m_DbAdmin Then
                dbTablesNew_Button.Enabled = m_DbAdmin
                dbTablesDelete_Button.Enabled = False
                dbTablesEdit_Button.Enabled = False
                SearchListUp_Button.Enabled = False
                SearchListDown_Button.Enabled = False
                SearchNew_Button.Enabled = m_DbAdmin
                SearchEdit_Button.Enabled = False
                SearchDelete_Button.Enabled = False
            End If

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the list view columns in code so their headers use the translated texts. The column
    ''' order matters: SubItems(1) and SubItems(2) elsewhere are read as key/field and display for
    ''' lvSearch, and SubItems(1) as name for lvDescriptIncoming.
    ''' </summary>
    Private Sub SearchInitColumns()

        Try
            Dim sTmp As String

            sTmp = myApp.Lang.Text(11, "Phone number")
            AddColumsListView(lvDescriptIncoming, "chPhone", sTmp, 121)
            sTmp = myApp.Lang.Text(12, "Name")
            AddColumsListView(lvDescriptIncoming, "chName", sTmp, 163)

            sTmp = myApp.Lang.Text(13, "Table")
            AddColumsListView(lvSearch, "chTable", sTmp, 121)
            sTmp = myApp.Lang.Text(14, "Key")
            AddColumsListView(lvSearch, "chKey", sTmp, 159)
            sTmp = myApp.Lang.Text(15, "Display")
            AddColumsListView(lvSearch, "chDisplay", sTmp, 120)

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Places tbLimit and lLimit relative to cbLimit, whose width may have changed through
    ''' translation.
    ''' </summary>
    Private Sub ImproveLooksUserDefine()
        Try
            Dim x As Integer

            ' move lLimit after tbLimit, because the language may force to change laguage size
            x = cbLimit.Location.X + cbLimit.Size.Width - 4
            ' tbLimit overlaps cbLimit's right edge by 4 pixels, and lLimit follows tbLimit with a
            ' 4-pixel gap. For example, with cbLimit at X=10 and width 100, tbLimit.Left is 106;
            ' with tbLimit width 40, lLimit.Left is 150.
            Me.tbLimit.Left = x
            x = x + tbLimit.Size.Width + 4
            Me.lLimit.Left = x

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one lvSearch row per stored search rule, in key order "SR_0", "SR_1" and so on, with
    ''' the table as the item text and the field and display as subitems.
    ''' </summary>
    Private Sub SearchLoadRecords()

        Try

            Dim cCol As Collection = myApp.oConfiguration.GetSearchRules()
            Dim rRecord As clsConfiguration.rSearchRecord
            Dim x As Long = 0
            Dim lvItem As System.Windows.Forms.ListViewItem
            ' The walk stops at the first missing key. With keys SR_0, SR_1 and SR_3, only two
            ' rows are shown and SR_3 is dropped on the next save, because SearchSaveRecords
            ' renumbers from the rows.
            While cCol.Contains("SR_" + CStr(x))
                rRecord = CType(cCol("SR_" + CStr(x)), clsConfiguration.rSearchRecord)
                lvItem = New System.Windows.Forms.ListViewItem()
                lvItem.Text = rRecord.table
                lvItem.SubItems.Add(rRecord.field)
                lvItem.SubItems.Add(rRecord.display)
                Me.lvSearch.Items.Add(lvItem)
                x = x + 1
            End While

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Takes the save-table collection from the configuration into the form's working field and
    ''' then shows it in lbTablesSaving.
    ''' </summary>
    Private Sub SaveLoadTables()

        Try
            m_cSaveTablesCollection = myApp.oConfiguration.GetSaveTables()
            SaveReLoadTables()
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Fills the default-table list on the user page from m_cSaveTablesCollection and selects the
    ''' stored default. It also runs on every switch to the tpUser tab, so tables added or removed
    ''' on the database page appear there. Each such call resets the selection to the stored
    ''' default, not to an unsaved choice.
    ''' </summary>
    Private Sub UserLoadTables()
        Dim rTemp As clsConfiguration.rSaveTable
        Dim sTable As String
        Dim idx As Long

        Try
            lbTable.Items.Clear()
            ' "Aktivitaeten" is the fallback both here and in UserSaveConfig when no default is
            ' stored or selected.
            sTable = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_DefaultTable", "Aktivitaeten")

            For Each vItem As Object In m_cSaveTablesCollection
                rTemp = CType(vItem, clsConfiguration.rSaveTable)
                idx = lbTable.Items.Add(rTemp.table)
                ' If several tables share the default's name, the last one is selected; if none
                ' matches, nothing is selected.
                If sTable = rTemp.table Then
                    lbTable.SelectedIndex = CInt(idx)
                End If
            Next
        Catch ex As Exception

            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the delete flag and the record limit. The limit box is enabled only when the limit
    ''' flag is "1", which is also the default.
    ''' </summary>
    Private Sub UserLoadConfig()
        Try
            If "1" = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_DeleteRecordFlag", "0") Then
                cbUserDelete.Checked = True
            Else
                cbUserDelete.Checked = False
            End If

            If "1" = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimitFlag", "1") Then
                cbLimit.Checked = True
                tbLimit.Enabled = True
            Else
                cbLimit.Checked = False
                tbLimit.Enabled = False
            End If
            ' The limit text is loaded even when the limit is switched off, so re-enabling it
            ' shows the stored number.
            tbLimit.Text = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimit", "100")
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub frmOptions_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Only in mSymeMex mode is the designer's CenterParent position replaced by centring on
        ' the screen and activating the form.
        If myApp.mSymeMex Then
            Me.CenterToScreen()
            Me.Activate()
            Me.BringToFront()
            Me.Select()
        End If

    End Sub

    ''' <summary>
    ''' Any non-empty line name enables the three line buttons. Outside mSymeMex mode it also
    ''' queries the line's info and puts its phone number into cbAddress as the only choice.
    ''' </summary>
    Private Sub cbLines_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbLines.TextChanged
        Dim sCanon As String = ""

        Try
            If cbLines.Text <> "" Then
                Perform_Button.Enabled = True
                Configure_Button.Enabled = True
                Settings_Button1.Enabled = True
                ' In mSymeMex mode no line info is queried, and the address list holds a single
                ' empty entry.
                If Not myApp.mSymeMex Then
                    myApp.oPhoneFunctions.GetLineInfoByName(cbLines.Text)
                    sCanon = myApp.oPhoneFunctions.sctLineInfo.sPhoneNum
                End If
                ' The address list is rebuilt with exactly one entry each time. In mSymeMex mode
                ' sCanon stays "", so the address becomes empty.
                cbAddress.Items.Clear()
                cbAddress.Items.Add(sCanon)
                cbAddress.Text = sCanon
            Else
                Perform_Button.Enabled = False
                Configure_Button.Enabled = False
                Settings_Button1.Enabled = False
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes myApp.oPhoneFunctions' line info for the chosen line before opening
    ''' frmLineProperty. The dialog receives no argument from this form, and it is disposed after it
    ''' closes.
    ''' </summary>
    Private Sub Perform_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Perform_Button.Click
        Dim oLineProperty As frmLineProperty

        Try
            If cbLines.Text <> "" Then
                ' In mSymeMex mode no line info is fetched, so the dialog opens with whatever line
                ' info is already held.
                If Not myApp.mSymeMex Then
                    myApp.oPhoneFunctions.GetLineInfoByName(cbLines.Text)
                End If
                oLineProperty = New frmLineProperty
                oLineProperty.ShowDialog()
                oLineProperty.Dispose()

            End If

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the line's own configuration dialog through oPhoneFunctions. In mSymeMex mode the
    ''' button has no effect.
    ''' </summary>
    Private Sub Configure_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Configure_Button.Click
        Try
            If Not myApp.mSymeMex Then
                myApp.oPhoneFunctions.OpenLineDialog(cbLines.Text)
            End If

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The internal-number length only applies with a PBX, so its box and label follow the
    ''' checkbox.
    ''' </summary>
    Private Sub cbPBX_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbPBX.CheckedChanged
        If cbPBX.Checked = False Then
            tbLengthInternal.Enabled = False
            lLengthInternal.Enabled = False
        Else
            tbLengthInternal.Enabled = True
            lLengthInternal.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the extended line settings for the current line name in both modes. The dialog is
    ''' disposed after ShowDialog returns.
    ''' </summary>
    Private Sub Settings_Button1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Settings_Button1.Click
        Dim frm As frmLineSettingExtended

        Try
            frm = New frmLineSettingExtended(cbLines.Text)
            frm.ShowDialog()
            frm.Dispose()
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    Private Sub Help_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Help_Button.Click
        ShowHelp()
    End Sub

    ''' <summary>
    ''' Moves the selected search rule one place up; MoveItem ignores moves past the top.
    ''' </summary>
    Private Sub SearchListUp_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SearchListUp_Button.Click
        MoveItem(-1)
    End Sub

    ''' <summary>
    ''' Moves the selected search rule one place down; MoveItem ignores moves past the bottom.
    ''' </summary>
    Private Sub SearchListDown_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SearchListDown_Button.Click
        MoveItem(1)
    End Sub

    ''' <summary>
    ''' Opens the search-rule editor empty, and appends a row if the result is accepted.
    ''' </summary>
    Private Sub SearchNew_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SearchNew_Button.Click
        OpenSearchFieldEdit()
    End Sub

    ''' <summary>
    ''' Opens the search-rule editor on the selected row; without a selection it returns at once.
    ''' </summary>
    Private Sub SearchEdit_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SearchEdit_Button.Click
        OpenSearchFieldEdit(True)
    End Sub

    Private Sub SearchDelete_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SearchDelete_Button.Click
        DeleteSearchItem()
    End Sub

    Private Sub dbTablesNew_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles dbTablesNew_Button.Click
        NewSaveTable()
    End Sub

    Private Sub dbTablesEdit_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles dbTablesEdit_Button.Click
        EditSaveTable()
    End Sub

    Private Sub dbTablesDelete_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles dbTablesDelete_Button.Click
        RemoveSaveTable()
    End Sub

    ''' <summary>
    ''' Keys.Enter and Keys.Return share one value, so pressing Enter on the list edits the selected
    ''' save table, just like a double-click.
    ''' </summary>
    Private Sub lbTablesSaving_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lbTablesSaving.KeyUp
        Select Case eventArgs.KeyCode

            Case System.Windows.Forms.Keys.Enter, System.Windows.Forms.Keys.Return
                EditSaveTable()

        End Select

    End Sub

    Private Sub lbTablesSaving_MouseDoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lbTablesSaving.MouseDoubleClick
        EditSaveTable()
    End Sub

    ''' <summary>
    ''' Editing is enabled for any user once a table is selected, with frmSaveConf receiving
    ''' m_DbAdmin; new and delete depend on admin rights, and delete also needs a selection.
    ''' </summary>
    Private Sub lbTablesSaving_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lbTablesSaving.SelectedIndexChanged

        If lbTablesSaving.SelectedItems.Count < 1 Then
            dbTablesNew_Button.Enabled = m_DbAdmin
            dbTablesEdit_Button.Enabled = False
            dbTablesDelete_Button.Enabled = False
        Else
            dbTablesNew_Button.Enabled = m_DbAdmin
            dbTablesEdit_Button.Enabled = True
            dbTablesDelete_Button.Enabled = m_DbAdmin
        End If

    End Sub

    ''' <summary>
    ''' The limit number is editable only while the limit is switched on.
    ''' </summary>
    Private Sub cbLimit_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbLimit.CheckedChanged
        tbLimit.Enabled = cbLimit.Checked
    End Sub

    ''' <summary>
    ''' Runs the box text through modPhoneNum.GetNumberString on each key release, so the box holds
    ''' only what that function returns for the typed text.
    ''' </summary>
    Private Sub tbLimit_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tbLimit.KeyUp
        tbLimit.Text = modPhoneNum.GetNumberString(tbLimit.Text, True)
    End Sub

    ''' <summary>
    ''' Leaving the box empty switches the limit off. Through cbLimit_CheckedChanged this also
    ''' disables the box, so CheckConfiguration no longer complains about the empty text.
    ''' </summary>
    Private Sub tbLimit_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tbLimit.LostFocus
        If tbLimit.Text = "" Then cbLimit.Checked = False

    End Sub

    ''' <summary>
    ''' Reloads the default-table list whenever the user page is entered, so it reflects the current
    ''' m_cSaveTablesCollection.
    ''' </summary>
    Private Sub OptionTabControl_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptionTabControl.SelectedIndexChanged
        If OptionTabControl.SelectedTab.Name = "tpUser" Then
            UserLoadTables()
        End If
    End Sub

    ''' <summary>
    ''' Enter edits the selected search rule, but only for admins, matching the admin-only edit
    ''' button.
    ''' </summary>
    Private Sub lvSearch_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lvSearch.KeyUp
        Select Case eventArgs.KeyCode

            Case System.Windows.Forms.Keys.Enter, System.Windows.Forms.Keys.Return
                If m_DbAdmin Then OpenSearchFieldEdit(True)

        End Select

    End Sub

    Private Sub lvSearch_MouseDoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lvSearch.MouseDoubleClick
        If m_DbAdmin Then OpenSearchFieldEdit(True)
    End Sub

    ''' <summary>
    ''' Without a selection, only "new" can stay enabled (for admins). With one, every editing
    ''' button follows m_DbAdmin.
    ''' </summary>
    Private Sub lvSearch_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvSearch.SelectedIndexChanged

        If lvSearch.SelectedItems.Count < 1 Then
            SearchListUp_Button.Enabled = False
            SearchListDown_Button.Enabled = False
            SearchNew_Button.Enabled = m_DbAdmin
            SearchEdit_Button.Enabled = False
            SearchDelete_Button.Enabled = False
        Else
            SearchListUp_Button.Enabled = m_DbAdmin
            SearchListDown_Button.Enabled = m_DbAdmin
            SearchNew_Button.Enabled = m_DbAdmin
            SearchEdit_Button.Enabled = m_DbAdmin
            SearchDelete_Button.Enabled = m_DbAdmin
            ' A single row cannot move, so up and down are turned off even for admins.
            If lvSearch.Items.Count = 1 Then
                SearchListUp_Button.Enabled = False
                SearchListDown_Button.Enabled = False

            End If
        End If

    End Sub

    ''' <summary>
    ''' Validation runs only while PBX is checked. It shows a message and returns focus to the box,
    ''' but the value is still kept. For example, "abc" gives the integer message, while "7" or "0"
    ''' gives the range message for 1 to 6.
    ''' </summary>
    Private Sub tbLengthInternal_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tbLengthInternal.LostFocus
        If cbPBX.Checked = True Then
            If Not IsNumber(tbLengthInternal.Text) Then
                MsgBox(myApp.Lang.Text(63, "Please enter an integer."), MsgBoxStyle.Exclamation)

                tbLengthInternal.Focus()
            ElseIf CInt(tbLengthInternal.Text) < 1 Or CInt(tbLengthInternal.Text) > 6 Then
                MsgBox(myApp.Lang.Text(77, "Please enter a figure between 1 and 6."), MsgBoxStyle.Exclamation)

                tbLengthInternal.Focus()
            End If
        End If

    End Sub

    ''' <summary>
    ''' EnableHotkeys enables or disables all hotkey controls together, following the checkbox.
    ''' </summary>
    Private Sub chkUseHotKeys_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUseHotKeys.CheckedChanged
        If chkUseHotKeys.Checked Then
            EnableHotkeys(True)
        Else
            EnableHotkeys(False)
        End If
    End Sub

    ''' <summary>
    ''' Validates first, then compares the new line with the stored one, and only then overwrites
    ''' the stored line name. Next it writes every page's settings and calls Save once, with a wait
    ''' cursor. Any exception is reported through modError.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK_Button.Click

        Try
            ' A failed check returns before DialogResult is set, so the dialog stays open with
            ' focus on the offending box.
            If Not CheckConfiguration() Then Exit Sub
            DialogResult = System.Windows.Forms.DialogResult.OK

            ' when the line has been changed,
            If Not myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_LineName", "") = cbLines.Text Then
                If Not myApp.mSymeMex Then
                    myApp.oPhoneFunctions.CloseLine()
                End If
            End If

            ' Writes "0" for machine storage and "1" for per-user storage, the same encoding Load
            ' reads.
            If rbSaveMachine.Checked = True Then
                myApp.oConfiguration.SetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag", "0")
            Else
                myApp.oConfiguration.SetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag", "1")
            End If

            myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_LineName", cbLines.Text)
            myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_LineAddress", cbAddress.Text)
            If cbPBX.Checked Then
                myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_PBXFlag", "1")
            Else
                myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_PBXFlag", "0")
            End If
            ' Only IsNumber guards this write; the 1 to 6 range is enforced only by the box's
            ' LostFocus handler. Non-numeric text leaves the stored length unchanged.
            If IsNumber(tbLengthInternal.Text) = True Then
                myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_LenInternalNum", tbLengthInternal.Text)
            End If
            If cbDispplayIncoming.Checked Then
                myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_DisplayCanonicalFlag", "1")
            Else
                myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_DisplayCanonicalFlag", "0")
            End If

            ' The list views and the save-table collection are turned into configuration data only
            ' now, so every edit made on those pages before OK is in memory only.
            SearchSaveRecords()
            SaveSaveRecords()
            myApp.oConfiguration.SetConfigValueC("PELDEVEX_DatabaseSettings.PELDEVEX_DirectDial", tbUserDirectDial.Text)

            UserSaveConfig()
            HotKeysSave()
            IncomingSave()
            ' oConfiguration.Save persists all values set above in one call. The Set calls alone
            ' do not write anything out here.
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            myApp.oConfiguration.Save()
            Me.Cursor = Me.DefaultCursor
            Me.Close()
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Cancels without touching the configuration.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel_Button.Click
        DoCancel()
    End Sub


    ''' <summary>
    ''' Rebuilds the search rules from lvSearch in the displayed order. The row position becomes the
    ''' key, so a row moved with MoveItem to position 0 is stored as "SR_0". That key is also
    ''' written into the record's index field, keeping key and index equal.
    ''' </summary>
    Private Sub SearchSaveRecords()
        Dim rTemp As clsConfiguration.rSearchRecord
        Dim cCol As New Collection
        Dim x As Long
        Dim lvItem As System.Windows.Forms.ListViewItem

        Try

            x = 0
            ' SubItems(1) and SubItems(2) are the key and display columns created in
            ' SearchInitColumns.
            For Each lvItem In Me.lvSearch.Items
                rTemp.table = lvItem.Text
                rTemp.field = lvItem.SubItems(1).Text
                rTemp.display = lvItem.SubItems(2).Text
                rTemp.index = "SR_" + CStr(x)

                cCol.Add(rTemp, "SR_" + CStr(x))
                x = x + 1
            Next
            ' The whole collection is handed over at once; an empty list view gives an empty
            ' collection.
            myApp.oConfiguration.SetSearchRules(cCol)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Hands the edited save-table collection back to the configuration. It is only persisted by
    ''' the later Save in OK_Button_Click.
    ''' </summary>
    Private Sub SaveSaveRecords()
        Try
            myApp.oConfiguration.SetSaveTables(m_cSaveTablesCollection)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the user page. The default table is the selected list entry, or "Aktivitaeten" when
    ''' nothing is selected. The delete and limit flags are written as "1" or "0", and the limit is
    ''' written as raw text.
    ''' </summary>
    Private Sub UserSaveConfig()
        Dim sTemp As String = ""
        Dim idx As Long

        Try
            idx = Me.lbTable.SelectedIndex
            If idx > -1 Then
                sTemp = Me.lbTable.Items(CInt(idx)).ToString()
            End If
            If sTemp = "" Then sTemp = "Aktivitaeten"
            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_DefaultTable", sTemp)
            If cbUserDelete.Checked = True Then
                sTemp = "1"
            Else
                sTemp = "0"
            End If
            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_DeleteRecordFlag", sTemp)

            If cbLimit.Checked = True Then
                sTemp = "1"
            Else
                sTemp = "0"
            End If
            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimitFlag", sTemp)

            ' CheckConfiguration has already rejected a non-numeric limit while the limit is on.
            ' With the limit off, whatever text remains is stored unchecked.
            sTemp = Me.tbLimit.Text
            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimit", sTemp)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    Private Sub SelectListViewItem(ByVal lv As System.Windows.Forms.ListView, ByVal index As Integer)

        ' Focuses the list and then selects and focuses the given row. Null lists and out-of-range
        ' indexes return quietly, so callers may pass an index that was computed before the list
        ' changed.
        If lv Is Nothing Then Exit Sub
        If index < 0 Then Exit Sub

        Try
            If index > (lv.Items.Count - 1) Then
                Exit Sub
            End If
            lv.Focus()
            lv.Items(index).Selected = True
            lv.Items(index).Focused = True
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    Private Sub MoveItem(ByVal add As Integer)
        ' Moves the selected lvSearch row by add places (−1 up, +1 down) and keeps it selected.
        ' With three rows, row 1 moved by +1 is removed, leaving two rows, and reinserted at index
        ' 2, which appends it. Row 0 moved by −1 gives −1 and nothing happens.
        Dim lvi As System.Windows.Forms.ListViewItem
        Dim index As Integer

        Try
            lvi = getSelectedListViewItem(lvSearch)
            If lvi Is Nothing Then Exit Sub

            index = lvi.Index

            If index + add < 0 Then Exit Sub
            If index + add > (lvSearch.Items.Count - 1) Then Exit Sub

            ' The same ListViewItem object is reinserted, so it must leave the collection first; a
            ' list view item cannot sit in two places at once.
            Me.lvSearch.Items.RemoveAt(index)
            index = index + add
            Me.lvSearch.Items.Insert(index, lvi)
            SelectListViewItem(lvSearch, index)

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    Private Sub OpenSearchFieldEdit(Optional ByVal edit As Boolean = False)
        ' Shows frmSearchConf for a new rule or for the selected row. The table, field and display
        ' come back through SearchRul. A result is applied only if the dialog returns OK and all
        ' three fields are non-empty; otherwise the list stays as it was.
        Dim oPres As frmSearchConf
        Dim sa As clsConfiguration.rSearchRecord
        Dim oLvItem As System.Windows.Forms.ListViewItem = Nothing
        Dim index As Integer

        sa = New clsConfiguration.rSearchRecord
        index = -1
        Try

            ' In edit mode, a missing selection ends the method before any dialog is created.
            If (edit = True) Then
                If (lvSearch.SelectedItems.Count > 0) Then
                    oLvItem = lvSearch.SelectedItems.Item(0)
                Else
                    Exit Sub
                End If
                If Not (oLvItem Is Nothing) Then
                    sa.table = oLvItem.Text
                    sa.field = oLvItem.SubItems(1).Text
                    sa.display = oLvItem.SubItems(2).Text
                End If
            End If

            oPres = New frmSearchConf(edit)

            If (edit = True) Then
                oPres.Text = myApp.Lang.Text(82, "Edit")
            Else
                oPres.Text = myApp.Lang.Text(81, "New")
            End If

            oPres.SearchRul = sa

            If (oPres.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                sa = oPres.SearchRul
                If sa.table <> "" And sa.field <> "" And sa.display <> "" Then

                    'the text to be filled into the search column
                    If (Not oLvItem Is Nothing) Then
                        oLvItem.Text = sa.table
                        oLvItem.SubItems(1).Text = sa.field
                        oLvItem.SubItems(2).Text = sa.display
                        index = oLvItem.Index
                    Else
                        oLvItem = New System.Windows.Forms.ListViewItem()
                        oLvItem.Text = sa.table
                        oLvItem.SubItems.Add(sa.field)
                        oLvItem.SubItems.Add(sa.display)
                        ' Items.Add returns the added item, and its Index becomes the row to
                        ' select.
                        oLvItem = lvSearch.Items.Add(oLvItem)
                        index = oLvItem.Index
                    End If
                    SelectListViewItem(lvSearch, index)
                    lvSearch.Items(index).Selected = True
                End If
            End If
            oPres.Dispose()

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    Private Sub AddColumsListView(ByRef lv As System.Windows.Forms.ListView, ByVal name As String, ByVal text As String, Optional ByVal width As Integer = 60)
        ' Adds one named column header. The width is in pixels and defaults to 60 when omitted.
        Dim objCh As System.Windows.Forms.ColumnHeader

        If lv Is Nothing Then Exit Sub

        Try
            objCh = New System.Windows.Forms.ColumnHeader()
            objCh.Name = name
            objCh.Text = text
            objCh.Width = width
            lv.Columns.Add(objCh)

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    Private Sub DeleteSearchItem()
        ' Removes the selected search rule immediately, without the confirmation the other delete
        ' actions ask for.
        Dim lvi As System.Windows.Forms.ListViewItem

        Try
            lvi = getSelectedListViewItem(lvSearch)
            If lvi Is Nothing Then Exit Sub

            lvSearch.Items.RemoveAt(lvi.Index)

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    Private Sub SaveReLoadTables()
        ' Repaints lbTablesSaving from m_cSaveTablesCollection in collection order. Clearing the
        ' list drops any selection, so edit and delete fall back to disabled and new follows
        ' m_DbAdmin.
        Dim rTemp As clsConfiguration.rSaveTable

        Try
            Me.lbTablesSaving.Items.Clear()
            For Each vItem As Object In m_cSaveTablesCollection
                rTemp = CType(vItem, clsConfiguration.rSaveTable)
                Me.lbTablesSaving.Items.Add(rTemp.table)
            Next
            If lbTablesSaving.SelectedItems.Count < 1 Then
                dbTablesNew_Button.Enabled = m_DbAdmin
                dbTablesEdit_Button.Enabled = False
                dbTablesDelete_Button.Enabled = False
            Else
                dbTablesNew_Button.Enabled = m_DbAdmin
                dbTablesEdit_Button.Enabled = True
                dbTablesDelete_Button.Enabled = m_DbAdmin
            End If

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    Private Sub SaveAddTable(ByVal rTmp As clsConfiguration.rSaveTable)
        ' Stores a new save table under the lowest unused "SAT_n" key. With SAT_0 and SAT_2
        ' present the loop stops at 1, so the record gets index and key "SAT_1". Collection.Add
        ' appends, so the new table still appears last in the list.
        Dim index As Long

        Try
            index = 0
            While m_cSaveTablesCollection.Contains("SAT_" + CStr(index))
                index = index + 1
            End While
            rTmp.index = "SAT_" + CStr(index)
            m_cSaveTablesCollection.Add(rTmp, "SAT_" + CStr(index))
            SaveReLoadTables()
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    Private Sub SaveRemoveTable(ByVal sKey As String)
        ' Removes the record with the given key, if present, and redraws the list; an unknown key
        ' only redraws.
        Dim lC As Long

        Try
            lC = m_cSaveTablesCollection.Count()
            If m_cSaveTablesCollection.Contains(sKey) = True Then
                m_cSaveTablesCollection.Remove(sKey)
                SaveReLoadTables()
            End If
            SaveReLoadTables()
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' get the key of the table
    ' ----------------------------------------------------------------------
    Private Function SaveTableGetKeyByTable(ByVal sTable As String) As String
        ' Maps a table name shown in lbTablesSaving back to its collection key by scanning every
        ' record. If names repeat, the last match's index wins. No match or an error returns "",
        ' which EditSaveTable and RemoveSaveTable treat as nothing to do.
        Dim sTmpKey As String
        Dim rTemp As clsConfiguration.rSaveTable

        sTmpKey = ""
        Try
            For Each vItem As Object In m_cSaveTablesCollection
                rTemp = CType(vItem, clsConfiguration.rSaveTable)
                If rTemp.table = sTable Then
                    sTmpKey = rTemp.index
                End If
            Next
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            sTmpKey = ""
        End Try

        SaveTableGetKeyByTable = sTmpKey
    End Function

    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    Private Sub SaveReWriteTable(ByVal rTmp As clsConfiguration.rSaveTable)

        ' Replaces the record stored under the edited record's own index. Remove followed by Add
        ' moves the entry to the end of the collection, so after the redraw the edited table
        ' appears last. If that index is no longer in the collection, nothing changes.
        Try
            If m_cSaveTablesCollection.Contains(rTmp.index) = True Then
                m_cSaveTablesCollection.Remove(rTmp.index)
                m_cSaveTablesCollection.Add(rTmp, rTmp.index)
                SaveReLoadTables()
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    Private Sub NewSaveTable()
        ' Passes frmSaveConf the admin flag and the names of all existing tables, then stores the
        ' result through SaveAddTable on OK. If the collection is empty, m_aTables is left as the
        ' dialog has it.
        Dim frm As frmSaveConf
        Dim rTmp As clsConfiguration.rSaveTable
        Dim rTemp As clsConfiguration.rSaveTable

        Try
            frm = New frmSaveConf()
            frm.m_DbAdmin = m_DbAdmin
            If m_cSaveTablesCollection.Count > 0 Then
                ' The array starts with one slot; each table fills the last slot and then grows it
                ' by one. With two tables it ends with three slots, holding the two names and an
                ' empty last entry.
                ReDim frm.m_aTables(0)
                For Each vItem As Object In m_cSaveTablesCollection
                    rTemp = CType(vItem, clsConfiguration.rSaveTable)
                    frm.m_aTables(UBound(frm.m_aTables)) = rTemp.table
                    ReDim Preserve frm.m_aTables(UBound(frm.m_aTables) + 1)
                Next
            End If
            If (frm.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                rTmp = frm.m_rSaveTable
                SaveAddTable(rTmp)
            End If
            frm.Dispose()

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    Private Sub EditSaveTable()
        ' Looks up the record behind the selected list entry by its name and opens frmSaveConf in
        ' edit mode on it. On OK the returned record replaces the stored one under its index key.
        Dim frm As frmSaveConf
        Dim rTmp As clsConfiguration.rSaveTable
        Dim rTemp As clsConfiguration.rSaveTable
        Dim idx As Long
        Dim sTmpKey As String

        Try

            idx = lbTablesSaving.SelectedIndex
            If idx < 0 Then Exit Sub

            sTmpKey = SaveTableGetKeyByTable(lbTablesSaving.Items(CInt(idx)))
            If sTmpKey = "" Then Exit Sub

            If m_cSaveTablesCollection.Contains(sTmpKey) = True Then
                rTemp = CType(m_cSaveTablesCollection(sTmpKey), clsConfiguration.rSaveTable)
                frm = New frmSaveConf()
                frm.m_DbAdmin = m_DbAdmin
                frm.m_rSaveTable = rTemp
                frm.m_bEdit = True

                If (frm.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                    rTmp = frm.m_rSaveTable
                    SaveReWriteTable(rTmp)
                End If
                frm.Dispose()
            End If


        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    Private Sub RemoveSaveTable()
        ' Deletes the selected save table after a yes/no confirmation, finding its key by the
        ' displayed name.
        Dim idx As Long
        Dim sTmpKey As String

        Try
            idx = lbTablesSaving.SelectedIndex
            If idx < 0 Then Exit Sub

            sTmpKey = SaveTableGetKeyByTable(lbTablesSaving.Items(CInt(idx)))
            If sTmpKey = "" Then Exit Sub

            If (MsgBoxResult.Yes = MsgBox(myApp.Lang.Text(51, "Do you really want to delete this entry?"), MsgBoxStyle.YesNo)) Then
                SaveRemoveTable(sTmpKey)
            End If

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    Private Function CheckConfiguration() As Boolean
        ' Checks the record limit only while the limit is switched on; an empty or non-numeric
        ' text fails. On failure it shows a message and moves focus to the box. An exception
        ' counts as failure, so OK is aborted instead of saving half-checked values.
        Dim bRetVal As Boolean = True

        Try

            If cbLimit.Checked = True Then
                If tbLimit.Text = "" Or Not IsNumber(tbLimit.Text) Then
                    MsgBox(myApp.Lang.Text(63, "Please enter an integer."), MsgBoxStyle.Exclamation)
                    tbLimit.Focus()
                    bRetVal = False
                    Return bRetVal
                Else
                    bRetVal = True
                End If
            End If

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            bRetVal = False
        End Try
        CheckConfiguration = bRetVal
    End Function

    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    ' ----------------------------------------------------------------------
    Private Sub DoCancel()

        ' Setting DialogResult before Close lets the caller tell a cancel apart from an OK.
        Try
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

#Region "HotKey"

    ' ----------------------------------------------------------------------
    ' Load the actual hotkey from the configuration
    ' ----------------------------------------------------------------------
    Private Sub HotKeysLoadCombo(ByVal cb As System.Windows.Forms.ComboBox, ByVal value As String)
        ' Fills a hotkey combo with every name from modKeyboardHook.GetLocalKeyNamesCollection and
        ' selects the entry equal to value; if a name repeats, the last match is selected. If no
        ' entry matches, nothing is selected and the matching tracking field keeps its initial
        ' value. A selection raises the combo's SelectedIndexChanged, so IsKeyOK runs and the
        ' tracking field is filled already during load.
        Dim cc As Collection
        Dim s As String
        Dim pos As Integer
        Try
            pos = -1
            cb.Items.Clear()
            cc = modKeyboardHook.GetLocalKeyNamesCollection()
            For Each s In cc
                If (s = value) Then
                    pos = cb.Items.Add(s)
                Else
                    cb.Items.Add(s)
                End If
            Next
            If (pos > -1) Then cb.SelectedIndex = pos
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' Load the actual hotkey from the configuration
    ' ----------------------------------------------------------------------
    Private Sub HotKeysLoad()
        ' Loads the four hotkey combos from their stored names, with a default for each, and then
        ' the use flag.
        Try
            HotKeysLoadCombo(cbCall, myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyCall", "<Strg>+F8"))
            HotKeysLoadCombo(cbDrop, myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyDrop", "<Strg>+F9"))
            HotKeysLoadCombo(cbAnswer, myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyAnswer", "<Strg>+F7"))
            HotKeysLoadCombo(cbFocus, myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyFocus", "<Strg>+F6"))

            ' EnableHotkeys is called explicitly because setting Checked to its current value
            ' raises no CheckedChanged, which would leave the combos in their designer state.
            If (myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyUse", "0") = "1") Then
                Me.chkUseHotKeys.Checked = True
                EnableHotkeys(True)
            Else
                Me.chkUseHotKeys.Checked = False
                EnableHotkeys(False)
            End If

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ' ----------------------------------------------------------------------
    ' Save the actual hotkey
    ' ----------------------------------------------------------------------
    Private Sub HotKeysSave()
        ' Stores the combos' texts even when hotkeys are switched off, so the choices survive for
        ' later; the use flag is stored separately as "1" or "0".
        Try
            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyCall", Me.cbCall.Text)
            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyDrop", Me.cbDrop.Text)
            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyAnswer", Me.cbAnswer.Text)
            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyFocus", Me.cbFocus.Text)
            If (chkUseHotKeys.Checked = True) Then
                myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyUse", "1")
            Else
                myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyUse", "0")
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The labels, combos and reset button are switched together so a disabled hotkey feature shows
    ''' no editable key.
    ''' </summary>
    Private Sub EnableHotkeys(ByVal bFlag As Boolean)
        lCall.Enabled = bFlag
        lDrop.Enabled = bFlag
        lAnswer.Enabled = bFlag
        lFocus.Enabled = bFlag
        cbCall.Enabled = bFlag
        cbDrop.Enabled = bFlag
        cbAnswer.Enabled = bFlag
        cbFocus.Enabled = bFlag
        btnResetHotKeys.Enabled = bFlag
    End Sub

    ''' <summary>
    ''' The current choice for each action, used by IsKeyOK to reject a key already given to another
    ''' action. They start as the translated "None", so myApp.Lang must be usable when the form is
    ''' constructed.
    ''' </summary>
    Dim sCallKey As String = myApp.Lang.Text(76, "None")
    Dim sDropKey As String = myApp.Lang.Text(76, "None")
    Dim sAnswerKey As String = myApp.Lang.Text(76, "None")
    Dim sFocusKey As String = myApp.Lang.Text(76, "None")
    ''' <summary>
    ''' True only while btnResetHotKeys_Click assigns the defaults, so that assignments temporarily
    ''' clashing with the old choices are not rejected.
    ''' </summary>
    Private bDefaultHotkeysProcessing As Boolean
    ' ----------------------------------------------------------------------
    ' validate a given key is NOT doubled.
    ' ----------------------------------------------------------------------
    Private Function IsKeyOK(ByVal sKey As String, ByVal bMsgFlag As Boolean) As Boolean
        ' Returns True for any key during a reset and for the translated "None", which several
        ' actions may share. Otherwise the key must differ from all four current choices,
        ' including the calling combo's own field. The callers clear that field to "NO" before
        ' reverting, so the revert passes. An exception leaves the result False.
        Dim bRet As Boolean = False

        Try
            If bDefaultHotkeysProcessing Then Return True 'Bypass checking when Default is required

            If sKey = myApp.Lang.Text(76, "None") Then Return True 'bypass checking when "None" is required
            If sKey = sCallKey Or sKey = sDropKey Or sKey = sAnswerKey Or sKey = sFocusKey Then
                If bMsgFlag Then
                    MsgBox(myApp.Lang.Text(83, "Choosen HotKey already exists."), MsgBoxStyle.Exclamation)
                End If
                bRet = False
            Else
                bRet = True
            End If

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' A rejected key puts the combo back to the previous choice. sCallKey is set to "NO" first
    ''' because setting SelectedIndex raises this handler again. For example, with Call on
    ''' &lt;Strg&gt;+F8 and Drop on &lt;Strg&gt;+F9, picking F9 for Call is rejected, and
    ''' reselecting F8 then passes because no field holds F8 any more. If the previous key is not in
    ''' the list, IndexOf yields −1 and the combo is left unselected.
    ''' </summary>
    Private Sub cbCall_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCall.SelectedIndexChanged
        If IsKeyOK(Me.cbCall.Text, True) = True Then
            sCallKey = Me.cbCall.Text
        Else
            Dim strPrevious As String = sCallKey
            sCallKey = "NO"
            Me.cbCall.SelectedIndex = Me.cbCall.Items.IndexOf(strPrevious)
        End If
    End Sub

    ''' <summary>
    ''' Same reject-and-revert pattern as cbCall, using sDropKey.
    ''' </summary>
    Private Sub cbDrop_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDrop.SelectedIndexChanged
        If IsKeyOK(Me.cbDrop.Text, True) = True Then
            sDropKey = Me.cbDrop.Text
        Else
            Dim strPrevious As String = sDropKey
            sDropKey = "NO"
            Me.cbDrop.SelectedIndex = Me.cbDrop.Items.IndexOf(strPrevious)
        End If
    End Sub

    ''' <summary>
    ''' Same reject-and-revert pattern as cbCall, using sAnswerKey.
    ''' </summary>
    Private Sub cbAnswer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbAnswer.SelectedIndexChanged
        If IsKeyOK(cbAnswer.Text, True) = True Then
            sAnswerKey = cbAnswer.Text
        Else
            Dim strPrevious As String = sAnswerKey
            sAnswerKey = "NO"
            Me.cbAnswer.SelectedIndex = Me.cbAnswer.Items.IndexOf(strPrevious)
        End If
    End Sub

    ''' <summary>
    ''' Same reject-and-revert pattern as cbCall, using sFocusKey.
    ''' </summary>
    Private Sub cbFocus_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbFocus.SelectedIndexChanged
        If IsKeyOK(Me.cbFocus.Text, True) = True Then
            sFocusKey = Me.cbFocus.Text
        Else
            Dim strPrevious As String = sFocusKey
            sFocusKey = "NO"
            Me.cbFocus.SelectedIndex = Me.cbFocus.Items.IndexOf(strPrevious)
        End If
    End Sub

    ''' <summary>
    ''' With the bypass flag set, each assignment passes IsKeyOK, and its handler stores the new key
    ''' in the tracking field. The index numbers depend on the order of GetLocalKeyNamesCollection;
    ''' the trailing comments name the intended key for each. A combo already on that index raises
    ''' no event and keeps its current field value.
    ''' </summary>
    Private Sub btnResetHotKeys_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResetHotKeys.Click
        bDefaultHotkeysProcessing = True
        cbCall.SelectedIndex = 19  '<Strg>+F8
        cbDrop.SelectedIndex = 20  '<Strg>+F9
        cbAnswer.SelectedIndex = 18 '<Strg>+F7
        cbFocus.SelectedIndex = 21 '<Strg>+F6
        bDefaultHotkeysProcessing = False
    End Sub

#End Region

#Region "Incoming"

    ' ----------------------------------------------------------------------
    ' Load the actual incoming phone numbers
    ' ----------------------------------------------------------------------
    Private Sub IncomingLoad()

        ' Loads the three notification flags, each defaulting to "1". It then shows or enables the
        ' incoming-number controls according to m_Db and m_DbAdmin, and reads the stored numbers
        ' only when m_Db is set.
        Try
            If (myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_ShowIncomingFlag", "1") = "1") Then
                cbNotifiIncoming.Checked = True
            Else
                cbNotifiIncoming.Checked = False
            End If

            If (myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_KeepUntakenFlag", "1") = "1") Then
                cbKeepUntaken.Checked = True
            Else
                cbKeepUntaken.Checked = False
            End If

            If (myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_WindowToTopFlag", "1") = "1") Then
                cbRestoreIncoming.Checked = True
            Else
                cbRestoreIncoming.Checked = False
            End If

            cbNotifiIncoming.Enabled = m_Db
            cbKeepUntaken.Enabled = m_Db
            cbRestoreIncoming.Enabled = m_Db

            lvDescriptIncoming.Enabled = m_DbAdmin
            lDescribeList.Visible = m_Db
            lvDescriptIncoming.Visible = m_Db
            New_Button.Enabled = m_DbAdmin
            New_Button.Visible = m_Db
            ' Edit and delete start disabled; ModifySelectedPhoneNr enables them once a row is
            ' selected.
            Edit_Button.Enabled = False
            Edit_Button.Visible = m_Db
            Delete_Button.Enabled = False
            Delete_Button.Visible = m_Db

            If (m_Db) Then
                IncomingLoadRecords()
            End If

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ' ----------------------------------------------------------------------
    ' Load the actual incoming phone numbers
    ' ----------------------------------------------------------------------
    Private Sub IncomingLoadRecords()
        ' Turns on check boxes before adding rows so each row's Checked mirrors its record's activ
        ' flag. The rows are read by walking "IR_0", "IR_1" and so on up to the first missing key,
        ' as SearchLoadRecords does.
        Dim cCol As Collection
        Dim rRecord As clsConfiguration.rIncomingRecord
        Dim x As Long = 0
        Dim lvItem As System.Windows.Forms.ListViewItem

        Try
            lvDescriptIncoming.CheckBoxes = True
            cCol = myApp.oConfiguration.GetIncomingDef()
            While cCol.Contains("IR_" + CStr(x))
                rRecord = CType(cCol("IR_" + CStr(x)), clsConfiguration.rIncomingRecord)
                lvItem = New System.Windows.Forms.ListViewItem()
                If (rRecord.activ = "1") Then
                    lvItem.Checked = True
                End If
                lvItem.Text = rRecord.number
                lvItem.SubItems.Add(rRecord.name)
                lvDescriptIncoming.Items.Add(lvItem)
                x = x + 1
            End While
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' Save the actual incoming phone numbers
    ' ----------------------------------------------------------------------
    Private Sub IncomingSaveRecords()
        ' Rebuilds the incoming records from the list in displayed order under keys "IR_0", "IR_1"
        ' and so on. Each row's check box becomes activ "1" or "0".
        Dim rTemp As clsConfiguration.rIncomingRecord
        Dim cCol As New Collection
        Dim x As Long
        Dim lvItem As System.Windows.Forms.ListViewItem

        Try

            x = 0
            For Each lvItem In Me.lvDescriptIncoming.Items
                If (lvItem.Checked = True) Then
                    rTemp.activ = "1"
                Else
                    rTemp.activ = "0"
                End If
                rTemp.number = lvItem.Text
                rTemp.name = lvItem.SubItems(1).Text
                cCol.Add(rTemp, "IR_" + CStr(x))
                x = x + 1
            Next
            myApp.oConfiguration.SetIncomingDef(cCol)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The three flags are always written; the number list is written only with m_Db, matching
    ''' IncomingLoad, which loads it only in that case.
    ''' </summary>
    Private Sub IncomingSave()

        Try
            If (Me.cbNotifiIncoming.Checked = True) Then
                myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_ShowIncomingFlag", "1")
            Else
                myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_ShowIncomingFlag", "0")
            End If

            If (Me.cbKeepUntaken.Checked = True) Then
                myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_KeepUntakenFlag", "1")
            Else
                myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_KeepUntakenFlag", "0")
            End If

            If (cbRestoreIncoming.Checked = True) Then
                myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_WindowToTopFlag", "1")
            Else
                myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_WindowToTopFlag", "0")
            End If

            If (m_Db) Then
                IncomingSaveRecords()
            End If

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    Private Sub cbNotifiIncoming_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbNotifiIncoming.CheckedChanged
        ModNotifyIncoming(cbNotifiIncoming.Checked)
    End Sub

    ''' <summary>
    ''' Switching notification off also clears and disables the two dependent options. Switching it
    ''' on only enables them and leaves them unchecked.
    ''' </summary>
    Private Sub ModNotifyIncoming(ByVal val As Boolean)
        Try
            If (val = False) Then
                cbKeepUntaken.Checked = False
                cbRestoreIncoming.Checked = False
            End If
            cbKeepUntaken.Enabled = val
            cbRestoreIncoming.Enabled = val

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub


    Private Sub lvDescriptIncoming_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvDescriptIncoming.SelectedIndexChanged
        ModifySelectedPhoneNr()
    End Sub
    ' ----------------------------------------------------------------------
    ' Modify the edit and delete button depending if an phone number is selected
    ' ----------------------------------------------------------------------
    Private Sub ModifySelectedPhoneNr()

        ' Edit and delete follow whether any row is selected. Because the list itself is disabled
        ' for non-admins, only admins can select a row and reach these buttons.
        Try
            Dim bFlag As Boolean

            bFlag = False
            If (getSelectedListViewIndex(Me.lvDescriptIncoming) > -1) Then
                bFlag = True
            End If
            Edit_Button.Enabled = bFlag
            Delete_Button.Enabled = bFlag
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' New phone number
    ' ----------------------------------------------------------------------
    Private Sub New_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles New_Button.Click
        ' Opens frmIncomingDef empty. On OK it appends a row with the returned number, name and
        ' active state, and the row appears at the bottom.
        Dim oIncDef As frmIncomingDef
        Dim lvItem As System.Windows.Forms.ListViewItem

        Try
            oIncDef = New frmIncomingDef()
            oIncDef.Text = myApp.Lang.Text(81, "New")

            If (oIncDef.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                lvItem = New System.Windows.Forms.ListViewItem()
                lvItem.Checked = oIncDef.m_bActive
                lvItem.Text = oIncDef.m_sNumber
                lvItem.SubItems.Add(oIncDef.m_sName)
                lvDescriptIncoming.Items.Add(lvItem)
            End If
            oIncDef.Dispose()

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' Edit the selected item
    ' ----------------------------------------------------------------------
    Private Sub Edit_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Edit_Button.Click
        ' Copies the selected row's number, name and active state into frmIncomingDef and writes
        ' the dialog's values back into the same row on OK; Cancel leaves the row unchanged.
        Dim oIncDef As frmIncomingDef
        Dim oLvItem As System.Windows.Forms.ListViewItem = Nothing

        Try
            If (lvDescriptIncoming.SelectedItems.Count > 0) Then
                oLvItem = lvDescriptIncoming.SelectedItems.Item(0)
            Else
                Exit Sub
            End If
            oIncDef = New frmIncomingDef()
            oIncDef.Text = myApp.Lang.Text(82, "Edit")
            If Not (oLvItem Is Nothing) Then
                oIncDef.m_sNumber = oLvItem.Text
                oIncDef.m_sName = oLvItem.SubItems(1).Text
                oIncDef.m_bActive = oLvItem.Checked
            Else
                oIncDef.Dispose()
                Exit Sub
            End If

            If (oIncDef.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                oLvItem.Checked = oIncDef.m_bActive
                oLvItem.Text = oIncDef.m_sNumber
                oLvItem.SubItems(1).Text = oIncDef.m_sName
            End If
            oIncDef.Dispose()

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' Delete phone number
    ' ----------------------------------------------------------------------
    Private Sub Delete_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Delete_Button.Click

        ' After a yes/no confirmation, removes the first selected row. The removal becomes
        ' permanent only when OK saves the list.
        Try
            If (lvDescriptIncoming.SelectedItems.Count > 0) Then
                If (MsgBoxResult.Yes = MsgBox(myApp.Lang.Text(51, "Do you really want to delete this entry?"), MsgBoxStyle.YesNo)) Then
                    lvDescriptIncoming.SelectedItems.Item(0).Remove()
                End If
            End If

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

#End Region

End Class
