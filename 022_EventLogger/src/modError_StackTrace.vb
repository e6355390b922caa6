Imports System.Reflection
Imports System.Diagnostics

Public Module modError_StackTrace
    Public Function GetStackTraceIfAllowed() As String
        Dim sReturn As String = String.Empty

        Try
            ' Only the exact string "1" turns this on. Any other value, including "True", leaves
            ' the trace out.
            If GetRegValueHKCU_HKLM_ErrorAction("", "StackFunctionPrint", "0") = "1" Then
                sReturn = "FullStackTrace: " & System.Environment.NewLine & GetStackTrace()
            End If

        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": ErrorAction.AddStackTrace: CriticalError")
        End Try

        Return sReturn
    End Function

    ''' <summary>
    ''' Komplette Ausgabe des Stack-Trace
    ''' </summary>
    Public Function GetStackTrace() As String
        Dim sReturn As String = String.Empty

        Try
            ' Passing True captures file and line numbers where symbols are available.
            Dim oStackTrace As New StackTrace(True)
            sReturn = oStackTrace.ToString
            oStackTrace = Nothing

        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": ErrorAction.GetStackTrace: CriticalError")
        End Try

        Return sReturn
    End Function

    ''' <summary>
    ''' Ermittelt die Methode, die für eine bestimmte Stelle im Aufrufstapel verantwortlich ist. Option ist die relat
    ''' </summary>
    ''' <param name="_iRelativeCallStackLevel">Rel. Option: 0 bedeute die im aktuellen Modul erste gefunden Methode anzeigen.</param>
    ''' <remarks>Rückgabe kann auch Nothing sein!</remarks>
    Public Function GetCallingMethod(Optional ByVal _iRelativeCallStackLevel As Integer = 0) As System.Reflection.MethodBase
        Dim oReturn As System.Reflection.MethodBase = Nothing

        Try
            ' Wir wollen das StackFrame des Aufrufers erhaltne:
            '   "+2" weil: wir hier an der Stelle in der Funktion EventLog uns befinden. "+1" gibt uns die aktuelle Position! Wir wollen den Aufrufer, also "+2":
            Dim oStackTrace As New StackTrace()
            ' Frame 0 is this function and frame 1 is its caller, so +2 reaches the caller's
            ' caller. With level 0 from WriteDebugLog, that is WriteDebugLog's caller. A level
            ' beyond the stack depth gives no frame, and the function returns Nothing.
            Dim oStackFrame As StackFrame = oStackTrace.GetFrame(_iRelativeCallStackLevel + 2)
            oReturn = oStackFrame.GetMethod

        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": ErrorAction.GetParentMethod: CriticalError")
        End Try

        Return oReturn
    End Function

End Module
