' Wires the menu and toolbar clicks to call actions, keeps the LVProtocol call list in step with
' call events, and works out which commands the menu should allow. Each row is inserted under the
' call's list-view key, which becomes the item Name, and carries the phone key in its Tag. The
' command methods read the first selected row's Tag and treat "RM", "" or "NO" as "no live call".
' The Change* methods rewrite columns by fixed sub-item index, so they depend on the column order
' AddCall builds. The SetEnableDisable* helpers share one rMenu record passed ByRef: the default
' helper sets flags True and the narrowing helpers mostly clear them, but
' SetEnableDisableByFirstSelectedItem can also assign True, so the order in which they run
' matters.
Option Strict Off
Option Explicit On

Imports System.Reflection
Imports braraVio.Interop.DbServer
Imports System.Windows.Forms


Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Methods - Commands  ---------------------------------------------------------------------------"


    ''' <summary>
    ''' Shows the help through the form's own ShowHelp routine.
    ''' </summary>
    Private Sub IndexToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles IndexToolStripMenuItem.Click

        ShowHelp()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click

        ' ShowDialog is modal, so the main form is blocked until the About box closes.
        Dim frmAbout As New frmAbout
        frmAbout.ShowDialog()

    End Sub

    Private Sub BraraVioOnTheWebToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BraraVioOnTheWebToolStripMenuItem.Click

        ' Option Strict Off allows the late-bound Shell.Application object and its ShellExecute
        ' call to compile without a typed reference.
        Dim oShell As Object
        Dim lResult As Long
        oShell = CreateObject("Shell.Application")
        ' The "open" verb with show flag 1 hands the address to whatever the system has registered
        ' as its default handler.
        lResult = oShell.ShellExecute("http://www.vendor.example/", "", "", "open", 1)

    End Sub

    ''' <summary>
    ''' The toolbar handlers only forward to the command methods, which keeps the call logic
    ''' callable from elsewhere; Connect, Disconnect and Answer are Friend.
    ''' </summary>
    Private Sub tBtnShow_Click(sender As System.Object, e As System.EventArgs) Handles tBtnShow.Click
        ShowData()
    End Sub

    Private Sub tBtnSave_Click(sender As System.Object, e As System.EventArgs) Handles tBtnSave.Click
        SaveData()
    End Sub

    Private Sub tBtnDelete_Click(sender As System.Object, e As System.EventArgs) Handles tBtnDelete.Click
        DeleteRows()
    End Sub

    Private Sub tBtnConnect_Click(sender As System.Object, e As System.EventArgs) Handles tBtnConnect.Click
        Connect()
    End Sub

    Private Sub tBtnDisconnect_Click(sender As System.Object, e As System.EventArgs) Handles tBtnDisconnect.Click
        Disconnect()
    End Sub

    Private Sub tBtnHold_Click(sender As System.Object, e As System.EventArgs) Handles tBtnHold.Click
        Hold()
    End Sub

    Private Sub tBtnForward_Click(sender As System.Object, e As System.EventArgs) Handles tBtnForward.Click
        Forward()
    End Sub

    Private Sub tBtnConference_Click(sender As System.Object, e As System.EventArgs) Handles tBtnConference.Click
        Conference()
    End Sub

    Private Sub tBtnInternalCall_Click(sender As System.Object, e As System.EventArgs) Handles tBtnInternalCall.Click
        InternalCall()
    End Sub

#End Region


    ''' <summary>
    ''' Builds the "Zeit" column text: the start time alone, or a start-end range when the call was
    ''' connected, with the end taken as start plus the connected duration.
    ''' </summary>
    Private Function GetTimeFromTo(ByVal dTimeStart As Date, dTimeDelta As TimeSpan, bWasConnected As Boolean) As String
        Try

            ' Only hours and minutes are shown, so seconds in either time are dropped, not
            ' rounded.
            Dim sReturn As String = dTimeStart.ToString("HH:mm")

            If bWasConnected Then
                ' Date plus TimeSpan simply rolls the clock forward. For example, a start of 14:05
                ' with a duration of 0:12:30 gives "14:05 - 14:17", and a start of 23:50 with 0:20
                ' gives "23:50 - 00:10".
                Dim dReturn As Date = dTimeStart + dTimeDelta
                sReturn = sReturn & " - " & dReturn.ToString("HH:mm")
            End If

            GetTimeFromTo = sReturn

        Catch ex As Exception

            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            ' On any error the column gets an empty string, so one bad date never stops the row
            ' from being built.
            GetTimeFromTo = ""

        End Try
    End Function

    ''' <summary>
    ''' Adds a new call as the top row and makes it the only selection, so the newest call is what
    ''' the command buttons act on next.
    ''' </summary>
    Friend Sub AddCall(ByVal c As TheCall)
        Try


            Dim iRow As ListViewItem
            ' Insert(0, key, text, image) puts the row first and names it with EX_ListViewKey.
            ' ChangeCallStatus, ChangeCallName, ChangeCallToDisconnected and ChangeCallTimerTick
            ' later find the row by that key, and GetCallProtocolKeyBySelection reads it back as
            ' Name.
            iRow = Me.LVProtocol.Items.Insert(0, c.EX_ListViewKey, "", c.EX_IconIndex)
            ' The Tag holds the phone key that every command passes to the phone layer.
            ' ChangeCallToDisconnected later overwrites it with "RM".
            iRow.Tag = c.EX_PhoneKey
            ' The sub-items added below must stay in this order, because the other methods address
            ' them by index: 1 caller, 3 duration, 4 external number, 6 time range, 8 internal
            ' name, 9 internal number.
            iRow.ImageIndex = c.EX_IconIndex

            'Caller - Person--------------------------------------------------------------------------------------------------------------------------
            iRow.SubItems.Add(c.EX_CallerName)
            'Caller - Company---------------------------------------------------------------------------------------------------------------------------        
            iRow.SubItems.Add(c.EX_NoteTitle)
            'Dauer------------------------------------------------------------------------------------------------------------------------------------
            iRow.SubItems.Add(GetDoublePosition(CStr(c.EX_ConnectedTime.Hours)) & ":" & GetDoublePosition(CStr(c.EX_ConnectedTime.Minutes)) & ":" & GetDoublePosition(CStr(c.EX_ConnectedTime.Seconds)))
            'Number-----------------------------------------------------------------------------------------------------------------------------------
            iRow.SubItems.Add(c.EX_ExternalPhoneNo)
            'Datum------------------------------------------------------------------------------------------------------------------------------------
            iRow.SubItems.Add(c.EX_BeginTime.ToString("d"))
            'Zeit und Dauer---------------------------------------------------------------------------------------------------------------------------
            iRow.SubItems.Add(GetTimeFromTo(c.EX_BeginTime, c.EX_ConnectedTime, c.EX_WasConnected))
            'Note-------------------------------------------------------------------------------------------------------------------------------------
            iRow.SubItems.Add("")
            'BraraVioPerson-------------------------------------------------------------------------------------------------------------------------
            iRow.SubItems.Add(c.EX_InternalName)
            'BraraVioInternal-----------------------------------------------------------------------------------------------------------------------------
            iRow.SubItems.Add(c.EX_InternalPhoneNo)
            'Date as Datetime for Sorting------------------------------------------------------------------------------------------------------------------------------------
            iRow.SubItems.Add(c.EX_BeginTime.ToString("s"))

            ' The list is focused before the selection changes, so the new selection shows as the
            ' active highlight.
            Me.LVProtocol.Focus()

            'setzt alle selectierten Einträge auf False
            Dim l As ListViewItem
            ' Every existing selection is cleared first; otherwise the new row would be added to a
            ' multi-selection and SelectedItems(0) might not be the new call.
            For Each l In Me.LVProtocol.SelectedItems
                l.Selected = False
            Next

            ' Index 0 is the row just inserted above.
            Me.LVProtocol.Items(0).Selected = True
            Call FreeMemory()

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

        ' The status bar and ShowApp run outside the Try block, so they still run even if building
        ' the row failed.
        SetStatusBar()
        ShowApp()

    End Sub
    ''' <summary>
    ''' Refreshes a known call's icon and its external and internal number columns; a key not in the
    ''' list is silently ignored.
    ''' </summary>
    Friend Sub ChangeCallStatus(ByVal c As TheCall)

        Try
            If Me.LVProtocol.Items.ContainsKey(c.EX_ListViewKey) Then 'finde den Schlüssel key
                With Me.LVProtocol.Items(c.EX_ListViewKey)
                    .ImageIndex = c.EX_IconIndex
                    'externe Nummer-------------------------------------------------------------------------------------------------------
                    .SubItems.Item(4).Text = c.EX_ExternalPhoneNo
                    'BraraVioPerson-------------------------------------------------------------------------------------------------------
                    .SubItems.Item(8).Text = c.EX_InternalName
                    'BraraVioInternal-----------------------------------------------------------------------------------------------------
                    .SubItems.Item(9).Text = c.EX_InternalPhoneNo
                End With
            End If

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try


        ' Recomputes the menu after the change, because a new call state changes which commands
        ' SetEnableDisableByFirstSelectedItem allows.
        SetEnableDisableMenuAfterListSelection()
        SetStatusBar()

    End Sub
    ''' <summary>
    ''' Updates only the icon and the caller-name column of an existing row. Unlike the other change
    ''' methods, it reaches the list through myApp.mainForm and does not refresh the menus or the
    ''' status bar.
    ''' </summary>
    Friend Sub ChangeCallName(ByVal c As TheCall)

        Try


            With myApp.mainForm
                If .LVProtocol.Items.ContainsKey(c.EX_ListViewKey) Then 'finde den Schlüssel key
                    With .LVProtocol.Items(c.EX_ListViewKey)
                        .ImageIndex = c.EX_IconIndex
                        'Caller - Person--------------------------------------------------------------------------------------------------------------------------
                        .SubItems.Item(1).Text = c.EX_CallerName
                    End With
                End If
            End With

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Finalises a row when its call ends: sets the icon and recomputes the time range with the
    ''' final duration. Depending on two user settings, it may also delete an unanswered inbound
    ''' row.
    ''' </summary>
    Friend Sub ChangeCallToDisconnected(ByVal c As TheCall)

        Try



            If Me.LVProtocol.Items.ContainsKey(c.EX_ListViewKey) Then 'find by key
                With Me.LVProtocol.Items(c.EX_ListViewKey)
                    'Icon---------------------------------------------------------------------------------------------
                    .ImageIndex = c.EX_IconIndex
                    'PhoneKey-----------------------------------------------------------------------------------------
                    .Tag = "RM"
                    'Datum/Zeit und Dauer-----------------------------------------------------------------------------
                    .SubItems.Item(6).Text = GetTimeFromTo(c.EX_BeginTime, c.EX_ConnectedTime, c.EX_WasConnected)
                    'if Callee then Remove----------------------------------------------------------------------------
                    If c.EX_Inbound And c.EX_WasConnected = False Then
                        ' Both settings default to "1" when unset. Deletion therefore happens only
                        ' when ShowIncomingFlag is "1" and KeepUntakenFlag is explicitly "0"; with
                        ' the defaults, the row is kept.
                        If myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_ShowIncomingFlag", "1") = "1" Then
                            If myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_KeepUntakenFlag", "1") = "0" Then
                                ' The deletion goes through the protocol list key, not the
                                ' list-view key used for the lookup above.
                                Call DeleteRowByProtocolKey(c.EX_ProtocolListKey)
                            End If
                        End If
                    End If
                End With
            End If
            'FreeMemory---------------------------------------------------------------------------------------
            Call FreeMemory()

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

        ' The selection may now point at a call with no status, or at no row at all, so the menu
        ' and status bar are recomputed.
        SetEnableDisableMenuAfterListSelection()
        SetStatusBar()

    End Sub

    ''' <summary>
    ''' Called per timer tick to refresh the running duration column (index 3) and the icon. Unlike
    ''' the other change methods, it leaves the menus and the status bar alone.
    ''' </summary>
    Friend Sub ChangeCallTimerTick(ByVal c As TheCall)

        Try

            If Me.LVProtocol.Items.ContainsKey(c.EX_ListViewKey) Then
                With Me.LVProtocol.Items(c.EX_ListViewKey)
                    .ImageIndex = c.EX_IconIndex
                    'Dauer--------------------------------------------------------------------------------------------
                    .SubItems.Item(3).Text = GetDoublePosition(CStr(c.EX_ConnectedTime.Hours)) & ":" & GetDoublePosition(CStr(c.EX_ConnectedTime.Minutes)) & ":" & GetDoublePosition(CStr(c.EX_ConnectedTime.Seconds))
                End With
            End If

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

#Region "Methods - Commands -  Answer/Connect/Disconnect/Hold/Consultation/Forward/Conference---------------"

    ''' <summary>
    ''' Returns the Tag of the first selected row, or "NO" when nothing is selected or an error
    ''' occurs.
    ''' </summary>
    Private Function GetCallPhoneKeyBySelection() As String
        Try
            If Me.LVProtocol.SelectedItems.Count > 0 Then
                ' CStr of an empty Tag yields "", which is why callers also reject "".
                GetCallPhoneKeyBySelection = CStr(Me.LVProtocol.SelectedItems(0).Tag)
            Else
                GetCallPhoneKeyBySelection = "NO"
            End If

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            GetCallPhoneKeyBySelection = "NO"
        End Try
    End Function

    ''' <summary>
    ''' Returns the Name of the first selected row, that is the EX_ListViewKey given at insert.
    ''' Connect uses it as the protocol key to look up the stored number. Returns "NO" when nothing
    ''' is selected or an error occurs.
    ''' </summary>
    Private Function GetCallProtocolKeyBySelection() As String
        Try
            If Me.LVProtocol.SelectedItems.Count > 0 Then
                GetCallProtocolKeyBySelection = Me.LVProtocol.SelectedItems(0).Name
            Else
                GetCallProtocolKeyBySelection = "NO"
            End If
        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            GetCallProtocolKeyBySelection = "NO"
        End Try
    End Function

    ''' <summary>
    ''' Connect has three outcomes: it answers an offering call, resumes any other live call, or,
    ''' when the row holds no live call, redials the external number stored for that protocol entry.
    ''' </summary>
    Friend Sub Connect()
        Try
            ' When the line is closed, nothing is attempted and only the generic telephony warning
            ' is shown.
            If myApp.mLineOpen = True Then
                Dim sPhoneKey As String
                Dim sProtocolKey As String
                sPhoneKey = GetCallPhoneKeyBySelection()                                                                                'do we have a call ?
                If sPhoneKey <> "RM" And sPhoneKey <> "" And sPhoneKey <> "NO" Then                                                          'A - CALL WITH STATUS EXISTENT (Phone)
                    ' An offering (ringing) call is answered; any other live state is sent to
                    ' LineUnHoldCall.
                    If myApp.oActiveCalls.GetStatusByPhoneKey(sPhoneKey) = TMCall.etmCallState.etmcsOffering Then           'ISDN connect
                        If myApp.oPhoneFunctions.LineAnswerCall(sPhoneKey) = False Then
                            Call WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                        End If
                    Else
                        If myApp.oPhoneFunctions.LineUnHoldCall(sPhoneKey) = False Then
                            Call WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                        End If
                    End If
                Else                                                                                                                    'B - NO CALL
                    ' Reached for rows whose Tag is "RM" or empty, or when nothing is selected. In
                    ' the last case the protocol key is also "NO", so nothing is dialled.
                    sProtocolKey = GetCallProtocolKeyBySelection()
                    If sProtocolKey <> "" And sProtocolKey <> "NO" Then                                                                 'A - Selection is Set
                        Dim sNumber As String
                        Dim sNumberout As String
                        sNumber = myApp.oProtocolCalls.GetExternalNumByProtocolKey(sProtocolKey)
                        ' The stored number goes through GetNumber_ClipFromString and then
                        ' GetNumber_TapiFromClip. SetOutPrefix receives both the converted and the
                        ' raw number before LineMakeCall uses them.
                        sNumberout = GetNumber_TapiFromClip(GetNumber_ClipFromString(sNumber, True, False))                                    'adjust number
                        Call SetOutPrefix(sNumberout, sNumber)  'Hunt phone number prefix 
                        If myApp.oPhoneFunctions.LineMakeCall(sNumberout, sNumber) = False Then
                            Call WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                        End If
                    End If
                End If
            Else
                Call WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
            End If

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the selected live call. Unlike Connect and Answer, it does not check mLineOpen first.
    ''' </summary>
    Friend Sub Disconnect()
        Try
            Dim sPhoneKey As String
            sPhoneKey = GetCallPhoneKeyBySelection()
            If sPhoneKey <> "RM" And sPhoneKey <> "" And sPhoneKey <> "NO" Then
                If myApp.oPhoneFunctions.LineDropCall(sPhoneKey) = False Then
                    Call WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                End If
                ' FreeMemory runs whether or not the drop succeeded, but only when a live call was
                ' selected.
                Call FreeMemory()
            End If

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the selected live call on hold; a failure from LineHoldCall shows the generic telephony
    ''' warning.
    ''' </summary>
    Private Sub Hold()
        Try
            Dim sPhoneKey As String
            sPhoneKey = GetCallPhoneKeyBySelection()
            If sPhoneKey <> "RM" And sPhoneKey <> "" And sPhoneKey <> "NO" Then
                Call myApp.oActiveCalls.GetStatusByPhoneKey(sPhoneKey)
                If myApp.oPhoneFunctions.LineHoldCall(sPhoneKey) = False Then
                    Call WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                End If
            End If

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The current call state decides how the call is passed on. An offering call is not
    ''' transferred: the user enters a number, which is dialled as a new call. A connected or held
    ''' call is transferred directly when IsTransferPossible, otherwise the user enters a number to
    ''' dial. Any other state does nothing.
    ''' </summary>
    Private Sub Forward()
        Try
            Dim sPhoneKey As String
            sPhoneKey = GetCallPhoneKeyBySelection()
            If sPhoneKey <> "RM" And sPhoneKey <> "" And sPhoneKey <> "NO" Then                                                 'A - CALL WITH Status Existent (Phone)
                Dim nStatus As TMCall.etmCallState

                nStatus = myApp.oActiveCalls.GetStatusByPhoneKey(sPhoneKey)
                If nStatus = TMCall.etmCallState.etmcsOffering Then                                               'macht wohl keinen Sinn, da mann gleich annehmen möchte
                    Dim frmCall As frmCall = New frmCall()
                    ' The number is dialled only when the dialog returns OK, the line is open and
                    ' IsNumber accepts the entry. In this branch any other case ends silently.
                    If frmCall.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        If myApp.mLineOpen = True Then
                            Dim sNumberout As String
                            If IsNumber(frmCall.Number) Then
                                sNumberout = GetNumber_TapiFromClip(GetNumber_ClipFromString(frmCall.Number, True, False))                     'adjust number
                                Call SetOutPrefix(sNumberout, frmCall.Number)    'Hunt phone number prefix 
                                If myApp.oPhoneFunctions.LineMakeCall(sNumberout, frmCall.Number) = False Then            'A - Variant (Forward 1)
                                    Call WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                                End If
                            End If
                        End If
                    End If
                    ' The dialog is disposed whatever its result was.
                    frmCall.Dispose()
                    frmCall = Nothing

                ElseIf nStatus = TMCall.etmCallState.etmcsConnected Or nStatus = TMCall.etmCallState.etmcsOnHold Then            'Org GoAhead - Hold
                    ' When the active-call list allows a transfer, LineTransferCall is given only
                    ' the phone key; no target number is asked for here.
                    If myApp.oActiveCalls.IsTransferPossible = True Then
                        If myApp.oPhoneFunctions.LineTransferCall(sPhoneKey) = False Then                       'A - Variant (planed)
                            Call WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                        End If
                    Else
                        Dim frmCall As frmCall = New frmCall()
                        If frmCall.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            If myApp.mLineOpen = True Then
                                If IsNumber(frmCall.Number) Then
                                    Dim sNumberout As String
                                    sNumberout = GetNumber_TapiFromClip(GetNumber_ClipFromString(frmCall.Number, True, False))             'adjust number
                                    Call SetOutPrefix(sNumberout, frmCall.Number)    'Hunt phone number prefix 
                                    If myApp.oPhoneFunctions.LineMakeCall(sNumberout, frmCall.Number) = False Then                  'A - Variant (Forward 2)
                                        Call WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                                    End If
                                End If
                            Else
                                ' In this branch a closed line shows the warning, while a
                                ' non-numeric entry still ends silently.
                                Call WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                            End If
                        End If
                        frmCall.Dispose()
                        frmCall = Nothing
                    End If
                End If
            End If

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub Consultation()

    End Sub

    ''' <summary>
    ''' Asks the phone layer to conference the selected live call; a failure shows the generic
    ''' telephony warning.
    ''' </summary>
    Private Sub Conference()
        Try
            Dim sPhoneKey As String
            sPhoneKey = GetCallPhoneKeyBySelection()
            If sPhoneKey <> "RM" And sPhoneKey <> "" And sPhoneKey <> "NO" Then                                                 'A - CALL WITH STATUS EXISTENT (Phone)
                Call myApp.oActiveCalls.GetStatusByPhoneKey(sPhoneKey)
                If myApp.oPhoneFunctions.LineConferenceCall(sPhoneKey) = False Then
                    Call WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                End If
            End If

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Answers the selected call only when it is offering; any other state, or no live call, does
    ''' nothing without a message. A closed line shows the warning.
    ''' </summary>
    Friend Sub Answer()
        Try
            If myApp.mLineOpen = True Then
                Dim sPhoneKey As String
                sPhoneKey = GetCallPhoneKeyBySelection()
                If sPhoneKey <> "RM" And sPhoneKey <> "" And sPhoneKey <> "NO" Then
                    If myApp.oActiveCalls.GetStatusByPhoneKey(sPhoneKey) = TMCall.etmCallState.etmcsOffering Then
                        If myApp.oPhoneFunctions.LineAnswerCall(sPhoneKey) = False Then                                   '2 connecting via acce
                            Call WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
                        End If
                    End If
                End If
            Else
                Call WarningMessage(myApp.Lang.Text(72, "Windows Telephony could not complete the required operation."))
            End If

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

#End Region

#Region "Methods - Menu-Enabled/Disabled------------------------------------------------------------------"

    ''' <summary>
    ''' Starting point for the menu state: each of the eleven flags listed is set to True before the
    ''' narrowing helpers clear what does not apply.
    ''' </summary>
    Private Sub SetEnableDisableDefault(ByRef _recMenu As rMenu)
        Try
            _recMenu.bShowData = True               'FALSE, wenn geschloßen
            _recMenu.bSaveCall = True               'FALSE, wenn geschloßen
            _recMenu.bDeleteCall = True
            _recMenu.bConnect = True
            _recMenu.bDisconnect = True
            _recMenu.bHold = True
            _recMenu.bConsultation = True
            _recMenu.bForward = True
            _recMenu.bConference = True
            _recMenu.bInternal = True
            _recMenu.bNotice = True

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the database is open. On an exception the function returns its default
    ''' value, False, so the data commands get disabled.
    ''' </summary>
    Private Function IsDatabaseOpen() As Boolean
        Try
            IsDatabaseOpen = myApp.oDatabase.IsDb()

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    ''' <summary>
    ''' A closed database clears only Show Data and Save Call; an open database leaves both flags as
    ''' they were.
    ''' </summary>
    Private Sub SetEnableDisableByDatabase(_bDatabaseOpen As Boolean, ByRef _recMenu As rMenu)
        Try
            If _bDatabaseOpen = False Then
                _recMenu.bShowData = False          'TRUE, wenn geschloßen
                _recMenu.bSaveCall = False          'TRUE, wenn geschloßen
            End If

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors myApp.mLineOpen and falls back to False on error, which disables the call controls.
    ''' </summary>
    Private Function IsLineOpen() As Boolean
        Try
            IsLineOpen = myApp.mLineOpen

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            IsLineOpen = False
        End Try
    End Function


    ''' <summary>
    ''' A closed line clears the seven call-control flags. Show Data, Save Call, Delete and Notice
    ''' are left alone, so the logged rows can still be handled offline.
    ''' </summary>
    Private Sub SetEnableDisableByLine(_bLineOpen As Boolean, ByRef _recMenu As rMenu)
        Try
            If _bLineOpen = False Then
                _recMenu.bConnect = False
                _recMenu.bDisconnect = False
                _recMenu.bHold = False
                _recMenu.bConsultation = False
                _recMenu.bForward = False
                _recMenu.bConference = False
                _recMenu.bInternal = False
            End If

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the row count. On an exception the function returns 0, which
    ''' SetEnableDisableByListViewItems treats as an empty list.
    ''' </summary>
    Private Function GetListViewItemsCount() As Integer
        Try
            GetListViewItemsCount = Me.LVProtocol.Items.Count

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Function


    ''' <summary>
    ''' An empty list clears every flag set in SetEnableDisableDefault except bInternal, so an
    ''' internal call can still be started with no rows. A closed line clears bInternal separately.
    ''' </summary>
    Private Sub SetEnableDisableByListViewItems(_nCountOfItems As Integer, ByRef _recMenu As rMenu)
        Try
            If _nCountOfItems = 0 Then
                _recMenu.bShowData = False
                _recMenu.bSaveCall = False
                _recMenu.bDeleteCall = False            'TRUE, wenn Einträge vorhanden
                _recMenu.bConnect = False               'TRUE, wenn Einträge vorhanden
                _recMenu.bDisconnect = False            'TRUE, wenn Einträge vorhanden
                _recMenu.bHold = False                  'TRUE, wenn Einträge vorhanden
                _recMenu.bConsultation = False          'TRUE, wenn Einträge vorhanden
                _recMenu.bForward = False               'TRUE, wenn Einträge vorhanden
                _recMenu.bConference = False            'TRUE, wenn Einträge vorhanden
                _recMenu.bNotice = False
            End If

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns how many rows are selected; on an exception the function returns 0, meaning no
    ''' selection.
    ''' </summary>
    Private Function GetListViewSelectedCount() As Integer
        Try
            GetListViewSelectedCount = Me.LVProtocol.SelectedItems.Count

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    ''' <summary>
    ''' Selects the top row when rows exist but none is selected, so the commands always have a
    ''' target. An empty list is left untouched.
    ''' </summary>
    Private Sub SelectFirstListViewItem()
        Try
            If Me.LVProtocol.Items.Count > 0 Then
                If Me.LVProtocol.SelectedItems.Count < 1 Then
                    Me.LVProtocol.Items(0).Selected = True
                End If
            End If

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the per-state rules for the first selected call. Unlike the other helpers it can set
    ''' flags to True: Forward, Hold, Consultation and Conference take line-capability values. It
    ''' can therefore re-enable a flag that an earlier helper cleared.
    ''' </summary>
    Private Sub SetEnableDisableByFirstSelectedItem(_nCountOfSelected As Integer, ByRef _recMenu As rMenu)
        Try
            If _nCountOfSelected > 0 Then
                Dim oLvItem As ListViewItem
                oLvItem = Me.LVProtocol.SelectedItems(0)
                If Not (oLvItem Is Nothing) Then
                    Dim nStatus As TMCall.etmCallState
                    nStatus = myApp.oActiveCalls.GetStatusByPhoneKey(CStr(oLvItem.Tag))
                    Dim bMaxHoldNum As Boolean
                    ' Line capabilities are reduced to yes/no. For example, nMaxHoldNum = 0 makes
                    ' a connected call show Hold and Consultation disabled.
                    If myApp.oPhoneFunctions.sctLineInfo.nMaxHoldNum > 0 Then bMaxHoldNum = True Else bMaxHoldNum = False
                    Dim bTransferPossible As Boolean
                    If myApp.oPhoneFunctions.sctLineInfo.nMaxTransferNum > 0 Then bTransferPossible = True Else bTransferPossible = False
                    Dim bConferencePossible As Boolean
                    ' Conference needs both a non-zero line limit and the active-call list's own
                    ' IsConferencePossible; either one being false disables it.
                    If myApp.oPhoneFunctions.sctLineInfo.nMaxConferenceNum > 0 Then bConferencePossible = myApp.oActiveCalls.IsConferencePossible Else bConferencePossible = False

                    Select Case nStatus
                        ' A ringing call can be answered or forwarded, but not held, conferenced
                        ' or deleted.
                        Case TMCall.etmCallState.etmcsOffering                                                   'ISDN connect
                            _recMenu.bHold = False
                            _recMenu.bConsultation = False
                            _recMenu.bForward = bTransferPossible
                            _recMenu.bConference = False
                            _recMenu.bDeleteCall = False
                        ' A connected call cannot be connected again or deleted; hold, forward and
                        ' conference depend on the line capabilities.
                        Case TMCall.etmCallState.etmcsConnected
                            _recMenu.bConnect = False
                            _recMenu.bHold = bMaxHoldNum
                            _recMenu.bConsultation = bMaxHoldNum
                            _recMenu.bForward = bTransferPossible   'DOCO
                            _recMenu.bConference = bConferencePossible
                            _recMenu.bDeleteCall = False            'NOT POSSIBLE
                        Case TMCall.etmCallState.etmcsOnHold
                            _recMenu.bHold = False
                            _recMenu.bConsultation = False
                            _recMenu.bForward = bTransferPossible
                            _recMenu.bConference = bConferencePossible
                            _recMenu.bDeleteCall = False            'NOT POSSIBLE
                        ' Both pending-hold states freeze every call command except Disconnect,
                        ' and they block deletion.
                        Case TMCall.etmCallState.etmcsOnHoldPendingConf
                            _recMenu.bConnect = False
                            _recMenu.bHold = False
                            _recMenu.bConsultation = False
                            _recMenu.bForward = False
                            _recMenu.bConference = False
                            _recMenu.bDeleteCall = False
                        Case TMCall.etmCallState.etmcsOnHoldPendingTransfer
                            _recMenu.bConnect = False
                            _recMenu.bHold = False
                            _recMenu.bConsultation = False
                            _recMenu.bForward = False
                            _recMenu.bConference = False
                            _recMenu.bDeleteCall = False
                        ' A disconnected status also clears bInternal, which no other state here
                        ' changes.
                        Case TMCall.etmCallState.etmcsDisconnected
                            _recMenu.bConnect = False
                            _recMenu.bHold = False
                            _recMenu.bConsultation = False
                            _recMenu.bForward = False
                            _recMenu.bConference = False
                            _recMenu.bInternal = False
                            _recMenu.bDeleteCall = False
                        ' A busy call keeps Connect and Delete as they were, but loses Disconnect
                        ' and all transfer and conference commands.
                        Case TMCall.etmCallState.etmcsBusy
                            _recMenu.bDisconnect = False
                            _recMenu.bHold = False
                            _recMenu.bConsultation = False
                            _recMenu.bForward = False
                            _recMenu.bConference = False
                        Case TMCall.etmCallState.etmcsIdle
                            _recMenu.bConnect = False
                            _recMenu.bHold = False
                            _recMenu.bConsultation = False
                            _recMenu.bForward = False
                            _recMenu.bConference = False
                            _recMenu.bDeleteCall = False
                        Case TMCall.etmCallState.etmcsUnknown
                            _recMenu.bConnect = False
                            _recMenu.bHold = False
                            _recMenu.bConsultation = False
                            _recMenu.bForward = False
                            _recMenu.bConference = False
                            _recMenu.bDeleteCall = False            'NOT POSSIBLE
                        ' Any state not listed above disables Disconnect and the call-handling
                        ' commands but leaves Connect and Delete untouched.
                        Case Else
                            _recMenu.bDisconnect = False
                            _recMenu.bHold = False
                            _recMenu.bConsultation = False
                            _recMenu.bForward = False
                            _recMenu.bConference = False
                    End Select
                End If
            End If

        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

#End Region

End Class
