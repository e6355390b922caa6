' Decides which call commands the main form enables, maps keyboard shortcuts to those commands,
' runs queued hotkey actions from a timer, and handles the tray icon menu.
' SetEnableDisableMenuAfterListSelection fills an rMenu record through a chain of SetEnableDisable
' helpers, where each one can override the flags set before it, and then copies every flag to its
' menu item and toolbar button. ShortcutkeyUp, fed by several KeyUp events, checks each menu
' item's Enabled state before it acts, so the keyboard follows the same rules as the menus. The
' tray handlers post their work to the UI thread with BeginInvoke when needed and end in ShowApp.
Imports System.Threading
Imports Microsoft.Win32
Imports System.Runtime.InteropServices


Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' TimerHotKey_Tick acts only on MAKECALL, DROP and ANSWER, so any other value passes through
    ''' its Select Case and nothing happens.
    ''' </summary>
    Friend Enum HotKeyActionEnum
        HOTKEY_MAKECALL = 1
        HOTKEY_DROP = 2
        HOTKEY_ANSWER = 3
        HOTKEY_GOTOP = 4
    End Enum

    ''' <summary>
    ''' The tick handler reads this from recHotKeyParams; sNumber is used only for HOTKEY_MAKECALL.
    ''' </summary>
    Friend Structure rHotKeyParams
        Dim eAction As HotKeyActionEnum
        Dim sNumber As String
    End Structure

    ''' <summary>
    ''' The width field is a Byte, so a width stored here must lie between 0 and 255.
    ''' </summary>
    Friend Structure rColumn
        Public name As String
        Public visible As Boolean
        Public width As Byte
        Public text As String
        Public icon As Boolean
    End Structure

    ''' <summary>
    ''' One flag per command. Because it is a Structure, the helpers take it ByRef so that their
    ''' changes reach the caller's copy.
    ''' </summary>
    Private Structure rMenu
        Public bShowData As Boolean
        Public bSaveCall As Boolean
        Public bDeleteCall As Boolean
        Public bConnect As Boolean
        Public bDisconnect As Boolean
        Public bHold As Boolean
        Public bConsultation As Boolean
        Public bForward As Boolean
        Public bConference As Boolean
        Public bInternal As Boolean
        Public bNotice As Boolean
    End Structure

    ''' <summary>
    ''' When more than one row is selected, the commands that act on a single call are turned off
    ''' and delete is turned on. bForward and bInternal are not touched, so they keep the values set
    ''' by earlier steps. With zero or one row selected the record is left as it is. For example,
    ''' with three rows selected only delete is on, and forward and internal keep their previous
    ''' values.
    ''' </summary>
    Private Sub SetEnableDisableByListViewSelected(ByVal _nCountOfSelected As Integer, ByRef _recMenu As rMenu)
        Try
            ' Mehrfachauswahl
            If _nCountOfSelected > 1 Then
                _recMenu.bShowData = False
                _recMenu.bSaveCall = False
                _recMenu.bConnect = False
                _recMenu.bDisconnect = False
                _recMenu.bHold = False
                _recMenu.bConsultation = False
                _recMenu.bConference = False
                _recMenu.bNotice = False
                _recMenu.bDeleteCall = True
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Sub

    Private Sub SetEnableDisableMenuAfterListSelection()

        ' A Structure local starts with every flag False. SetEnableDisableDefault then sets the
        ' starting state.
        Dim _recMenu As rMenu

        Try
            ' The order matters because each step can overwrite the flags of the steps before it.
            ' The multi-selection rule runs last, so its settings win.
            SetEnableDisableDefault(_recMenu)
            SetEnableDisableByDatabase(IsDatabaseOpen(), _recMenu)
            SetEnableDisableByLine(IsLineOpen(), _recMenu)
            SetEnableDisableByListViewItems(GetListViewItemsCount(), _recMenu)
            ' If rows exist but none is selected, the first row is selected so that the
            ' selection-based rules have an item to judge. The selected count is queried again
            ' afterwards instead of being cached, so the later steps see the count as it is after
            ' this call.
            If GetListViewItemsCount() >= 1 Then
                If GetListViewSelectedCount() < 1 Then
                    SelectFirstListViewItem()
                End If
                ' The rules that depend on the first selected item apply only while the line is
                ' open. With the line closed, the line-based step has already decided those flags.
                If IsLineOpen() Then
                    SetEnableDisableByFirstSelectedItem(GetListViewSelectedCount(), _recMenu)
                End If
                SetEnableDisableByListViewSelected(GetListViewSelectedCount(), _recMenu)
            End If

            ' zeige Daten
            ShowDataToolStripMenuItem.Enabled = _recMenu.bShowData
            tBtnShow.Enabled = _recMenu.bShowData
            ' Anruf speichern
            SaveCallDataToolStripMenuItem.Enabled = _recMenu.bSaveCall
            tBtnSave.Enabled = _recMenu.bSaveCall
            ' Anrufdatensatz löschen
            DeleteCallDataToolStripMenuItem.Enabled = _recMenu.bDeleteCall
            tBtnDelete.Enabled = _recMenu.bDeleteCall
            ' Verbinden
            ConnectToolStripMenuItem.Enabled = _recMenu.bConnect
            tBtnConnect.Enabled = _recMenu.bConnect
            ' Auflegen
            DisconnectToolStripMenuItem.Enabled = _recMenu.bDisconnect
            tBtnDisconnect.Enabled = _recMenu.bDisconnect
            ' Halten
            HoldToolStripMenuItem.Enabled = _recMenu.bHold
            tBtnHold.Enabled = _recMenu.bHold
            ' Weiterleiten
            ForwardToolStripMenuItem.Enabled = _recMenu.bForward
            tBtnForward.Enabled = _recMenu.bForward
            ' Beratung
            ConsultationToolStripMenuItem.Enabled = _recMenu.bConsultation
            ' Konferenz
            ConferenceToolStripMenuItem.Enabled = _recMenu.bConference
            tBtnConference.Enabled = _recMenu.bConference
            ' interner Anruf
            InternalCallToolStripMenuItem.Enabled = _recMenu.bInternal
            tBtnInternalCall.Enabled = _recMenu.bInternal

            'Notice-Panel
            pNotice.Visible = _recMenu.bNotice

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Sub

    Private Sub ShortcutkeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            ' In standalone mode every shortcut is ignored, including F1 and Ctrl+A.
            If myApp.Standalone Then Exit Sub
            With e
                ' Handled is set only when an action actually ran. A disabled command leaves the
                ' key unhandled.
                Select Case .KeyCode
                    Case Windows.Forms.Keys.F4
                        If .Alt Then
                            If ExitToolStripMenuItem.Enabled Then
                                Me.Close()
                                .Handled = True
                            End If
                        End If
                    Case Windows.Forms.Keys.F5
                        If ShowDataToolStripMenuItem.Enabled Then
                            ShowData()
                            .Handled = True
                        End If
                    Case Windows.Forms.Keys.S
                        If .Control Then
                            If SaveCallDataToolStripMenuItem.Enabled Then
                                SaveData()
                                .Handled = True
                            End If
                        End If
                    Case Windows.Forms.Keys.Delete
                        If DeleteCallDataToolStripMenuItem.Enabled Then
                            ' Delete is ignored while the history combo box, the subject box or
                            ' the note box has focus. This way, pressing Delete while editing text
                            ' does not remove protocol rows.
                            If Not tCbHist.Focused And Not tbSubject.Focused And Not tbNote.Focused Then
                                DeleteRows()
                                .Handled = True
                            End If
                        End If
                    Case Windows.Forms.Keys.T
                        If .Control Then
                            If ConnectToolStripMenuItem.Enabled Then
                                Connect()
                                .Handled = True
                            End If
                        End If
                    Case Windows.Forms.Keys.D
                        If .Control Then
                            If DisconnectToolStripMenuItem.Enabled Then
                                Disconnect()
                                .Handled = True
                            End If
                        End If
                    Case Windows.Forms.Keys.H
                        If .Control Then
                            If HoldToolStripMenuItem.Enabled Then
                                Hold()
                                .Handled = True
                            End If
                        End If
                    Case Windows.Forms.Keys.W
                        If .Control Then
                            If ForwardToolStripMenuItem.Enabled Then
                                Forward()
                                .Handled = True
                            End If
                        End If
                    Case Windows.Forms.Keys.K
                        If .Control Then
                            If ConferenceToolStripMenuItem.Enabled Then
                                Conference()
                                .Handled = True
                            End If
                        End If
                    Case Windows.Forms.Keys.I
                        If .Control Then
                            If InternalCallToolStripMenuItem.Enabled Then
                                InternalCall()
                                .Handled = True
                            End If
                        End If

                    ' Help does not depend on the menu state; only the standalone check above can
                    ' block it.
                    Case Windows.Forms.Keys.F1
                        Call ShowHelp()
                        .Handled = True

                    ' Ctrl+A does not depend on a menu item's state and does not set Handled.
                    Case Windows.Forms.Keys.A
                        If .Control Then
                            SelectAll()
                        End If
                End Select
            End With
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The form, the list, the history combo box and the subject and note boxes all send KeyUp
    ''' here, so the shortcuts work while any of them has focus.
    ''' </summary>
    Private Sub frmMain_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ShortcutkeyUp(e)
    End Sub

    Private Sub LVProtocol_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LVProtocol.KeyUp
        ShortcutkeyUp(e)
    End Sub

    Private Sub tCbHist_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tCbHist.KeyUp
        ShortcutkeyUp(e)
    End Sub

    Private Sub tbSubject_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbSubject.KeyUp
        ShortcutkeyUp(e)
    End Sub

    Private Sub tbNote_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbNote.KeyUp
        ShortcutkeyUp(e)
    End Sub

    Private Sub SelectAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllToolStripMenuItem.Click
        SelectAll()
    End Sub

    Private Sub SelectAll()
        Try
            For Each litem As ListViewItem In LVProtocol.Items
                litem.Selected = True
            Next

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Sub

    ''' <summary>
    ''' This is a re-entry guard for TimerHotKey_Tick. A nested tick that arrives while an action is
    ''' still running exits at once. The flag is cleared after the Try block, so it is reset even
    ''' when the action throws.
    ''' </summary>
    Dim p As Boolean
    Private Sub TimerHotKey_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerHotKey.Tick
        Try
            If p Then Exit Sub
            p = True
            ' The timer is stopped before the action runs, so each start of the timer gives one
            ' action. The next hotkey has to store new parameters and start the timer again.
            Me.TimerHotKey.Stop()
            Select Case recHotKeyParams.eAction
                Case HotKeyActionEnum.HOTKEY_MAKECALL
                    myApp.MakeCall(recHotKeyParams.sNumber)
                Case HotKeyActionEnum.HOTKEY_DROP
                    Call Disconnect()
                Case HotKeyActionEnum.HOTKEY_ANSWER
                    Call Answer()
            End Select

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
        p = False
    End Sub

    Private Sub NotifyIcon_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles NotifyIcon.MouseDoubleClick
        ' The event may arrive on a thread other than the UI thread. BeginInvoke posts ShowApp to
        ' the form's thread and returns without waiting.
        If InvokeRequired Then
            BeginInvoke(Sub() ShowApp())
        Else
            ShowApp()
        End If
    End Sub

    Private Sub tsmiShowApp_Click(sender As Object, e As EventArgs) Handles tsmiShowApp.Click
        If InvokeRequired Then
            BeginInvoke(Sub() ShowApp())
        Else
            ShowApp()
        End If
    End Sub

    Private Sub tsmiCenterApp_Click(sender As Object, e As EventArgs) Handles tsmiCenterApp.Click
        ' The window is set back to Normal before centering, so that CenterToParent works with the
        ' normal bounds rather than a minimized or maximized window. ShowApp then brings it to the
        ' front.
        If InvokeRequired Then
            Me.WindowState = FormWindowState.Normal
            BeginInvoke(Sub() CenterToParent())
            BeginInvoke(Sub() ShowApp())
        Else
            Me.WindowState = FormWindowState.Normal
            CenterToParent()
            ShowApp()
        End If
    End Sub

    Private Sub tsmiCloseApp_Click(sender As Object, e As EventArgs) Handles tsmiCloseApp.Click
        ' The flag is set before Close is called, so it is already True while the form's closing
        ' handlers run.
        _closeFromNotifyIcon = True
        If InvokeRequired Then
            BeginInvoke(Sub() Me.Close())
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' ShowApp restores a minimized window. It briefly makes the form TopMost so that it comes in
    ''' front of other windows, activates it, and then clears TopMost so that it goes back to the
    ''' normal z-order.
    ''' </summary>
    Private Sub ShowApp()
        If WindowState = FormWindowState.Minimized Then
            WindowState = FormWindowState.Normal
        End If
        Me.TopMost = True
        MyBase.Show()
        Me.Activate()
        Me.TopMost = False
    End Sub

End Class
