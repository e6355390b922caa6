Imports System.Reflection

''' <summary>
''' Creates clsEventLog objects, either for a calling method (module, function and assembly from the
''' method, prefix from the type) or from plain texts.
''' </summary>
Friend Class clsEventLogFactory

    ''' <summary>
    ''' Builds the plain event first, with the type's name as its prefix (Error gives "Error"). It
    ''' then fills in the assembly and method details, so a failure in that second step still
    ''' returns the plain event.
    ''' </summary>
    Friend Shared Function EventLog(ByVal _nType As EventLogType, ByVal _nGroup As EventLogGroup, ByVal _oMethod As MethodBase, ByVal _sInfoText As String, ByVal _sExtendedText As String) As clsEventLog
        Dim oEvent As clsEventLog = EventLog(_nType, _nGroup, _sInfoText, _sExtendedText, "", "", _nType.ToString)
        Try
            ' Without a method the event belongs to the process assembly.
            oEvent.Message_Assembly = Assembly_FromMethod_Get(_oMethod)
            ' Message_AssemblyName is the key the controller uses to find per-assembly settings,
            ' so it is filled from the process assembly whenever the method yields no assembly.
            If oEvent.Message_Assembly Is Nothing Then oEvent.Message_Assembly = Assembly_Process_Get()
            oEvent.Message_AssemblyName = Assembly_Name_Get(oEvent.Message_Assembly)
            If _oMethod IsNot Nothing Then
                oEvent.Message_Method_Short = _oMethod.Name
                ' MethodBase.ToString gives the full signature text for the log line.
                ' Message_Method_Short keeps only the bare name.
                oEvent.FunctionName = _oMethod.ToString
                ' A method can have no declaring type, and then ModuleName stays the empty string
                ' set by the plain factory.
                If _oMethod.DeclaringType IsNot Nothing Then oEvent.ModuleName = _oMethod.DeclaringType.FullName
            End If
        Catch ex As Exception
            ' Failures go only to the debugger output, so a broken lookup does not reach the
            ' caller.
            OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & ex.ToString)
        End Try
        Return oEvent
    End Function

    ''' <summary>
    ''' A Default group leaves MessageGroup empty, and any other group stores the enum member's
    ''' name. The function text serves as both the full and the short method name.
    ''' </summary>
    Friend Shared Function EventLog(ByVal _nType As EventLogType, ByVal _nGroup As EventLogGroup, ByVal _sInfoText As String, Optional ByVal _sExtendedText As String = "", Optional ByVal _sFunction As String = "", Optional ByVal _sModule As String = "", Optional ByVal _sPrefix As String = "") As clsEventLog
        Dim oEvent As New clsEventLog
        oEvent.MessageType = _nType
        If _nGroup <> EventLogGroup.Default Then oEvent.MessageGroup = _nGroup.ToString
        oEvent.InfoText = _sInfoText
        oEvent.ExtendedText = _sExtendedText
        oEvent.FunctionName = _sFunction
        oEvent.Message_Method_Short = _sFunction
        oEvent.ModuleName = _sModule
        oEvent.Prefix = _sPrefix
        Return oEvent
    End Function

End Class
