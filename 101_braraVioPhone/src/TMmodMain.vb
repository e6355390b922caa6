' Holds the process-wide settings and shared objects used across the phone code. These include the
' engine, the registry key root, the call-handling options and the path helper instance. The
' module also provides small helpers for paths, error messages and timed waits.
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Text.StringBuilder
Imports Microsoft.Win32
Friend Module TMmodMain

    '   System-Toolbox
    '
    '            Hauptmodul
    '
    '   Erstellt:   07.10.1999

    Private Const mcModuleName As String = "modMain"
    Friend gAutoAnswer As Boolean
    Friend gAutoDrop As Boolean
    Friend gExternalPrefix As String
    Friend gFilterOutgoing As String
    Friend gFilterPrefix As String
    Friend gPrefixIfMore As Integer
    Friend gAddIncoming As String
    Friend gEngine As TMclsEngine
    Friend gnInstances As Integer
    Friend gRegKey As String

    'TMClient-Variablen
    Friend gTMFunctions As New TMclsSymeMexFunctions

    'TAPI
    Friend TAPIText As SolsaNor.TAPIText
    Friend g_serviceTM As Boolean

    'TMTrius Atendro
    Friend gHoldMakeCallDelay As Integer
    Friend gHoldMakeCallDelayNoDoEvents As Boolean

    ' constants used to load ListView columns position
    ' as defined in the various list views of the application
    Friend Const mcAllowColWidth1 As Short = 2535
    Friend Const mcAllowColWidth2 As Short = 5040

   
    ''' <summary>
    ''' Appends a backslash only when it is missing, so callers can concatenate folder names; an
    ''' empty path becomes '\'.
    ''' </summary>
    Friend Function FinishPath(ByRef Path As String) As String

        If Microsoft.VisualBasic.Right(Path, 1) <> "\" Then
            FinishPath = Path & "\"
        Else
            FinishPath = Path
        End If

    End Function

    ''' <summary>
    ''' Param 0 offers Abort, Retry and Ignore, while 1 offers only OK. Returns 0 for Retry and 1
    ''' for Ignore; Abort and OK leave the default 0. The message text comes from the global Err
    ''' object.
    ''' </summary>
    Friend Function RuntimeError(ByRef Fehler As ErrObject, ByRef Quelle As String, Optional ByRef Param As Integer = 0) As Short

        Dim bButtons As Short
        Dim nResponse As Short

        Select Case Param

            Case 0
                bButtons = MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Critical

            Case 1
                bButtons = MsgBoxStyle.OkOnly + MsgBoxStyle.Critical

        End Select

        nResponse = MsgBox(CStr(Err.Number) & " " & Err.Description, bButtons, Quelle)

        Select Case nResponse

            Case MsgBoxResult.Retry
                RuntimeError = 0

            Case MsgBoxResult.Ignore
                RuntimeError = 1

            Case MsgBoxResult.Abort

        End Select

    End Function

    ''' <summary>
    ''' Busy-waits sec seconds using Timer, which counts seconds since midnight. When bdoEvents is
    ''' True it pumps window messages on each pass so the UI keeps responding. Any error ends the
    ''' wait silently.
    ''' </summary>
    Friend Sub Wait(ByRef sec As Single, Optional ByRef bdoEvents As Boolean = True)

        On Error GoTo Wait_E

        Dim start As Double

        start = DateAndTime.Timer

        Do Until DateAndTime.Timer - start >= sec
            ' Timer restarts at midnight, so start is moved back one day. For example, start
            ' 86399.5 and Timer 0.3 give a start of -0.5 and an elapsed time of 0.8 seconds.
            If DateAndTime.Timer < start Then start -= 86400
            If bdoEvents = True Then System.Windows.Forms.Application.DoEvents()
        Loop
        Exit Sub

Wait_E:
    End Sub

End Module
