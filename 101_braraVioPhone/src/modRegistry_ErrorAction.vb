Option Strict On

Imports Microsoft.Win32
Imports System.IO
Imports System.Reflection

Public Module modRegistry_ErrorAction
    ''' <summary>
    ''' Base key; the key argument is appended to it, and an empty key reads this key itself.
    ''' </summary>
    Friend Const ErrorActionReg As String = "SOFTWARE\JALVAVIO\ErrorAction"
    ' <summary>
    ' Get registry value from Key in LocalMachine section.
    ' Key is relative path
    ' </summary>
    ' <param name="key">Relative path. It will be added to the 
    ' ErrorActionReg const. It can be empty.</param>
    ' <param name="sName">Name of the value</param>
    ' <param name="sDefault">Default value. Only this value if this function will return
    ' if no value stored in system register</param>
    ' <returns>Value ot the registry</returns>
    Friend Function GetRegValueHKLM_ErrorAction(ByVal key As String, ByVal sName As String, Optional ByVal sDefault As String = "") As String
        ' On any failure the default is returned and the error goes through ErrorAction.
        GetRegValueHKLM_ErrorAction = sDefault
        Try
            GetRegValueHKLM_ErrorAction = GetRegValue(Registry.LocalMachine, Path.Combine(ErrorActionReg, key), sName, sDefault)
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
        End Try
    End Function
    ' <summary>
    ' Get registry value from Key in CurrentUser section.
    ' Key is relative path
    ' </summary>
    ' <param name="key">Relative path. It will be added to the 
    ' ErrorActionReg const. It can be empty.</param>
    ' <param name="sName">Name of the value</param>
    ' <param name="sDefault">Default value. Only this value if this function will return
    ' if no value stored in system register</param>
    ' <returns>Value ot the registry</returns>
    Friend Function GetRegValueHKCU_ErrorAction(ByVal key As String, ByVal sName As String, Optional ByVal sDefault As String = "") As String
        GetRegValueHKCU_ErrorAction = sDefault
        Try
            GetRegValueHKCU_ErrorAction = GetRegValue(Registry.CurrentUser, Path.Combine(ErrorActionReg, key), sName, sDefault)
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
        End Try
    End Function
    ''' <summary>
    '''   Try reading a registry value from HKLM and if non defined there, then read from HKCU.
    ''' </summary>
    ''' <param name="key">Relative key path, added to the ErrorActionReg const.</param>
    ''' <param name="sName">Registry value name.</param>
    ''' <param name="sDefault">Optional The registry value or default value if value or key do not exist.</param>
    ''' <returns>The registry value</returns>
    Friend Function GetRegValueHKCU_HKLM_ErrorAction(ByVal key As String, ByVal sName As String, Optional ByVal sDefault As String = "") As String
        GetRegValueHKCU_HKLM_ErrorAction = sDefault
        Try
            GetRegValueHKCU_HKLM_ErrorAction = GetRegValueHKLM_ErrorAction(key, sName, sDefault)
            ' HKLM wins. HKCU is read only when the HKLM result equals the default, so an HKLM
            ' value explicitly set to the default string also falls through. With "0" in HKLM and
            ' "1" in HKCU, default "0" gives "1".
            If GetRegValueHKCU_HKLM_ErrorAction = sDefault Then
                GetRegValueHKCU_HKLM_ErrorAction = GetRegValueHKCU_ErrorAction(key, sName, sDefault)
            End If
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
        End Try
    End Function
End Module
