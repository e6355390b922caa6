' Writes events of type Always through the shared EventLog sink. One form joins a ParamArray into
' the info text; the other takes fixed texts plus an optional group. The log-file header is added
' at most once per process; the controller filter in EventLog still applies to Always events.
Imports System.Reflection

Public Module modEventLogger_Always

    ''' <summary>
    ''' Informationen die immer in die Logdatei geschrieben werden.
    ''' </summary>
    ''' <remarks>
    ''' Typischerweise die Sollsituation protokollieren.
    ''' </remarks>
    Public Sub EventLogger_Always_Write(ByVal _oMethod As Reflection.MethodBase, ByVal _nGroup As EventLogGroup, ByVal ParamArray _sParams() As String)
        Try

            ' The joined parameters become the info text and the extended text stays empty.
            Dim oNewEvent As clsEventLog = clsEventLogFactory.EventLog _
                (EventLogType.Always, _nGroup, _oMethod, EventLogParamArray_ToSingleParams(_sParams), "")

            EventLog(oNewEvent)

        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ":" & csErrMsg02 & "(EventLogger_Always_Write): " & csErrMsg01 & ".")
        End Try
    End Sub

    Public Sub EventLogger_Always_Write(ByVal _oMethod As Reflection.MethodBase, ByVal _sExtendedText As String, _
                                        Optional ByVal _sInfoText1 As String = "", Optional ByVal _sInfoText2 As String = "", _
                                        Optional ByVal _nGroup As EventLogGroup = EventLogGroup.Default)
        Try
            ' The info texts are joined with a space, so two empty texts give " ".
            Dim oNewEvent As clsEventLog = clsEventLogFactory.EventLog _
                (EventLogType.Always, _nGroup, _oMethod, _sInfoText1 & " " & _sInfoText2, _sExtendedText)

            EventLog(oNewEvent)

        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ":" & csErrMsg02 & "(EventLogger_Always_Write): " & csErrMsg01 & ".")
        End Try
    End Sub

    Public Sub EventLogger_Always_Write_AppStart_Once()
        ' A Static local keeps its value across calls. The flag is set before the header write, so
        ' a failed write is not retried.
        Static bAppStartLoggedOnce As Boolean = False
        Try
            If bAppStartLoggedOnce = True Then
                Exit Sub
            Else
                bAppStartLoggedOnce = True
                File_HeaderLineAdd(LogFile_Current_FullPath)
            End If

        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ":" & csErrMsg02 & "(EventLogger_Always_Write): " & csErrMsg01 & ".")
        End Try
    End Sub

End Module
