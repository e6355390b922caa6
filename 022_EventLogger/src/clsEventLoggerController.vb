''' <summary>
''' Decides whether an event is logged, by the settings of the assembly it comes from: one
''' clsEventLoggerSettings per assembly name, reloaded when the reload timer changes the stamp.
''' </summary>
Friend Class clsEventLoggerController
    Friend sProcessAssembly_Name As String = String.Empty
    Private oSettingsReload As clsEventLoggerSettingsReload
    Private oSettingsDict As New clsEventLoggerSettingsDict

    Friend Sub New()
        Try
            sProcessAssembly_Name = Assembly_Name_Get(Assembly_Process_Get())
            ' Created first, so its stamp is set before any settings object loads.
            oSettingsReload = New clsEventLoggerSettingsReload
        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": " & ex.ToString)
        End Try
    End Sub

    Friend Function EventLog_ActiveIs(ByVal _oEvent As clsEventLog) As Boolean
        Try
            If Not oSettingsDict.Contains(_oEvent.Message_AssemblyName) Then
                oSettingsDict.Add(New clsEventLoggerSettings(_oEvent.Message_Assembly, _oEvent.Message_AssemblyName))
            End If
            Return oSettingsDict.Item(_oEvent.Message_AssemblyName).EventLog_ActiveIs(_oEvent)
        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": " & ex.ToString)
        End Try
        Return False
    End Function

    Friend Sub DestroyReloadChecker()
        If oSettingsReload IsNot Nothing Then oSettingsReload.Destroy()
    End Sub
End Class
