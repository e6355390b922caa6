' Installs a desktop-wide low-level keyboard hook through the native KeyboardHook.dll and turns
' configured function-key hotkeys into answer, make-call, drop and focus actions on the main form.
' HookKeyboard checks the settings and loads the DLL. It gives the DLL each hotkey's key code, its
' Ctrl and Alt flags and a managed callback, then installs the DLL's hook procedure;
' UnHookKeyboard reverses this. Hotkey text is read from configuration, mapped to general tokens
' and parsed into a virtual-key code and modifier flags. When the DLL fires a callback, the Do
' procedures record the action in myApp.mainForm.recHotKeyParams, bring the window forward and
' start TimerHotKey.
Imports System.Runtime.InteropServices

Module modKeyboardHook
    ''' <summary>
    ''' Module handle returned by LoadLibrary. It is passed to SetWindowsHookEx as the hook's module
    ''' and released by FreeLibrary only after a successful unhook.
    ''' </summary>
    Private g_hMod As Integer

    Private Declare Function GetProcAddress Lib "kernel32" (ByVal hModule As Long, ByVal lpProcName As String) As Integer
    Private Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As Integer
    Private Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As Integer) As Integer

    ''' <summary>
    ''' Hook procedure exported by the DLL. HookKeyboard wraps it in a KeyboardHookDelegate, so the
    ''' hook calls through a managed delegate into the DLL.
    ''' </summary>
    Private Declare Function LowLevelKeyboardProc Lib "KeyboardHook.dll" (ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

    ''' <summary>
    ''' Each SetCallBack call hands the DLL a managed delegate for one action. The matching module
    ''' field keeps that delegate referenced, so the garbage collector does not reclaim it while the
    ''' DLL may still call it.
    ''' </summary>
    Private Declare Sub SetCallBackAnswer Lib "KeyboardHook.dll" (ByVal answer As AnswerDelegate)
    Private Declare Sub SetCallBackMakeCall Lib "KeyboardHook.dll" (ByVal makecall As MakeCallDelegate)
    Private Declare Sub SetCallBackDrop Lib "KeyboardHook.dll" (ByVal drop As DropDelegate)
    Private Declare Sub SetCallBackFocus Lib "KeyboardHook.dll" (ByVal focus As FocusDelegate)

    ''' <summary>
    ''' Each Set...Flags call tells the DLL whether the action is enabled, its virtual-key code, and
    ''' whether Ctrl and Alt must be held. The values come from GetHotKeyDetails.
    ''' </summary>
    Private Declare Sub SetAnswerFlags Lib "KeyboardHook.dll" (ByVal bAnswerFlag As Boolean, ByVal nAnswerKey As Integer, ByVal bAnswerCtrl As Boolean, ByVal bAnswerAlt As Boolean)
    Private Declare Sub SetMakeCallFlags Lib "KeyboardHook.dll" (ByVal bMakeCallFlag As Boolean, ByVal nMakeCallKey As Integer, ByVal bMakeCallCtrl As Boolean, ByVal bMakeCallAlt As Boolean)
    Private Declare Sub SetDropFlags Lib "KeyboardHook.dll" (ByVal bDropFlag As Boolean, ByVal nDropKey As Integer, ByVal bDropCtrl As Boolean, ByVal bDropAlt As Boolean)
    Private Declare Sub SetFocusFlags Lib "KeyboardHook.dll" (ByVal bFocusFlag As Boolean, ByVal nFocusKey As Integer, ByVal bFocusCtrl As Boolean, ByVal bFocusAlt As Boolean)
    Private Const gcMod = "modKeyboard"

#Region " hooking code Win32 Api declarations "
    Private Delegate Function KeyboardHookDelegate(ByVal Code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    Private Declare Function SetWindowsHookEx Lib "user32" Alias "SetWindowsHookExA" (ByVal idHook As Integer, ByVal lpfn As KeyboardHookDelegate, ByVal hmod As Integer, ByVal dwThreadId As Integer) As Integer
    Private Declare Function UnhookWindowsHookEx Lib "user32" (ByVal hHook As Integer) As Integer
    Private Declare Function IsClipboardFormatAvailable Lib "user32" (ByVal hwnd As Integer) As Integer
#End Region

    'the pointer var for the win32 call UnhookWindowsHookEx
    Private hHook As Integer = 0
    ''' <summary>
    ''' Hook type id for a low-level keyboard hook, passed to SetWindowsHookEx.
    ''' </summary>
    Private Const WH_KEYBOARD_LL As Integer = 13
    ''' <summary>
    ''' Holds the delegate given to SetWindowsHookEx. It must stay referenced until
    ''' UnhookWindowsHookEx succeeds, or the hook could call into a collected delegate.
    ''' </summary>
    Private callback As KeyboardHookDelegate

#Region " callback declarations "

    ''' <summary>
    ''' These stay set while the hook is installed. They are cleared on a successful unhook, or for
    ''' one action when registering it throws.
    ''' </summary>
    Private answer As AnswerDelegate
    Private makecall As MakeCallDelegate
    Private drop As DropDelegate
    Private focus As FocusDelegate

    Private Delegate Sub AnswerDelegate() 'ANSWER 
    Private Delegate Sub MakeCallDelegate() 'MAKECALL 
    Private Delegate Sub DropDelegate() 'DROP 
    Private Delegate Sub FocusDelegate() 'FOCUS 

#End Region


    ''' <summary>
    ''' Selects which configuration entry GetHotKeyString reads and, through the Set procedures,
    ''' which DLL registration is made.
    ''' </summary>
    Private Enum HotKeyEnum
        ANSWER
        MAKECALL
        DROP
        FOCUS
    End Enum

#Region " Window management API declarations "
    Private Declare Function SetWindowPos Lib "User32" (ByVal hWnd As Integer, ByVal hwndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
#End Region

#Region " Window management API variables "
    Private Const HWND_NOTOPMOST As Short = -2
    Private Const HWND_TOPMOST As Short = -1
    ''' <summary>
    ''' With both flags SetWindowPos changes only the z-order, so the zero position and size
    ''' arguments are ignored.
    ''' </summary>
    Private Const SWP_NOSIZE As Short = &H1
    Private Const SWP_NOMOVE As Short = &H2
#End Region

#Region " callback functions "

    ''' <summary>
    ''' Called by the DLL for the answer hotkey. The static IsBusy flag drops any call that arrives
    ''' while a previous one is still running; it is reset after the Try, so an exception cannot
    ''' leave the action blocked.
    ''' </summary>
    Private Sub DoAnswer()
        Static IsBusy As Boolean
        If Not IsBusy Then
            IsBusy = True
            Try
                ' Only the action is recorded here. The work runs later from the main form's
                ' TimerHotKey, which this procedure starts, rather than inside the keyboard
                ' callback.
                With myApp.mainForm.recHotKeyParams
                    .eAction = frmMain.HotKeyActionEnum.HOTKEY_ANSWER
                End With
                ' DoFocus has its own busy flag, so calling it here is independent of this
                ' procedure's guard.
                DoFocus()
                myApp.mainForm.TimerHotKey.Start()
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            End Try
            IsBusy = False
        End If
    End Sub
    ''' <summary>
    ''' Make-call hotkey: copies the current selection in the foreground window and stores the
    ''' copied text as the number.
    ''' </summary>
    Private Sub DoMakeCall()
        Static IsBusy As Boolean
        If Not IsBusy Then
            IsBusy = True
            Try
                Dim aTel As String
                ' Clearing first ensures that any text found afterwards came from this Ctrl+C and
                ' not from an earlier copy. The user's previous clipboard content is lost.
                Clipboard.Clear()
                ' SendWait sends Ctrl+C to the active window and waits for it to be processed
                ' before the clipboard is read.
                SendKeys.SendWait("^c")
                ' When nothing in the checked format was copied, for example because no text was
                ' selected, the hotkey does nothing and the window is not brought forward.
                If IsClipboardFormatAvailable(WH_KEYBOARD_LL) > 0 Then
                    aTel = Clipboard.GetText
                    With myApp.mainForm.recHotKeyParams
                        .eAction = frmMain.HotKeyActionEnum.HOTKEY_MAKECALL
                        ' The text is stored exactly as copied; no trimming or validation happens
                        ' here.
                        .sNumber = aTel
                    End With
                    DoFocus()
                    myApp.mainForm.TimerHotKey.Start()
                End If
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            End Try
            IsBusy = False
        End If
    End Sub
    ''' <summary>
    ''' Drop hotkey, with the same guard and timer pattern as DoAnswer.
    ''' </summary>
    Private Sub DoDrop()
        Static IsBusy As Boolean
        If Not IsBusy Then
            IsBusy = True
            Try
                With myApp.mainForm.recHotKeyParams
                    .eAction = frmMain.HotKeyActionEnum.HOTKEY_DROP
                End With
                DoFocus()
                myApp.mainForm.TimerHotKey.Start()
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            End Try
            IsBusy = False
        End If
    End Sub
    ''' <summary>
    ''' Brings the main window forward. It is called by the other Do procedures before they start
    ''' the timer, and it is registered directly as the focus hotkey callback.
    ''' </summary>
    Private Sub DoFocus()
        Static IsBusy As Boolean
        If Not IsBusy Then
            IsBusy = True
            Try
                If Not myApp.Visible Then
                    myApp.Visible = True
                End If
                ' Setting Normal restores a minimized window and also un-maximizes a maximized
                ' one.
                myApp.mainForm.WindowState = FormWindowState.Normal
                ' Making the window topmost and then immediately not topmost raises it to the
                ' front without leaving it always on top.
                SetWindowPos(myApp.mainForm.Handle.ToInt32, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOSIZE Or SWP_NOMOVE)
                SetWindowPos(myApp.mainForm.Handle.ToInt32, HWND_NOTOPMOST, 0, 0, 0, 0, SWP_NOSIZE Or SWP_NOMOVE)
                myApp.mainForm.Activate()
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            End Try
            IsBusy = False
        End If
    End Sub

    ''' <summary>
    ''' Reads the stored hotkey text for one action. The defaults are F7, F8, F9 or F6 with
    ''' &lt;Strg&gt;, so the result needs GetGeneralString before parsing. Returns an empty string
    ''' if the read throws.
    ''' </summary>
    Private Function GetHotKeyString(ByVal HotKey As HotKeyEnum) As String
        Dim aRtn As String
        Try
            Select Case HotKey
                Case HotKeyEnum.ANSWER
                    aRtn = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyAnswer", "<Strg>+F7")
                Case HotKeyEnum.MAKECALL
                    aRtn = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyCall", "<Strg>+F8")
                Case HotKeyEnum.DROP
                    aRtn = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyDrop", "<Strg>+F9")
                Case HotKeyEnum.FOCUS
                    aRtn = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyFocus", "<Strg>+F6")
                Case Else
                    aRtn = ""
            End Select
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            aRtn = ""
        End Try
        Return aRtn
    End Function

    ''' <summary>
    ''' Maps F1 to F12 to the Windows virtual-key codes &amp;H70 to &amp;H7B. Any other text gives
    ''' 0, which GetHotKeyDetails treats as no key.
    ''' </summary>
    Private Function GetFCode(ByVal sKey As String) As Integer
        Select Case sKey
            Case "F1"
                Return &H70
            Case "F2"
                Return &H71
            Case "F3"
                Return &H72
            Case "F4"
                Return &H73
            Case "F5"
                Return &H74
            Case "F6"
                Return &H75
            Case "F7"
                Return &H76
            Case "F8"
                Return &H77
            Case "F9"
                Return &H78
            Case "F10"
                Return &H79
            Case "F11"
                Return &H7A
            Case "F12"
                Return &H7B
            Case Else
                Return 0
        End Select

    End Function
    ''' <summary>
    ''' Finds the function key by substring search from F12 down to F1. The descending order matters
    ''' because F1 is contained in F10, F11 and F12. For &lt;Ctrl&gt;+F11 the loop tests F12
    ''' (absent), then F11 (found), and returns &amp;H7A; an ascending search would stop at F1 and
    ''' return &amp;H70. With no F key the result stays 0, and a Nothing string throws inside the
    ''' Try and also yields 0.
    ''' </summary>
    Private Function GetKey(ByVal sHotKeyString As String) As Integer
        Dim aIndex As Integer
        Dim aRtn As Integer

        Try
            For aIndex = 12 To 1 Step -1
                If sHotKeyString.IndexOf("F" & aIndex) >= 0 Then
                    aRtn = GetFCode("F" & aIndex)
                    Exit For
                End If
            Next
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            aRtn = 0
        End Try
        Return aRtn
    End Function
    ''' <summary>
    ''' Detects Ctrl only by the token &lt;Ctrl&gt;, so callers must pass the string after
    ''' GetGeneralString; an unconverted &lt;Strg&gt; gives False.
    ''' </summary>
    Private Function GetCtrl(ByVal sHotKeyString As String) As Boolean
        Dim aRtn As Boolean

        Try
            If sHotKeyString.IndexOf("<Ctrl>") >= 0 Then aRtn = True
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            aRtn = False
        End Try
        Return aRtn
    End Function
    ''' <summary>
    ''' Same substring test for &lt;Alt&gt;, which GetGeneralString leaves unchanged.
    ''' </summary>
    Private Function GetAlt(ByVal sHotKeyString As String) As Boolean
        Dim aRtn As Boolean
        Try
            If sHotKeyString.IndexOf("<Alt>") >= 0 Then aRtn = True
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            aRtn = False
        End Try
        Return aRtn
    End Function
    ''' <summary>
    ''' Combines the parsers for one action. nKey, bCrtl and bAlt are written whenever the text is
    ''' not None, but bFlag is set and True returned only when a function key was found. A string
    ''' with modifiers but no F key returns False, and callers then skip registration.
    ''' </summary>
    Private Function GetHotKeyDetails(ByVal HotKey As HotKeyEnum, _
                                   ByRef bFlag As Boolean, _
                                   ByRef nKey As Integer, _
                                   ByRef bCrtl As Boolean, _
                                   ByRef bAlt As Boolean) As Boolean
        Dim sHotKeyString As String
        Try
            sHotKeyString = GetHotKeyString(HotKey)
            sHotKeyString = GetGeneralString(sHotKeyString)
            ' The comparison is exact, so only the whole string None (or Kein before conversion)
            ' disables the hotkey.
            If sHotKeyString <> "None" Then
                nKey = GetKey(sHotKeyString)
                bCrtl = GetCtrl(sHotKeyString)
                bAlt = GetAlt(sHotKeyString)
                If nKey > 0 Then
                    bFlag = True
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            Return False
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Registers the answer hotkey: sends the parsed key and modifiers to the DLL, then gives it a
    ''' fresh DoAnswer delegate kept in the answer field. When GetHotKeyDetails returns False,
    ''' nothing is sent to the DLL for this action.
    ''' </summary>
    Private Sub SetAnswer()
        Dim bFlag As Boolean, nKey As Integer, bCrtl As Boolean, bAlt As Boolean
        Try
            If GetHotKeyDetails(HotKeyEnum.ANSWER, bFlag, nKey, bCrtl, bAlt) Then
                SetAnswerFlags(bFlag, nKey, bCrtl, bAlt)
                answer = Nothing
                answer = New AnswerDelegate(AddressOf DoAnswer)
                SetCallBackAnswer(answer)
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            answer = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Same registration as SetAnswer, for the make-call action and DoMakeCall.
    ''' </summary>
    Private Sub SetMakeCall()
        Dim bFlag As Boolean, nKey As Integer, bCrtl As Boolean, bAlt As Boolean
        Try
            If GetHotKeyDetails(HotKeyEnum.MAKECALL, bFlag, nKey, bCrtl, bAlt) Then
                SetMakeCallFlags(bFlag, nKey, bCrtl, bAlt)
                makecall = Nothing
                makecall = New MakeCallDelegate(AddressOf DoMakeCall)
                SetCallBackMakeCall(makecall)
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            makecall = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Same registration as SetAnswer, for the drop action and DoDrop.
    ''' </summary>
    Private Sub SetDrop()
        Dim bFlag As Boolean, nKey As Integer, bCrtl As Boolean, bAlt As Boolean
        Try
            If GetHotKeyDetails(HotKeyEnum.DROP, bFlag, nKey, bCrtl, bAlt) Then
                SetDropFlags(bFlag, nKey, bCrtl, bAlt)
                drop = Nothing
                drop = New DropDelegate(AddressOf DoDrop)
                SetCallBackDrop(drop)
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            drop = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Same registration as SetAnswer, for the focus action, with DoFocus itself as the callback.
    ''' </summary>
    Private Sub SetFocus()
        Dim bFlag As Boolean, nKey As Integer, bCrtl As Boolean, bAlt As Boolean
        Try
            If GetHotKeyDetails(HotKeyEnum.FOCUS, bFlag, nKey, bCrtl, bAlt) Then
                SetFocusFlags(bFlag, nKey, bCrtl, bAlt)
                focus = Nothing
                focus = New FocusDelegate(AddressOf DoFocus)
                SetCallBackFocus(focus)
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            focus = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Builds the 49 hotkey choices in order: F1 to F12 alone, then with Ctrl, then with Alt, then
    ''' with Ctrl and Alt, then None. The Ctrl label and None come from language texts 75 and 76,
    ''' while &lt;Alt&gt; is fixed. GetGeneralString converts only &lt;Strg&gt; and Kein, so other
    ''' label texts are not turned back into &lt;Ctrl&gt; and None. Returns Nothing if building
    ''' fails.
    ''' </summary>
    Friend Function GetLocalKeyNamesCollection() As Collection
        Dim oRtn As Collection = Nothing
        Try
            oRtn = New Collection
            Dim lCnt As Integer
            Dim sCtrl As String = myApp.Lang.Text(75, "<Ctrl>")
            Dim sNone As String = myApp.Lang.Text(76, "None")
            For lCnt = 1 To 12
                oRtn.Add("F" & lCnt)
            Next
            For lCnt = 1 To 12
                oRtn.Add(sCtrl & "+F" & lCnt)
            Next
            For lCnt = 1 To 12
                oRtn.Add("<Alt>+F" & lCnt)
            Next
            For lCnt = 1 To 12
                oRtn.Add(sCtrl & "+<Alt>+F" & lCnt)
            Next
            oRtn.Add(sNone)
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            oRtn = Nothing
        End Try
        Return oRtn
    End Function
    ''' <summary>
    ''' Converts stored text to the tokens the parsers test for: &lt;Strg&gt;+&lt;Alt&gt;+F5 becomes
    ''' &lt;Ctrl&gt;+&lt;Alt&gt;+F5, and Kein becomes None. Both are plain substring replacements
    ''' across the whole string. On an exception the input is returned unchanged.
    ''' </summary>
    Private Function GetGeneralString(ByVal sLocalString As String) As String
        Dim sRtn As String
        Try
            sRtn = Replace(sLocalString, "<Strg>", "<Ctrl>")
            sRtn = Replace(sRtn, "Kein", "None")
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            sRtn = sLocalString
        End Try
        Return sRtn
    End Function
    ''' <summary>
    ''' The HotKeyUse setting must be exactly 1 (its default of 0 means off), and at least one of
    ''' the four hotkeys must differ from None after conversion. A hotkey that is not None but has
    ''' no F key still counts here, although GetHotKeyDetails rejects it later.
    ''' </summary>
    Private Function IsHotKey() As Boolean
        Dim sKey1 As String, sKey2 As String, sKey3 As String, sKey4 As String
        Dim sGKey1 As String, sGKey2 As String, sGKey3 As String, sGKey4 As String
        Try
            If myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyUse", "0") <> "1" Then
                Return False
            End If
            sKey1 = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyCall", "<Strg>+F8")
            sKey2 = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyDrop", "<Strg>+F9")
            sKey3 = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyAnswer", "<Strg>+F7")
            sKey4 = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyFocus", "<Strg>+F6")
            sGKey1 = GetGeneralString(sKey1)
            sGKey2 = GetGeneralString(sKey2)
            sGKey3 = GetGeneralString(sKey3)
            sGKey4 = GetGeneralString(sKey4)
            If sGKey1 = "None" And sGKey2 = "None" And sGKey3 = "None" And sGKey4 = "None" Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            Return False
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Installs or reinstalls the hook from the current settings. It unhooks first, so calling it
    ''' again after a settings change rebuilds the registration; if that unhook failed, hHook stays
    ''' nonzero and no new hook is installed.
    ''' </summary>
    Friend Sub HookKeyboard()
        ' The DLL is loaded from the application's own directory.
        Dim aLibFile As String = My.Application.Info.DirectoryPath + "\KeyboardHook.dll"
        Try
            UnHookKeyboard()
            If IsHotKey() Then
                If hHook.Equals(0) Then
                    'initialize our module handle to zero
                    g_hMod = 0
                    g_hMod = LoadLibrary(aLibFile)
                    If g_hMod <> 0 Then
                        'register the hotkeys and hook the keyboard
                        SetAnswer()
                        SetMakeCall()
                        SetDrop()
                        SetFocus()
                        ' The hotkey registrations above run before SetWindowsHookEx, so the DLL
                        ' already has its flags and callbacks when the first key event arrives.
                        callback = Nothing
                        callback = New KeyboardHookDelegate(AddressOf LowLevelKeyboardProc)
                        ' Thread id 0 with the DLL's module handle installs the hook for all
                        ' threads on the desktop. A zero return leaves hHook at 0, so a later
                        ' HookKeyboard call will try again.
                        hHook = SetWindowsHookEx(WH_KEYBOARD_LL, callback, g_hMod, 0)
                        'if the return of SetWindowsHookEx is zero- this is an error
                        If hHook.Equals(0) Then MsgBox("modKeyboard.Hook: SetWindowsHookEx Failed")
                    Else
                        'couldn't load our DLL- this is an error
                        MsgBox("modKeyboard.Hook: LoadLibrary Failed")
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Acts only when a hook is installed. On failure the handle, library and delegates are kept,
    ''' so the hook stays valid. On success the library is freed only after unhooking, so the hook
    ''' can no longer call into unloaded code, and the delegate references are dropped.
    ''' </summary>
    Friend Sub UnHookKeyboard()
        Try
            If Not hHook.Equals(0) Then
                If CBool(UnhookWindowsHookEx(hHook)).Equals(False) Then
                    MsgBox("modKeyboard.Hook: UnhookWindowsHookEx Failed")
                Else
                    hHook = 0
                    FreeLibrary(g_hMod)
                    callback = Nothing
                    answer = Nothing
                    makecall = Nothing
                    drop = Nothing
                    focus = Nothing
                End If
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

End Module
