' Implements the main window's menu, toolbar and context-menu commands, together with the handling
' for closing and resizing the window. The commands act on the call-protocol list (LVProtocol) and
' on the phone line, and they change shared state held on myApp: the open-line flag, the language
' table, the database, the protocol records and the configuration. Most commands end by calling
' SetEnableDisableMenuAfterListSelection so that the menu and toolbar match the current list
' selection. ContextMenuListView_Opening then copies that main-menu state into the context menu
' each time it opens. Every routine catches its own exceptions and passes them to ErrorAction, so
' a failure never leaves the handler.
Imports braraVio.Cti.TAPI
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports braraVio.Phone.PeldeVexApp

Partial Friend Class frmMain
    Inherits Form

#Region "German Localizations"
    ''' <summary>
    ''' Closes for real only when the app runs standalone or the close came from the notify icon. In
    ''' that case both save steps run and the tray icon is removed. Otherwise the close is cancelled
    ''' and the window is only hidden, so the process and the icon keep running.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Or is not short-circuiting here, but both operands are plain flags, so that makes no
        ' difference.
        If (myApp.Standalone Or _closeFromNotifyIcon) Then
            SaveBeforeHide()
            SaveBeforeClose()
            ' Hides the icon before disposing it so the tray icon goes away while the form is
            ' still closing.
            NotifyIcon.Visible = False
            NotifyIcon.Dispose()
        Else
            SaveBeforeHide()
            ' Runs before the hide so the user is told the app is still running in the background.
            NotifyAppIsRunning()
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Saves the window state before the user drags, so the last good geometry is kept if the
    ''' resize ends minimized.
    ''' </summary>
    Private Sub frmMain_ResizeBegin(sender As Object, e As System.EventArgs) Handles Me.ResizeBegin
        SaveBeforeHide()
    End Sub

    Private Sub frmMain_ResizeEnd(sender As Object, e As System.EventArgs) Handles Me.ResizeEnd
        ' Skips saving while minimized or hidden, so those states never overwrite the stored
        ' normal size and position.
        If (Me.WindowState <> FormWindowState.Minimized) And (Me.Visible = True) Then
            SaveBeforeHide()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Must run before anything calls myApp.Lang.Text; every message and key name in this file
    ''' reads its text from that object.
    ''' </summary>
    Friend Sub InitializeLanguage()
        Try
            myApp.Lang = New clsLang()
            myApp.Lang.init()
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Releases the language object. If InitializeLanguage never ran, the resulting exception is
    ''' caught and reported instead of being thrown.
    ''' </summary>
    Friend Overridable Sub ReleaseAllResources()
        Try
            myApp.Lang.finish()
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Sub


#Region "Menu"
    ''' <summary>
    ''' Opens the options dialog modally and then re-applies its effects. The keyboard hook is
    ''' reinstalled, the line is reopened if it is closed, and the menu state is refreshed. Pass
    ''' bShowTAPI = True to open the dialog on the telephony tab.
    ''' </summary>
    Private Sub Options(Optional ByVal bShowTAPI As Boolean = False)
        Dim saLines() As String
        Dim lCount As Long
        Dim sLine As String
        Dim frm As frmOptions

        Try


            frm = New frmOptions

            '-- Variables
            frm.m_Db = myApp.oDatabase.IsDb()
            frm.m_DbAdmin = myApp.oDatabase.IsDbAdmin()

            '-- Hide capabilities if necessary
            If (Not (myApp.oDatabase.IsDb)) Then
                ' Without a database, the search, user and database tabs are removed, so the
                ' dialog offers only settings that can take effect.
                frm.OptionTabControl.TabPages.Remove(frm.tpSearch)
            End If

            If (Not (myApp.oDatabase.IsDb)) Then
                frm.OptionTabControl.TabPages.Remove(frm.tpUser)
            End If
            ' The phone tab is removed in every case, with or without a database.
            frm.OptionTabControl.TabPages.Remove(frm.tpPhone)

            If (Not (myApp.oDatabase.IsDb)) Then
                frm.OptionTabControl.TabPages.Remove(frm.tpDatabase)
            End If

            '-- Read phones
            If (myApp.oPhoneFunctions.GetProviderList(saLines) = True) Then
                frm.cbLines.Items.Clear()

                For lCount = LBound(saLines) To UBound(saLines)
                    If (Not (saLines(lCount) Is Nothing)) Then
                        frm.cbLines.Items.Add(saLines(lCount))
                    End If
                    ' Rescans the list after each added line and sets the combo box text to the
                    ' configured line name once that name appears, which preselects the saved
                    ' line.
                    For Each sLine In frm.cbLines.Items
                        If (myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_LineName", "") = sLine) Then
                            frm.cbLines.Text = sLine
                            Exit For
                        End If
                    Next sLine
                Next lCount

            End If
            '-- Show dialog
            If (bShowTAPI) Then
                ' SelectTab must be called before ShowDialog, because ShowDialog blocks until the
                ' user closes the form.
                frm.OptionTabControl.SelectTab(frm.tpTapi)
            End If
            frm.ShowDialog()
            ' Disposed straight after ShowDialog returns. The dialog's values are not read back
            ' here; the code below reads the configuration again instead.
            frm.Dispose()
            frm = Nothing

            ' The keyboard hook is reinstalled after the modal dialog closes.
            modKeyboardHook.HookKeyboard()

            '-- Read configuration
            If (myApp.mLineOpen = False) Then
                ' Opens the line named in the configuration only when none is open, so changing
                ' the line name while a line is already open has no effect until the line is
                ' closed.
                Call myApp.oPhoneFunctions.Line_Open_And_Properties_Read(myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_LineName", ""))
            End If
            ' Checked again after the open attempt. A warning appears only if the line still is
            ' not open.
            If (myApp.mLineOpen = False) Then
                WarningMessage(myApp.Lang.Text(71, "Error initialising Windows Telephony! You can't dial out or take incoming calls. Check the socket, cable and telephone."))
            End If

            '-- Enable/disable menu and toolbar elements according to call-protocol selection
            SetEnableDisableMenuAfterListSelection()

            FreeMemory()

        Catch ex As System.Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Sub
#End Region
#Region "Toolbar/Shortcut (2)"
    ''' <summary>
    ''' Asks once for confirmation and then deletes every selected protocol row. Afterwards it moves
    ''' the selection to the row nearest the last deleted position so that keyboard navigation can
    ''' continue.
    ''' </summary>
    Friend Sub DeleteRows()
        Dim item As ListViewItem
        Dim lRow As Integer
        Dim lLastSelectedRow As Integer

        Try
            '-- Delete all selected rows
            If (MsgBoxResult.Yes = MsgBox(myApp.Lang.Text(51, "Do you really want to delete this entry?"), MsgBoxStyle.YesNo)) Then

                '-- Delete selected entries
                lLastSelectedRow = -1
                ' DeleteRow finds its row through GetCallProtocolKeyBySelection, not through item,
                ' so each pass deletes whichever row is currently selected.
                For Each item In LVProtocol.SelectedItems
                    lRow = -1
                    lRow = DeleteRow()
                    ' Remember last selected element for focus position
                    If (lRow > -1) Then
                        lLastSelectedRow = lRow
                    Else
                        ' A row that could not be deleted is deselected so the next pass does not
                        ' pick the same row again.
                        item.Selected = False
                    End If
                Next item

                '-- Reselect last entry
                If ((LVProtocol.Items.Count > 0) And (lLastSelectedRow > -1)) Then
                    LVProtocol.Focus()
                    For Each item In LVProtocol.SelectedItems
                        item.Selected = False
                    Next item
                    LVProtocol.Items.Item(lLastSelectedRow).Selected = True
                End If
            End If

            '-- Enable/disable menu and toolbar elements according to call-protocol selection
            SetEnableDisableMenuAfterListSelection()

            FreeMemory()
        Catch ex As System.Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected row from storage and from the list. It returns the index that should be
    ''' selected next, or -1 if nothing was deleted. Example: with 5 rows, deleting index 4 leaves 4
    ''' rows; since 3 &lt; 4 the result is clamped to 3. Deleting the only row gives -1.
    ''' </summary>
    Private Function DeleteRow() As Integer
        Dim sProtocolKey As String
        Dim bReturn As Integer = -1

        Try
            sProtocolKey = GetCallProtocolKeyBySelection()

            ' "NO" and an empty key both mean no usable selection. Nothing is deleted and -1 is
            ' returned.
            If (sProtocolKey = "NO") Or (sProtocolKey = "") Then
            Else
                '-- Delete record
                If (myApp.oProtocolCalls.DeleteRecord(sProtocolKey) = True) Then
                    ' The index is read before Remove, because the item can no longer be looked up
                    ' by its key afterwards.
                    bReturn = LVProtocol.Items(sProtocolKey).Index
                    LVProtocol.Items(sProtocolKey).Remove()
                    If ((LVProtocol.Items.Count - 1) < bReturn) Then
                        bReturn = LVProtocol.Items.Count - 1
                    End If
                End If

            End If

        Catch ex As System.Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Does the same as DeleteRow for a given key. It also selects the row that takes the deleted
    ''' position and refreshes the menu itself, because no caller loop does that for it.
    ''' </summary>
    Private Sub DeleteRowByProtocolKey(ByVal sProtocolKey As String)
        Dim bReturn As Integer

        Try

            If (sProtocolKey = "NO") Or (sProtocolKey = "") Then
            Else
                '-- Delete record
                If (myApp.oProtocolCalls.DeleteRecord(sProtocolKey) = True) Then
                    bReturn = LVProtocol.Items(sProtocolKey).Index
                    LVProtocol.Items(sProtocolKey).Remove()
                    If ((LVProtocol.Items.Count - 1) < bReturn) Then
                        bReturn = LVProtocol.Items.Count - 1
                    End If


                    'select the item at the last position
                    If ((LVProtocol.Items.Count > 0) And (bReturn > -1)) Then
                        ' Selection is skipped when the list is now empty, which is when bReturn
                        ' was clamped to -1.
                        LVProtocol.Items(bReturn).Selected = True
                    End If
                    '-- Enable/disable menu and toolbar elements according to call-protocol selection
                    SetEnableDisableMenuAfterListSelection()
                End If

            End If

        Catch ex As System.Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Pads a single-character string to two characters with a leading zero. "7" gives "07", ""
    ''' gives "0", and "12" or longer is returned unchanged.
    ''' </summary>
    Private Function GetDoublePosition(ByVal sNumber As String) As String
        Dim sReturn As String

        sReturn = sNumber
        If (Len(sNumber) < 2) Then
            sReturn = "0" & sNumber
        End If

        GetDoublePosition = sReturn
    End Function

    ''' <summary>
    ''' Shows the dial dialog and places the call if the user confirms, a line is open and the entry
    ''' is numeric. A non-numeric entry is ignored without a message.
    ''' </summary>
    Private Sub InternalCall()
        Dim bReturn As Boolean
        Dim frmCall As frmCall
        Dim sCallee As String

        Try

            frmCall = New frmCall
            bReturn = (frmCall.ShowDialog() = DialogResult.OK)
            If bReturn Then

                If (myApp.mLineOpen) Then
                    If (IsNumber(frmCall.Number)) Then
                        ' The entered number is converted in two steps, first to the clip form and
                        ' then to the TAPI dial string. SetOutPrefix then adjusts sCallee before
                        ' dialing.
                        sCallee = GetNumber_TapiFromClip(GetNumber_ClipFromString(frmCall.Number, True, False))

                        SetOutPrefix(sCallee, frmCall.Number)

                        bReturn = myApp.oPhoneFunctions.LineMakeCall(sCallee, frmCall.Number)
                        If (bReturn = False) Then
                            WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                        End If
                    End If
                Else
                    WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                End If

            End If

            frmCall.Dispose()
            frmCall = Nothing
            FreeMemory()
        Catch ex As System.Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Looks up contact data for the selected protocol row. If nothing is selected, the first row
    ''' is selected and used.
    ''' </summary>
    Private Sub ShowData()
        Dim item As ListViewItem = Nothing
        Dim bSelected As Boolean

        Try
            If (LVProtocol.Items.Count > 0) Then
                ' Determine selected item
                If (LVProtocol.SelectedItems.Count < 1) Then
                    ' -- generate selected item
                    LVProtocol.Focus()
                    ' Only the first item is examined, because of the unconditional Exit For. item
                    ' keeps that first row for the lookup below.
                    For Each item In LVProtocol.Items
                        ' Stop at first element
                        If Not (item Is Nothing) Then
                            item.Selected = True
                            bSelected = True
                        End If
                        Exit For
                    Next item
                Else
                    item = LVProtocol.SelectedItems.Item(0)
                End If

                ' Show data (if data already exists do not display -> an empty set always occures)
                If (item IsNot Nothing) Then
                    ' Column 4 holds the number. If the lookup with the raw number finds no name,
                    ' it is repeated once with the number completed by myApp.CompleteNumber.
                    If myApp.oDatabase.SearchNameLoop(item.SubItems(4).Text, True) = "" Then
                        myApp.oDatabase.SearchNameLoop(myApp.CompleteNumber(item.SubItems(4).Text), True)
                    End If
                End If
            End If

            FreeMemory()
        Catch ex As System.Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user assign the selected call to a record through frmSaveCall and saves that link.
    ''' Save controls are disabled only once the record reports itself as saved.
    ''' </summary>
    Private Sub SaveData()
        Dim sProtocolKey As String
        Dim frmCall As frmSaveCall


        Try
            'Load connectionform for user data
            sProtocolKey = GetCallProtocolKeyBySelection()
            If (Not (sProtocolKey = "NO") And Not (sProtocolKey = "")) Then

                frmCall = New frmSaveCall
                ' The dialog is given the call's external number so it can find the matching
                ' record.
                frmCall.m_sRecordToFind = myApp.oProtocolCalls.GetExternalNumByProtocolKey(sProtocolKey)

                If (frmCall.ShowDialog = DialogResult.OK) Then

                    'save call data
                    If (Not (myApp.oProtocolCalls.SaveRecord(sProtocolKey, frmCall.m_sTable, frmCall.m_bDisplay, frmCall.m_sDisplayExp, frmCall.m_sDisplayVal, frmCall.m_sDisplayOid))) Then
                        MsgBox(myApp.Lang.Text(66, "Call data could not be saved."), vbInformation)
                    Else
                        ' When the delete flag is "1", the saved call is also removed from the
                        ' list. DeleteRows still asks the user to confirm.
                        If (myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_DeleteRecordFlag", "0") = "1") Then
                            DeleteRows()
                        End If
                        'Disable delete and save possibility
                        sProtocolKey = GetCallProtocolKeyBySelection()
                        If (myApp.oProtocolCalls.GetIsSavedProtocolKey(sProtocolKey)) Then
                            pNotice.Enabled = False
                            SaveCallDataToolStripMenuItem.Enabled = False
                            tBtnSave.Enabled = False
                        End If
                    End If
                End If
                frmCall.Dispose()
                frmCall = Nothing
                FreeMemory()
            End If
        Catch ex As System.Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Trims the protocol list to the configured record limit by deleting from the end. The
    ''' defaults are: limit active ("1") and 100 rows. Example: 103 rows with limit 100 removes the
    ''' last three rows.
    ''' </summary>
    Private Sub CheckLimit()
        Dim sLimited As String
        Dim lLimit As Integer
        Dim sProtocolKey As String

        Try

            '-- Check activated
            sLimited = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimitFlag", "1")
            If (sLimited = "1") Then

                '-- Read limit
                sLimited = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimit", "100")
                ' A limit value that is not numeric makes CInt throw. The exception is reported
                ' and no rows are deleted.
                lLimit = CInt(sLimited)

                '-- Delete last item while count > limit
                While (LVProtocol.Items.Count > lLimit)
                    sProtocolKey = LVProtocol.Items.Item(LVProtocol.Items.Count - 1).Name
                    If ((sProtocolKey = "NO") Or (sProtocolKey = "")) Then
                        ' Stops on an empty or "NO" key, or on a failed delete, so the loop cannot
                        ' run forever when the last row cannot be removed.
                        Exit While
                    Else
                        '-- Delete record
                        If (myApp.oProtocolCalls.DeleteRecord(sProtocolKey) = True) Then
                            LVProtocol.Items(sProtocolKey).Remove()

                            '-- Enable/disable menu and toolbar elements according to call-protocol selection
                            SetEnableDisableMenuAfterListSelection()
                        Else
                            Exit While
                        End If
                    End If
                End While
            End If
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the idle status text from the connected and held call counts, for example "2 calls
    ''' conected, 1 waiting.". The MouseLeave handlers below restore this text after a tooltip has
    ''' been shown.
    ''' </summary>
    Private Sub SetStatusBar()
        Dim sText As String

        Try


            '-- Count connected and holded lines to display in the statusbar
            sText = myApp.oActiveCalls.GetNumConnected() & " "
            sText = sText & myApp.Lang.Text(19, "calls conected") & ", "
            sText = sText & myApp.oActiveCalls.GetNumHolded() & " "
            sText = sText & myApp.Lang.Text(20, "waiting") & "."

            StatusBarMain.Text = sText


        Catch ex As System.Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Sub
#End Region
#Region "ToolTips"
    Private Sub tBtnConnect_MouseEnter(sender As Object, e As EventArgs) Handles tBtnConnect.MouseEnter
        ' The status bar shows the button's tooltip while the mouse is over it.
        StatusBarMain.Text = tBtnConnect.ToolTipText
    End Sub

    Private Sub tBtnConnect_MouseLeave(sender As Object, e As EventArgs) Handles tBtnConnect.MouseLeave, tBtnConnect.MouseEnter
        SetStatusBar()
    End Sub

    Private Sub tBtnDisconnect_MouseEnter(sender As Object, e As EventArgs) Handles tBtnDisconnect.MouseEnter
        StatusBarMain.Text = tBtnDisconnect.ToolTipText
    End Sub

    Private Sub tBtnDisconnect_MouseLeave(sender As Object, e As EventArgs) Handles tBtnDisconnect.MouseLeave, tBtnDisconnect.MouseEnter
        SetStatusBar()
    End Sub

    Private Sub tBtnHold_MouseEnter(sender As Object, e As EventArgs) Handles tBtnHold.MouseEnter
        StatusBarMain.Text = tBtnHold.ToolTipText
    End Sub

    Private Sub tBtnHold_MouseLeave(sender As Object, e As EventArgs) Handles tBtnHold.MouseLeave, tBtnHold.MouseEnter
        SetStatusBar()
    End Sub

    Private Sub tBtnForward_MouseEnter(sender As Object, e As EventArgs) Handles tBtnForward.MouseEnter
        StatusBarMain.Text = tBtnForward.ToolTipText
    End Sub

    Private Sub tBtnForward_MouseLeave(sender As Object, e As EventArgs) Handles tBtnForward.MouseLeave, tBtnForward.MouseEnter
        SetStatusBar()
    End Sub

    Private Sub tBtnConference_MouseEnter(sender As Object, e As EventArgs) Handles tBtnConference.MouseEnter
        StatusBarMain.Text = tBtnConference.ToolTipText
    End Sub

    Private Sub tBtnConference_MouseLeave(sender As Object, e As EventArgs) Handles tBtnConference.MouseLeave, tBtnConference.MouseEnter
        SetStatusBar()
    End Sub

    Private Sub tBtnInternalCall_MouseEnter(sender As Object, e As EventArgs) Handles tBtnInternalCall.MouseEnter
        StatusBarMain.Text = tBtnInternalCall.ToolTipText
    End Sub

    Private Sub tBtnInternalCall_MouseLeave(sender As Object, e As EventArgs) Handles tBtnInternalCall.MouseLeave, tBtnInternalCall.MouseEnter
        SetStatusBar()
    End Sub

    Private Sub tCbHist_MouseEnter(sender As Object, e As EventArgs) Handles tCbHist.MouseEnter

    End Sub

    Private Sub tCbHist_MouseLeave(sender As Object, e As EventArgs) Handles tCbHist.MouseLeave, tCbHist.MouseEnter

    End Sub

    Private Sub tBtnShow_MouseEnter(sender As Object, e As EventArgs) Handles tBtnShow.MouseEnter
        StatusBarMain.Text = tBtnShow.ToolTipText
    End Sub

    Private Sub tBtnShow_MouseLeave(sender As Object, e As EventArgs) Handles tBtnShow.MouseLeave, tBtnShow.MouseEnter
        SetStatusBar()
    End Sub

    Private Sub tBtnSave_MouseEnter(sender As Object, e As EventArgs) Handles tBtnSave.MouseEnter
        StatusBarMain.Text = tBtnSave.ToolTipText
    End Sub

    Private Sub tBtnSave_MouseLeave(sender As Object, e As EventArgs) Handles tBtnSave.MouseLeave, tBtnSave.MouseEnter
        SetStatusBar()
    End Sub

    Private Sub tBtnDelete_MouseEnter(sender As Object, e As EventArgs) Handles tBtnDelete.MouseEnter
        StatusBarMain.Text = tBtnDelete.ToolTipText
    End Sub

    Private Sub tBtnDelete_MouseLeave(sender As Object, e As EventArgs) Handles tBtnDelete.MouseLeave, tBtnDelete.MouseEnter
        SetStatusBar()
    End Sub
#End Region


#Region "ContextMenuListView"
    ''' <summary>
    ''' The context menu has its own copies (suffix 1) of the main menu items. They are synced from
    ''' the main items each time the menu opens, so only the main items need their enabled state,
    ''' text and shortcuts kept up to date.
    ''' </summary>
    Private Sub ContextMenuListView_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuListView.Opening
        Try

            'Update context menus
            ConnectToolStripMenuItem1.Enabled = ConnectToolStripMenuItem.Enabled

            DisconnectToolStripMenuItem1.Enabled = DisconnectToolStripMenuItem.Enabled
            HoldToolStripMenuItem1.Enabled = HoldToolStripMenuItem.Enabled
            ForwardToolStripMenuItem1.Enabled = ForwardToolStripMenuItem.Enabled
            ConsultationToolStripMenuItem1.Enabled = ConsultationToolStripMenuItem.Enabled
            ConferenceToolStripMenuItem1.Enabled = ConferenceToolStripMenuItem.Enabled
            InternalCallToolStripMenuItem1.Enabled = InternalCallToolStripMenuItem.Enabled
            ShowDataToolStripMenuItem1.Enabled = ShowDataToolStripMenuItem.Enabled
            SaveCallDataToolStripMenuItem1.Enabled = SaveCallDataToolStripMenuItem.Enabled
            DeleteCallDataToolStripMenuItem1.Enabled = DeleteCallDataToolStripMenuItem.Enabled

            ' Visible is copied only for the consultation item; the other context items stay
            ' visible whatever the main menu shows.
            ConsultationToolStripMenuItem1.Visible = ConsultationToolStripMenuItem.Visible
            ConnectToolStripMenuItem1.Text = ConnectToolStripMenuItem.Text
            DisconnectToolStripMenuItem1.Text = DisconnectToolStripMenuItem.Text
            HoldToolStripMenuItem1.Text = HoldToolStripMenuItem.Text
            ForwardToolStripMenuItem1.Text = ForwardToolStripMenuItem.Text
            ConsultationToolStripMenuItem1.Text = ConsultationToolStripMenuItem.Text
            ConferenceToolStripMenuItem1.Text = ConferenceToolStripMenuItem.Text
            InternalCallToolStripMenuItem1.Text = InternalCallToolStripMenuItem.Text
            ShowDataToolStripMenuItem1.Text = ShowDataToolStripMenuItem.Text
            SaveCallDataToolStripMenuItem1.Text = SaveCallDataToolStripMenuItem.Text
            DeleteCallDataToolStripMenuItem1.Text = DeleteCallDataToolStripMenuItem.Text

            ConnectToolStripMenuItem1.ShortcutKeyDisplayString = ConnectToolStripMenuItem.ShortcutKeyDisplayString
            DisconnectToolStripMenuItem1.ShortcutKeyDisplayString = DisconnectToolStripMenuItem.ShortcutKeyDisplayString
            HoldToolStripMenuItem1.ShortcutKeyDisplayString = HoldToolStripMenuItem.ShortcutKeyDisplayString
            ForwardToolStripMenuItem1.ShortcutKeyDisplayString = ForwardToolStripMenuItem.ShortcutKeyDisplayString
            ConsultationToolStripMenuItem1.ShortcutKeyDisplayString = ConsultationToolStripMenuItem.ShortcutKeyDisplayString
            ConferenceToolStripMenuItem1.ShortcutKeyDisplayString = ConferenceToolStripMenuItem.ShortcutKeyDisplayString
            InternalCallToolStripMenuItem1.ShortcutKeyDisplayString = InternalCallToolStripMenuItem.ShortcutKeyDisplayString
            ShowDataToolStripMenuItem1.ShortcutKeyDisplayString = ShowDataToolStripMenuItem.ShortcutKeyDisplayString
            SaveCallDataToolStripMenuItem1.ShortcutKeyDisplayString = SaveCallDataToolStripMenuItem.ShortcutKeyDisplayString
            DeleteCallDataToolStripMenuItem1.ShortcutKeyDisplayString = DeleteCallDataToolStripMenuItem.ShortcutKeyDisplayString


        Catch ex As System.Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Rewrites the shortcut labels of the main menu items into the active language.
    ''' ContextMenuListView_Opening copies these labels to the context menu. Running it again
    ''' changes nothing, because the translated labels no longer contain "Ctrl" or "Del".
    ''' </summary>
    Private Sub TranslateKeyNames()
        Try
            ExitToolStripMenuItem.ShortcutKeyDisplayString = GetLocalKeyName(ExitToolStripMenuItem.ShortcutKeyDisplayString)
            ConnectToolStripMenuItem.ShortcutKeyDisplayString = GetLocalKeyName(ConnectToolStripMenuItem.ShortcutKeyDisplayString)
            DisconnectToolStripMenuItem.ShortcutKeyDisplayString = GetLocalKeyName(DisconnectToolStripMenuItem.ShortcutKeyDisplayString)
            HoldToolStripMenuItem.ShortcutKeyDisplayString = GetLocalKeyName(HoldToolStripMenuItem.ShortcutKeyDisplayString)
            ForwardToolStripMenuItem.ShortcutKeyDisplayString = GetLocalKeyName(ForwardToolStripMenuItem.ShortcutKeyDisplayString)
            ConsultationToolStripMenuItem.ShortcutKeyDisplayString = GetLocalKeyName(ConsultationToolStripMenuItem.ShortcutKeyDisplayString)
            ConferenceToolStripMenuItem.ShortcutKeyDisplayString = GetLocalKeyName(ConferenceToolStripMenuItem.ShortcutKeyDisplayString)
            InternalCallToolStripMenuItem.ShortcutKeyDisplayString = GetLocalKeyName(InternalCallToolStripMenuItem.ShortcutKeyDisplayString)
            ShowDataToolStripMenuItem.ShortcutKeyDisplayString = GetLocalKeyName(ShowDataToolStripMenuItem.ShortcutKeyDisplayString)
            SaveCallDataToolStripMenuItem.ShortcutKeyDisplayString = GetLocalKeyName(SaveCallDataToolStripMenuItem.ShortcutKeyDisplayString)
            DeleteCallDataToolStripMenuItem.ShortcutKeyDisplayString = GetLocalKeyName(DeleteCallDataToolStripMenuItem.ShortcutKeyDisplayString)

        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces "Ctrl" and "Del" in a shortcut label only when the language table translates them
    ''' to "Strg" and "Entf". Example: "Ctrl+Del" becomes "Strg+Entf", while any other translation
    ''' leaves the label unchanged. On error the original label is returned.
    ''' </summary>
    Private Function GetLocalKeyName(sGeneralKeyName As String) As String
        Dim sKeysCtrl As String
        Dim sKeyDel As String
        Dim sKeyLocal As String
        Const sCtrl As String = "Ctrl"
        Const sDel As String = "Del"
        Try
            sKeysCtrl = myApp.Lang.Text(78, sCtrl)
            sKeyDel = myApp.Lang.Text(79, sDel)

            sKeyLocal = sGeneralKeyName
            If sKeysCtrl = "Strg" Then
                sKeyLocal = Replace(sKeyLocal, sCtrl, sKeysCtrl)
            End If
            If sKeyDel = "Entf" Then
                sKeyLocal = Replace(sKeyLocal, sDel, sKeyDel)
            End If
            Return sKeyLocal
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            Return sGeneralKeyName
        End Try

    End Function

#Region "Cb_histSetting"
    ''' <summary>
    ''' On Enter, dials the number typed in the history box and records it at the top of the
    ''' history. Duplicates are not added twice, and the list keeps at most 10 entries.
    ''' </summary>
    Private Sub tCbHist_KeyDown(sender As Object, e As KeyEventArgs) Handles tCbHist.KeyDown
        Dim lRow As Long
        Dim bDouble As Boolean
        Dim sCallee As String
        If e.KeyCode = Keys.Enter Then

            Try


                '(connected test)
                tCbHist.Text = GetNumberStringExt(tCbHist.Text)

                If (myApp.mLineOpen) Then
                    sCallee = GetNumber_TapiFromClip(GetNumber_ClipFromString(tCbHist.Text, True, False))

                    SetOutPrefix(sCallee, tCbHist.Text)

                    If (myApp.oPhoneFunctions.LineMakeCall(sCallee, tCbHist.Text) = False) Then
                        WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                    End If
                Else
                    WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                End If
                '(takeover in listbox)
                For lRow = 0 To tCbHist.Items.Count - 1
                    If (tCbHist.Items(CInt(lRow)).ToString() = tCbHist.Text) Then
                        bDouble = True
                    End If
                Next lRow
                If (bDouble = False) Then
                    tCbHist.Items.Insert(0, tCbHist.Text)
                End If
                'test on maximum of numbers
                If (tCbHist.Items.Count > 10) Then
                    tCbHist.Items.Remove(tCbHist.Items(tCbHist.Items.Count - 1))
                End If
            Catch ex As System.Exception
                ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            End Try
        End If

    End Sub

#End Region

#Region "Menu Button clicks"
    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        ' Raises FormClosing, which decides whether the app really closes or just hides to the
        ' tray.
        Me.Close()
    End Sub

    Private Sub ShowDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowDataToolStripMenuItem.Click, ShowDataToolStripMenuItem1.Click
        Call ShowData()
    End Sub

    Private Sub SaveCallDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveCallDataToolStripMenuItem.Click, SaveCallDataToolStripMenuItem1.Click
        Call SaveData()
    End Sub

    Private Sub DeleteCallDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteCallDataToolStripMenuItem.Click, DeleteCallDataToolStripMenuItem1.Click
        Call DeleteRows()
    End Sub

    Private Sub UndoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UndoToolStripMenuItem.Click

    End Sub

    Private Sub CutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CutToolStripMenuItem.Click

    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click

    End Sub

    Private Sub PasteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteToolStripMenuItem.Click

    End Sub

    Private Sub ToolbarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolbarToolStripMenuItem.Click
        ' Toggles the check mark first and then makes visibility follow it, so the menu check and
        ' the toolbar cannot get out of step.
        ToolbarToolStripMenuItem.Checked = Not ToolbarToolStripMenuItem.Checked
        ToolStripMain.Visible = ToolbarToolStripMenuItem.Checked
    End Sub

    Private Sub StatusbarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles StatusbarToolStripMenuItem.Click
        StatusbarToolStripMenuItem.Checked = Not StatusbarToolStripMenuItem.Checked
        StatusBarMain.Visible = StatusbarToolStripMenuItem.Checked
    End Sub

    Private Sub NoteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NoteToolStripMenuItem.Click
        NoteToolStripMenuItem.Checked = Not NoteToolStripMenuItem.Checked
        ' The note panel is the second pane of SplitContainer1. Unchecking collapses it.
        SplitContainer1.Panel2Collapsed = Not (NoteToolStripMenuItem.Checked)
    End Sub

    Private Sub SplitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SplitToolStripMenuItem.Click

    End Sub
    Private Sub ColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ColumnsToolStripMenuItem.Click
        Dim frmColumn As frmColumn
        frmColumn = New frmColumn()
        ' Shown modally. No column settings are read back here.
        frmColumn.ShowDialog()
    End Sub


    Private Sub ConnectToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConnectToolStripMenuItem.Click, ConnectToolStripMenuItem1.Click
        Connect()
    End Sub

    Private Sub DisconnectToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DisconnectToolStripMenuItem.Click, DisconnectToolStripMenuItem1.Click
        Disconnect()
    End Sub

    Private Sub HoldToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HoldToolStripMenuItem.Click, HoldToolStripMenuItem1.Click
        Hold()
    End Sub

    Private Sub ForwardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ForwardToolStripMenuItem.Click, ForwardToolStripMenuItem1.Click
        Forward()
    End Sub

    Private Sub ConsultationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConsultationToolStripMenuItem.Click, ConsultationToolStripMenuItem1.Click
        Consultation()
    End Sub

    Private Sub ConferenceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConferenceToolStripMenuItem.Click, ConferenceToolStripMenuItem1.Click
        Conference()
    End Sub

    Private Sub InternalCallToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InternalCallToolStripMenuItem.Click, InternalCallToolStripMenuItem1.Click
        InternalCall()
    End Sub
    Private Sub OptionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OptionsToolStripMenuItem.Click
        ' Opened from the menu without jumping to the telephony tab.
        Options(False)
    End Sub

    Private Sub ContentsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ContentsToolStripMenuItem.Click
        ShowHelp()
    End Sub

#End Region

End Class
