Imports Microsoft.Win32
Imports System.IO

''' <summary>
''' Logging switches and filters under an assembly's Logging key (see clsEventLoggerSettings).
''' </summary>
Friend Module modRegistry_EventLogger
    ''' <summary>
    ''' HKLM wins; HKCU is read when HKLM gives the default.
    ''' </summary>
    Friend Function GetRegValueHKCU_HKLM_EventLog(ByVal _sRootPath As String, ByVal key As String, ByVal sName As String, Optional ByVal sDefault As String = "") As String
        Dim sKey As String = Path.Combine(_sRootPath, key)
        GetRegValueHKCU_HKLM_EventLog = GetRegValue(Registry.LocalMachine, sKey, sName, sDefault)
        If GetRegValueHKCU_HKLM_EventLog = sDefault Then
            GetRegValueHKCU_HKLM_EventLog = GetRegValue(Registry.CurrentUser, sKey, sName, sDefault)
        End If
    End Function
End Module
