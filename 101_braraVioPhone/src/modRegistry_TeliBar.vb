' Wraps the shared registry helpers for one fixed root, reading and writing in HKCU or HKLM,
' deleting and testing values in HKCU only. Every path is built by Path.Combine from TeliBarReg
' and a caller-supplied subkey. The combined getter layers the two single-hive getters:
' machine-wide first, then per-user. Exceptions in every method go to ErrorAction, leaving
' sDefault, False or no effect.
Imports Microsoft.Win32
Imports System.IO

Friend Module modRegistry_TeliBar
  Friend Const TeliBarReg As String = "SOFTWARE\JALVAVIO\TeliBar"

  Friend Function GetRegValueHKLM_TeliBar(key As String, sName As String, Optional sDefault As String = "") As String
    'NOTE: if key does not contain a subfolder, use "" in call
    Dim sVal As String = sDefault
    Try
      sVal = GetRegValue(Registry.LocalMachine, Path.Combine(TeliBarReg, key), sName, sDefault)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
    Return sVal
  End Function

  Friend Function GetRegValueHKCU_TeliBar(key As String, sName As String, Optional sDefault As String = "") As String
    Dim sVal As String = sDefault
    Try
      sVal = GetRegValue(Registry.CurrentUser, Path.Combine(TeliBarReg, key), sName, sDefault)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
    Return sVal
  End Function

  Friend Sub WriteRegValueHKCU_TeliBar(key As String, sName As String, value As String)
    Try
      WriteRegValue(Registry.CurrentUser, Path.Combine(TeliBarReg, key), sName, value)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub

  Friend Sub WriteRegValueHKLM_TeliBar(key As String, sName As String, value As String)
    Try
      WriteRegValue(Registry.LocalMachine, Path.Combine(TeliBarReg, key), sName, value)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub

  ''' <summary>
  ''' The result comes from HKLM unless that lookup yields exactly sDefault, in which case the HKCU
  ''' lookup decides.
  ''' </summary>
  Friend Function GetRegValueHKCU_HKLM_TeliBar(key As String, sName As String, Optional sDefault As String = "") As String
    Dim sVal As String = sDefault
    Try
      sVal = GetRegValueHKLM_TeliBar(key, sName, sDefault)
      ' A stored value equal to sDefault cannot be told apart from a missing one. For example,
      ' with sDefault "0", HKLM returning "0" and HKCU returning "1", the result is "1".
      If (sVal = sDefault) Then sVal = GetRegValueHKCU_TeliBar(key, sName, sDefault)             'check if key only exists in HKCU, e.g. for Ringtones in TeliBarRingtone 
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
    Return sVal
  End Function

  ' replaces DeleteSetting()
  Friend Sub DelRegValueHKCU_TeliBar(_strKey As String, _strName As String)
    Try
      DelRegValue(Registry.CurrentUser, Path.Combine(TeliBarReg, _strKey), _strName)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub

  ''' <summary>
  ''' Only HKCU is tested, so a value present just under HKLM yields False.
  ''' </summary>
  Friend Function ExistRegValueHKCU_TeliBar(key As String, sName As String) As Boolean
    Dim bExist As Boolean = False
    Try
      bExist = RegValue_Exist(Registry.CurrentUser, Path.Combine(TeliBarReg, key), sName)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
    Return bExist
  End Function
End Module
