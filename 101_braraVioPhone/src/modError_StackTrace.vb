' Produces stack information for error messages. GetStackTraceIfAllowed adds a full trace only
' when the StackFunctionPrint registry value reads "1", checked in HKLM first and then in HKCU.
' Each function reports its own failure through OutputDebugString and returns its empty default.
Option Strict On

Imports System.IO
Imports System.Reflection

Public Module modError_StackTrace
    'Get and Add extended Stack Information (Function calling path and return value) 
    'to the Error mesage.
    '
    Friend Function GetStackTraceIfAllowed() As String
        GetStackTraceIfAllowed = String.Empty
        Try
            ' Any value other than exactly "1" leaves the result empty, including a missing value,
            ' which falls back to "0".
            If GetRegValueHKCU_HKLM_ErrorAction("", "StackFunctionPrint", "0") = "1" Then
                GetStackTraceIfAllowed = "FullStackTrace: " & Environment.NewLine & GetStackTrace()
            End If
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": ErrorAction.AddStackTrace: CriticalError")
        End Try
    End Function
    Public Function GetStackTrace() As String
        GetStackTrace = String.Empty
        Try
            GetStackTrace = New StackTrace(True).ToString
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": ErrorAction.GetStackTrace: CriticalError")
        End Try
    End Function
    Public Function GetCallingMethod(Optional ByVal _iRelativeCallStackLevel As Integer = 0) As MethodBase
        GetCallingMethod = Nothing
        Try
            ' Frame 0 is this function and frame 1 is its caller, so level 0 returns the caller's
            ' caller and level 1 goes one frame higher.
            GetCallingMethod = New StackTrace().GetFrame(_iRelativeCallStackLevel + 2).GetMethod
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": ErrorAction.GetParentMethod: CriticalError")
        End Try
    End Function
End Module
