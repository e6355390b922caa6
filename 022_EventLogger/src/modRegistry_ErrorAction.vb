Imports Microsoft.Win32
Imports System.IO
Imports System.Reflection

''' <summary>
''' Values under SOFTWARE\JALVAVIO\ErrorAction (StackFunctionPrint, RegSettingsReloadInterval_s).
''' 101 braraVio.Phone holds its own copy of this module.
''' </summary>
Friend Module modRegistry_ErrorAction
    ''' <summary>
    ''' Path.Combine appends the subkey with a backslash, so key "Sub" is read from
    ''' SOFTWARE\JALVAVIO\ErrorAction\Sub in either hive.
    ''' </summary>
    Friend Const ErrorActionReg As String = "SOFTWARE\JALVAVIO\ErrorAction"

    Friend Function GetRegValueHKLM_ErrorAction(ByVal key As String, ByVal sName As String, Optional ByVal sDefault As String = "") As String
        ' The result is set to sDefault before the read, so an exception still returns the default
        ' after ErrorAction has been called.
        GetRegValueHKLM_ErrorAction = sDefault
        Try
            GetRegValueHKLM_ErrorAction = GetRegValue(Registry.LocalMachine, Path.Combine(ErrorActionReg, key), sName, sDefault)
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
        End Try
    End Function

    Friend Function GetRegValueHKCU_ErrorAction(ByVal key As String, ByVal sName As String, Optional ByVal sDefault As String = "") As String
        ' This works like the HKLM reader, but against the current user's hive.
        GetRegValueHKCU_ErrorAction = sDefault
        Try
            GetRegValueHKCU_ErrorAction = GetRegValue(Registry.CurrentUser, Path.Combine(ErrorActionReg, key), sName, sDefault)
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' HKLM wins; HKCU is read when HKLM gives the default.
    ''' </summary>
    Friend Function GetRegValueHKCU_HKLM_ErrorAction(ByVal key As String, ByVal sName As String, Optional ByVal sDefault As String = "") As String
        GetRegValueHKCU_HKLM_ErrorAction = GetRegValueHKLM_ErrorAction(key, sName, sDefault)
        ' A stored HKLM value equal to sDefault cannot be told apart from a missing one, so HKCU
        ' is read in that case too. With sDefault "0" and HKLM holding "0", an HKCU value of "1"
        ' wins.
        If GetRegValueHKCU_HKLM_ErrorAction = sDefault Then
            GetRegValueHKCU_HKLM_ErrorAction = GetRegValueHKCU_ErrorAction(key, sName, sDefault)
        End If
    End Function
End Module
