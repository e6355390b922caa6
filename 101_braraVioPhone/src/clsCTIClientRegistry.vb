' Polls a registry value under HKCU every 300 ms and raises each non-empty text it finds there as
' the RegistryChanged event. After raising it, the code blanks the value so the same text is not
' raised again on the next tick. Init borrows the timer from the main form and must run before any
' polling happens, and UnInit stops the timer and drops the reference. Outgoing text goes the
' other way through WriteRegistry into a separate CallCommand value. Each read or write opens and
' closes the key under the same path, and errors are reported through modError and swallowed.
Imports System
Imports Microsoft.Win32
Imports System.Windows.Forms

<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Friend Class clsCTIClientRegistry

    Private Const gcMod As String = "clsCTIClientRegistry"

    Friend Event RegistryChanged(ByVal sValue As String)

    Private sRegPath As String = "SOFTWARE\ROMICO\CTI_Client"
    Private sRegValueNameMessage As String = "CallMessage"
    Private sRegValueNameCommand As String = "CallCommand"

    ''' <summary>
    ''' The timer belongs to the main form and this class only holds a reference, so UnInit stops it
    ''' but does not dispose it.
    ''' </summary>
    WithEvents oTimer As Timer
    Public Sub Init()
        Try
            oTimer = braraVio.Phone.modMain.myApp.mainForm.timReg
            ' A 300 ms interval bounds how long text written to CallMessage can wait before it is
            ' raised.
            oTimer.Interval = 300
            oTimer.Start()
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Public Sub UnInit()
        Try
            If oTimer Is Nothing = False Then
                oTimer.Stop()
                oTimer = Nothing
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub oTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles oTimer.Tick
        Try
            Dim sTmpRegistryRead As String = ReadRegistry()
            ' An empty result covers an empty value, a missing value and a missing key alike,
            ' because ReadRegistry returns "" in each of these cases.
            If sTmpRegistryRead <> "" Then
                modError.WriteDebugLog(gcMod & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ".sTmpRegistryRead=" & sTmpRegistryRead)
                ' The value is cleared only after the event handlers return, so text written to
                ' CallMessage between the read and the clear is overwritten and never raised.
                RaiseEvent RegistryChanged(sTmpRegistryRead)
                ClearRegistry()
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes go to CallCommand, not CallMessage, so the poller never picks up this class's own
    ''' output.
    ''' </summary>
    Friend Sub WriteRegistry(ByVal sValue As String)
        Try
            RegistrySave(sRegValueNameCommand, sValue)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Friend Sub ClearRegistry()
        Try
            RegistrySave(sRegValueNameMessage, "")
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Friend Function ReadRegistry() As String
        Dim sResult As String = ""
        Dim sTmpValue As String = ""
        Try
            If RegistryGet(sRegValueNameMessage, sTmpValue) = True Then
                sResult = sTmpValue
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            sResult = ""
        End Try
        Return sResult
    End Function

    Private Function RegistrySave(ByVal sRegValueName As String, ByVal sValue As String) As Boolean
        Dim bResult As Boolean
        Try
            ' Opening the key for writing and creating it when missing lets the first write
            ' succeed even if the key does not exist yet.
            Dim oRKey As RegistryKey = Registry.CurrentUser.OpenSubKey(sRegPath, True)
            If oRKey Is Nothing Then
                oRKey = Registry.CurrentUser.CreateSubKey(sRegPath)
            End If
            If Not oRKey Is Nothing Then
                oRKey.SetValue(sRegValueName, sValue, RegistryValueKind.String)
                bResult = True
            End If
            If Not oRKey Is Nothing Then
                oRKey.Close()
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            bResult = False
        End Try
        Return bResult
    End Function

    Private Function RegistryGet(ByVal sRegValueName As String, ByRef sValue As String) As Boolean
        Dim bResult As Boolean
        Try
            Dim oRKey As RegistryKey = Registry.CurrentUser.OpenSubKey(sRegPath, False)
            If Not oRKey Is Nothing Then
                ' The result is True whenever the key exists, even if the value is absent; in that
                ' case CStr(Nothing) yields "", so callers get an empty string rather than
                ' Nothing.
                sValue = CStr(oRKey.GetValue(sRegValueName))
                bResult = True
            End If
            If Not oRKey Is Nothing Then
                oRKey.Close()
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            bResult = False
        End Try
        Return bResult
    End Function

End Class
