' Reads, writes, deletes and tests string values under one registry root, in either the per-user
' or the machine-wide hive. Each method joins CTI_ClientReg with the caller's subkey through
' Path.Combine and passes the result to the shared GetRegValue, WriteRegValue, DelRegValue or
' RegValue_Exist helpers. Every method catches any exception and hands it to ErrorAction. Callers
' then get sDefault, False or simply nothing back instead of an exception. The root path is the
' only shared state, and the calls need no particular order.
Imports Microsoft.Win32
Imports System.IO

Public Module modRegistry_CTI_Client
  ''' <summary>
  ''' Unlike the other registry roots this is a public, writable field, so assigning it at runtime
  ''' redirects every method in this module.
  ''' </summary>
  Public CTI_ClientReg As String = "SOFTWARE\JALVAVIO\CTI_Client"

  ''' <summary>
  ''' An empty key makes Path.Combine return CTI_ClientReg unchanged, so the value is read directly
  ''' under the root.
  ''' </summary>
  Friend Function GetRegValueHKLM_CTI_Client(key As String, sName As String, Optional sDefault As String = "") As String
    'NOTE: if key does not contain a subfolder, use "" in call
    Dim sVal As String = sDefault
    Try
      sVal = GetRegValue(Registry.LocalMachine, Path.Combine(CTI_ClientReg, key), sName, sDefault)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
    Return sVal
  End Function

  Public Function GetRegValueHKCU_CTI_Client(key As String, sName As String, Optional sDefault As String = "") As String
    Dim sVal As String = sDefault
    Try
      sVal = GetRegValue(Registry.CurrentUser, Path.Combine(CTI_ClientReg, key), sName, sDefault)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
    Return sVal
  End Function

  ''' <summary>
  ''' A failed write reaches only ErrorAction; the caller cannot tell whether the value was stored.
  ''' </summary>
  Public Sub WriteRegValueHKCU_CTI_Client(key As String, sName As String, value As String)
    Try
      WriteRegValue(Registry.CurrentUser, Path.Combine(CTI_ClientReg, key), sName, value)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub

  Public Sub WriteRegValueHKLM_CTI_Client(key As String, sName As String, value As String)
    Try
      WriteRegValue(Registry.LocalMachine, Path.Combine(CTI_ClientReg, key), sName, value)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub

  ' replaces DeleteSetting()
  Friend Sub DelRegValueHKCU_CTI_Client(_strKey As String, _strName As String)
    Try
      DelRegValue(Registry.CurrentUser, Path.Combine(CTI_ClientReg, _strKey), _strName)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub

  ''' <summary>
  ''' False comes back both when RegValue_Exist reports False and when the check throws, and callers
  ''' cannot tell these apart.
  ''' </summary>
  Public Function ExistRegValueHKCU_CTI_Client(key As String, sName As String) As Boolean
    Dim bExist As Boolean = False
    Try
      bExist = RegValue_Exist(Registry.CurrentUser, Path.Combine(CTI_ClientReg, key), sName)
    Catch ex As System.Exception
      ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
    Return bExist
  End Function
End Module
