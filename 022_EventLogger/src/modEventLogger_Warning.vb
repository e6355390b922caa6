' Writes Warning events through the shared EventLog sink, so the controller filter and the
' callback apply. One overload joins a ParamArray into the info text; the other takes fixed texts
' and an optional group. No dialog or debug-form output is produced here.
Imports System.Reflection

Public Module modEventLogger_Warning
    Public Sub EventLogger_Warning_Write(ByVal _oMethod As Reflection.MethodBase, ByVal _nGroup As EventLogGroup, ByVal ParamArray _sParams() As String)

        Try
            ' The joined parameters, each followed by a space, form the info text; the extended
            ' text is empty.
            Dim oNewEvent As clsEventLog = clsEventLogFactory.EventLog _
                (EventLogType.Warning, _nGroup, _oMethod, EventLogParamArray_ToSingleParams(_sParams), "")

            EventLog(oNewEvent)

        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ":" & csErrMsg02 & "(EventLogger_Always_Write): " & csErrMsg01 & ".")
        End Try

    End Sub

    Public Sub EventLogger_Warning_Write(ByVal _oMethod As Reflection.MethodBase, ByVal _sExtendedText As String, _
                                         Optional ByVal _sInfoText1 As String = "", Optional ByVal _sInfoText2 As String = "", _
                                         Optional ByVal _nGroup As EventLogGroup = EventLogGroup.Default)

        Try
            ' The info texts are joined with a space, so two omitted texts give " ".
            Dim oNewEvent As clsEventLog = clsEventLogFactory.EventLog _
                (EventLogType.Warning, _nGroup, _oMethod, _sInfoText1 & " " & _sInfoText2, _sExtendedText)

            EventLog(oNewEvent)

        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ":" & csErrMsg02 & "(EventLogger_Warning_Write): " & csErrMsg01 & ".")
        End Try

    End Sub

End Module
