' Reads and writes string values under a fixed registry root in HKCU or HKLM. Each method joins
' the constant root with a caller-supplied subkey before calling the shared registry helpers.
' Exceptions are trapped and passed to ErrorAction, so getters fall back to sDefault and setters
' return silently.
Imports Microsoft.Win32
Imports System.IO

Friend Module modRegistry_SymeMex
  ''' <summary>
  ''' This root is a Const, so unlike the CTI client root it cannot be redirected at runtime.
  ''' </summary>
  Friend Const SymeMexReg As String = "SOFTWARE\JALVAVIO\SymeMex"


  Friend Function GetRegValueHKLM_SymeMex(key As String, sName As String, Optional sDefault As String = "") As String
    'NOTE: if key does not contain a subfolder, use "" in call
    Dim sVal As String = sDefault
    Try
      ' A key starting with "\" counts as rooted for Path.Combine and drops SymeMexReg from the
      ' path.
      sVal = GetRegValue(Registry.LocalMachine, Path.Combine(SymeMexReg, key), sName, sDefault)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
    Return sVal
  End Function

  ''' <summary>
  ''' This reads only the per-user hive and has no HKLM fallback, unlike the combined TeliBar
  ''' getter.
  ''' </summary>
  Friend Function GetRegValueHKCU_SymeMex(key As String, sName As String, Optional sDefault As String = "") As String
    Dim sVal As String = sDefault
    Try
      sVal = GetRegValue(Registry.CurrentUser, Path.Combine(SymeMexReg, key), sName, sDefault)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
    Return sVal
  End Function

  Friend Sub WriteRegValueHKCU_SymeMex(key As String, sName As String, value As String)
    Try
      WriteRegValue(Registry.CurrentUser, Path.Combine(SymeMexReg, key), sName, value)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub

  ''' <summary>
  ''' Writing below HKLM\SOFTWARE normally needs administrative rights on Windows, and a refused
  ''' write surfaces only through ErrorAction.
  ''' </summary>
  Friend Sub WriteRegValueHKLM_SymeMex(key As String, sName As String, value As String)
    Try
      WriteRegValue(Registry.LocalMachine, Path.Combine(SymeMexReg, key), sName, value)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub
End Module
