' Shared sink for all event writers. The module constructor runs modEventLoggerDestructor.Init,
' creates the controller and writes the log-file header once, before any member is first used.
' EventLog asks the controller whether an event is active; if so it writes the event to the
' current log file and then forwards it to the optional callback unless the event disables
' callbacks. Destroy stops the controller's reload checker.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Reflection

Public Module modEventLogger

    ''' <summary>
    ''' Aktueller Anwendungsbereich in der Anwendung
    ''' </summary>
    ''' <remarks>
    ''' Ist wichtig um die Logs zuordnen zu können.
    ''' </remarks>
    Friend FileName_Suffix As String = String.Empty

    ''' <summary>
    ''' Stays Nothing if the module constructor failed. EventLog then throws on the first call, and
    ''' its catch reduces that to debug output.
    ''' </summary>
    Private oController As clsEventLoggerController = Nothing
    ''' <summary>
    ''' Nothing means events are only written to file and not forwarded.
    ''' </summary>
    Private oCallback As Action(Of clsEventLog) = Nothing

    ''' <summary>
    ''' Write-only; assigning Nothing switches forwarding off. The callback runs synchronously on
    ''' the logging thread after the file write, and its exceptions are swallowed by EventLog's
    ''' catch.
    ''' </summary>
    Public WriteOnly Property EventCallback As Action(Of clsEventLog)
        Set(value As Action(Of clsEventLog))
            Try
                oCallback = value
            Catch ex As Exception
                OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & ex.ToString)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string while no controller exists.
    ''' </summary>
    Friend ReadOnly Property ProcessAssemblyName As String
        Get
            Dim sReturn As String = String.Empty
            Try
                If oController IsNot Nothing Then
                    sReturn = oController.sProcessAssembly_Name
                End If
            Catch ex As Exception
                OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & ex.ToString)
            End Try
            Return sReturn
        End Get
    End Property

#Region "New Settings"

    ''' <summary>
    ''' A module's Sub New is its shared constructor, so these steps run once, before the first
    ''' access to any member of the module.
    ''' </summary>
    Sub New()
        Try
            modEventLoggerDestructor.Init()

            oController = New clsEventLoggerController
            EventLogger_Always_Write_AppStart_Once()

        Catch ex As Exception
            OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & ex.ToString)
        End Try
    End Sub

    Friend Sub EventLog(ByVal _oEvent As clsEventLog)
        Try
            ' The controller filters here; inactive events produce neither a file line nor a
            ' callback.
            If oController.EventLog_ActiveIs(_oEvent) Then
                EventLog_ToFile(_oEvent)

                If oCallback IsNot Nothing AndAlso _oEvent.CallbackDisabled = False Then
                    oCallback.Invoke(_oEvent)
                End If
            End If
        Catch ex As Exception
            OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & ex.ToString)
        End Try
    End Sub

    Private Sub EventLog_ToFile(_oEvent As clsEventLog)
        Dim sFileLogCurrent As String = String.Empty
        Dim sMessage As String = String.Empty
        Try
            sFileLogCurrent = LogFile_Current_FullPath
            sMessage = _oEvent.ToString

            ' Error events are mirrored to the debug output as well as written to the file.
            If _oEvent.MessageType = EventLogType.Error Then
                modError.OutputDebugString(sMessage)
            End If

            File_PrintToLog(sMessage, sFileLogCurrent)

        Catch ex As Exception
            OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Appends a space after every element, so ("a", "b") gives "a b ". Nothing or an empty array
    ''' gives "", and a Nothing element adds only a space.
    ''' </summary>
    Friend Function EventLogParamArray_ToSingleParams(ByVal ParamArray _sParams() As String) As String
        Dim sReturn As String = String.Empty
        Try
            'Params-Array in String Umwandeln
            If _sParams IsNot Nothing AndAlso _sParams.Length > 0 Then
                For Each value As String In _sParams
                    sReturn = sReturn & value & " "
                Next
            End If
        Catch ex As Exception
            OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & ex.ToString)
        End Try
        Return sReturn
    End Function

    ''' <summary>
    ''' Safe to call when the controller was never created; the controller stays assigned
    ''' afterwards.
    ''' </summary>
    Friend Sub Destroy()
        Try
            If oController IsNot Nothing Then
                oController.DestroyReloadChecker()
            End If

        Catch ex As Exception
            OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & ex.ToString)
        End Try
    End Sub

#End Region

End Module
