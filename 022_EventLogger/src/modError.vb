' Central error reporting. ErrorAction builds an Error event through clsEventLogFactory, appends a
' stack trace when the "StackFunctionPrint" setting allows it, and hands the event to EventLog for
' filtering and file output. It then may show a frmMessage dialog, either modally or from a
' background thread. Registry values under ErrorRegkey in HKCU can force that dialog ("Debug") and
' switch on per-file logging (LogWriteToFile). WriteLog writes straight to a suffixed log file and
' skips EventLog. Most methods catch their own exceptions and fall back to OutputDebugString
' instead of rethrowing.
Imports System.Reflection
Imports Microsoft.Win32

Public Module modError

    Public Const ERR_MSGBOXHIDE As Boolean = True  'True: Dieser Parameter lässt das Anzeigen der Fehlermeldung per MsgBox oer Dialog zu
    Public Const ERR_MODAL As Boolean = True      'True: Dialog wird gezeigt.

    ''' <summary>
    ''' Message kinds handed to frmMessage as its integer type; ErrorAction passes only enError.
    ''' </summary>
    Public Enum enErrType
        enInfo = 1
        enError = 2
        enWarning = 3
        enCritical = 4
        enQuestion = 5
        enLogOnly = 6
    End Enum

    ''' <summary>
    ''' P/Invoke binding to the kernel32 export; the empty body is replaced by the native call. The
    ''' text goes to an attached debugger or debug viewer, and it is the last-resort channel when
    ''' logging itself fails.
    ''' </summary>
    <Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="OutputDebugString")>
    Public Sub OutputDebugString(lpOutputString As String)
    End Sub

    ''' <summary>
    ''' Backing field for ErrorRegkey; while it is empty the getter computes and caches a default.
    ''' </summary>
    Private sErrorRegkey As String = String.Empty

    ''' <summary>
    ''' Text fragments used only in the OutputDebugString fallback messages; they are public so
    ''' callers can replace them.
    ''' </summary>
    Public csErrMsg01 As String = "Can't save log file"
    Public csErrMsg02 As String = "Critical Error"

    ''' <summary>
    ''' Optional debug window; when it is assigned, WriteDebugViewLog shows it and forwards debug
    ''' messages to it.
    ''' </summary>
    Public oFrmDebug As System.Windows.Forms.Form = Nothing
    ''' <summary>
    ''' Appended to the caller's assembly name to build the type name searched by WriteDebugViewLog,
    ''' e.g. assembly "MyApp" gives "MyApp.frmDebug".
    ''' </summary>
    Public oFrmDebug_Name As String = ".frmDebug"

    ''' <summary>
    ''' The getter lazily builds an HKCU "SOFTWARE\..." path from the name of the assembly that
    ''' called the getter and caches it, so the first reader fixes the default. The setter calls
    ''' LogFilesControl only when the value actually changes. Assigning an empty string makes the
    ''' next read rebuild the default.
    ''' </summary>
    Public Property ErrorRegkey As String
        Get
            If sErrorRegkey = "" Then
                sErrorRegkey = "SOFTWARE\JALVAVIO\" & Assembly_Name_Get(Assembly.GetCallingAssembly)
            End If
            Return sErrorRegkey
        End Get
        Set(value As String)
            If value <> sErrorRegkey Then
                sErrorRegkey = value
                LogFilesControl()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Method form of the ErrorRegkey setter, with the same change check and LogFilesControl call.
    ''' </summary>
    Public Sub ErrorRegkeySet(ByVal _strValue As String)
        ErrorRegkey = _strValue
    End Sub

#Region "Message Functions"

    ''' <summary>
    ''' Carries the four dialog arguments to the background thread, because ParameterizedThreadStart
    ''' accepts a single Object.
    ''' </summary>
    Private Class ErrorObject
        Friend nType As Integer
        Friend _sShortMessage As String
        Friend _sLongMessage As String
        Friend _sCaption As String
        Friend Sub New(ByVal _nType As Integer, _sShortMessage As String, _sLongMessage As String, _sCaption As String)
            Try
                nType = _nType
                Me._sShortMessage = _sShortMessage
                Me._sLongMessage = _sLongMessage
                Me._sCaption = _sCaption
            Catch ex As Exception
                modError.ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Entry point of the non-modal dialog thread. A non-ErrorObject argument leaves TryCast at
    ''' Nothing, the member access throws, and only the debug-output fallback runs. The dialog is
    ''' modal on this thread and is disposed once it closes.
    ''' </summary>
    Private Sub ShowDialog(ByVal RefObjects As Object)
        Try
            Dim oErrorObject As ErrorObject = TryCast(RefObjects, ErrorObject)
            Dim oFrmMessage As New frmMessage(oErrorObject.nType, oErrorObject._sShortMessage, oErrorObject._sLongMessage, oErrorObject._sCaption)
            oFrmMessage.ShowDialog()
            oFrmMessage.Dispose()
        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": " & csErrMsg02 & "(ShowDialog) ")
        End Try
    End Sub

    ''' <summary>
    ''' Fehlerausgabe
    ''' </summary>
    ''' <param name="_oMethod">Aufrufende Methode, z.B.: System.Reflection.MethodBase.GetCurrentMethod( )</param>
    ''' <param name="_ex">Excepyion</param>
    ''' <param name="_sInfoText1">Zusätzliche Information</param>
    ''' <param name="_sInfoText2">Zusätzliche Information</param>
    ''' <param name="_bModal">Soll die Fehlermeldung Modal, also vorrangig, dargestellt werden?</param>
    ''' <param name="_bMsgBox_Hide">Soll die Anzeige der Faheldialoge unterdrückt werden?</param>
    Public Sub ErrorAction(_oMethod As MethodBase, _ex As Exception, Optional _sInfoText1 As String = "", Optional _sInfoText2 As String = "", Optional ByVal _bModal As Boolean = False, Optional ByVal _bMsgBox_Hide As Boolean = True, Optional ByVal _nGroup As modEventLoggerEnums.EventLogGroup = modEventLoggerEnums.EventLogGroup.Default)
        Try
            ' Exception overload: ToString becomes the extended text and Message becomes info text
            ' 1, and the two info strings are joined with a space into info text 2. With both
            ' empty this is " ", which is not "", so the dialog text becomes the message, a line
            ' break and a space.
            ErrorAction(_oMethod, _ex.ToString, _ex.Message, _sInfoText1 & " " & _sInfoText2, _bModal, _bMsgBox_Hide, _nGroup)
        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": " & _sInfoText1 & _sInfoText2)
        End Try
    End Sub

    ''' <param name="_oMethod">Aufrufende Methode, z.B.: System.Reflection.MethodBase.GetCurrentMethod( )</param>
    ''' <param name="_sInfoText1">Zusätzliche Information</param>
    ''' <param name="_sInfoText2">Zusätzliche Information</param>
    ''' <param name="_bModal">Soll die Fehlermeldung Modal, also vorrangig, dargestellt werden?</param>
    ''' <param name="_bMsgBox_Hide">Soll die Anzeige der Faheldialoge unterdrückt werden?</param>
    Public Function ErrorAction(_oMethod As MethodBase, _sExtendedText As String, Optional _sInfoText1 As String = "", Optional _sInfoText2 As String = "", Optional ByVal _bModal As Boolean = False, Optional ByVal _bMsgBox_Hide As Boolean = True, Optional ByVal _nGroup As modEventLoggerEnums.EventLogGroup = modEventLoggerEnums.EventLogGroup.Default) As Boolean

        ' Stays False unless the registry read, the logging and any dialog launch all complete
        ' without an exception.
        Dim bReturn As Boolean = False

        Try
            Dim bDebugModuleRegit As Boolean
            ' A registry string such as "0" converts to False and "1" to True. Text that cannot
            ' convert throws, which jumps to the catch, so no event is logged and the result is
            ' False.
            bDebugModuleRegit = CType(GetRegValue(Registry.CurrentUser, ErrorRegkey, "Debug", "0"), Boolean)

            ' The group defaults to Default. The stack trace text is empty unless the
            ' "StackFunctionPrint" setting is "1".
            Dim oNewEvent As clsEventLog = clsEventLogFactory.EventLog _
                (modEventLoggerEnums.EventLogType.Error, _nGroup, _oMethod, _sInfoText1 & " " & _sInfoText2, _
                    _sExtendedText & modError_StackTrace.GetStackTraceIfAllowed)

            ' EventLog decides on its own whether the event is written and passed to the callback;
            ' the dialog below does not depend on that decision.
            EventLog(oNewEvent)

            ' Shows a dialog when the caller clears _bMsgBox_Hide or the "Debug" flag is set. With
            ' the defaults (hide True, Debug "0") nothing is shown, and Debug "1" overrides a
            ' caller's request to hide.
            If Not _bMsgBox_Hide Or bDebugModuleRegit = True Then

                Dim sExtendedText As String = String.Empty

                ' Without a method the dialog simply omits the module/function header.
                If Not _oMethod Is Nothing Then
                    sExtendedText = "Module: " & _oMethod.DeclaringType.FullName & vbCrLf & vbCrLf & _
                        "Function: " & _oMethod.ToString & vbCrLf & vbCrLf
                End If

                ' Modal blocks the calling thread until the user closes the dialog. Otherwise a
                ' background thread shows it so the caller continues, and that thread does not
                ' keep the process alive at exit.
                If _bModal Then
                    ' IIf evaluates both branches; the two info texts are separated by a line
                    ' break only when the second is non-empty.
                    Dim oFrmMessage As New frmMessage(enErrType.enError, IIf(_sInfoText2 <> "", _sInfoText1 & vbCrLf & _sInfoText2, _sInfoText1), sExtendedText & _sExtendedText, oNewEvent.Message_AssemblyName)
                    oFrmMessage.ShowDialog()
                    oFrmMessage.Dispose()
                Else
                    Dim oThread As New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf ShowDialog))
                    oThread.IsBackground = True
                    Dim oError As New ErrorObject(enErrType.enError, IIf(_sInfoText2 <> "", _sInfoText1 & vbCrLf & _sInfoText2, _sInfoText1), sExtendedText & _sExtendedText, oNewEvent.Message_AssemblyName)
                    oThread.Start(oError)
                End If

            End If

            bReturn = True

        Catch ex As Exception
            ' Fallback: only the extended text reaches the debug output.
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": " & csErrMsg02 & "(ErrorAction): " & csErrMsg01 & ". " & _sExtendedText)
        End Try

        Return bReturn

    End Function

    ''' <summary>
    ''' Writes a Warning event directly to the file built from GetLogFileDirectory and
    ''' GetLogFileName(FileNameSuffix), "_error" by default. It does not call EventLog, so the
    ''' controller filter and the callback do not apply; function and module arrive as plain
    ''' strings.
    ''' </summary>
    Public Sub WriteLog(ByVal _sInfoText As String, Optional ByVal _sExtendedText As String = "", Optional ByVal _sFunction As String = "", Optional ByVal _sModule As String = "", Optional ByVal _sPrefix As String = "", Optional FileNameSuffix As String = "_error")

        Try
            Dim oNewEvent As clsEventLog = clsEventLogFactory.EventLog _
                (modEventLoggerEnums.EventLogType.Warning, modEventLoggerEnums.EventLogGroup.Default, _sInfoText, _sExtendedText, _sFunction, _sModule, _sPrefix)

            Dim sFile As String = IO.Path.Combine(GetLogFileDirectory(), GetLogFileName(FileNameSuffix))
            File_PrintToLog(oNewEvent.ToString, sFile)

        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ":" & csErrMsg02 & "(ErrorAction): " & csErrMsg01 & ".")
        End Try

    End Sub

    Public Sub WriteDebugLog(ByVal msg As String)
        Try
            ' Inside GetCallingMethod, frame 0 is GetCallingMethod, 1 is WriteDebugLog and 2 is
            ' WriteDebugLog's caller, so level 0 records whoever called WriteDebugLog. The two
            ' empty info texts join into " ".
            EventLogger_Debug_Write(GetCallingMethod(0), msg, "", "")
        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ":" & msg)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the value assigned through the setter if there is one, otherwise AppData; assigning
    ''' an empty string restores the AppData default.
    ''' </summary>
    Public Property Path_AppData As String
        Get
            Dim sReturn As String = String.Empty
            Try
                If Path_AppData_ErrorAction = String.Empty Then
                    sReturn = AppData
                Else
                    sReturn = Path_AppData_ErrorAction
                End If
            Catch ex As Exception
                OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & " - error!")
            End Try
            Return sReturn
        End Get
        Set(value As String)
            Path_AppData_ErrorAction = value
        End Set
    End Property
    Private Path_AppData_ErrorAction As String = String.Empty

    ''' <summary>
    ''' VB "/" on Integers divides as Double, so 10 / 0 gives Infinity. Converting that back to
    ''' Integer throws an OverflowException, which is reported through ErrorAction with the dialog
    ''' hidden unless "Debug" is set.
    ''' </summary>
    Public Sub TestError()
        Try
            Dim icount As Integer
            Dim ii As Integer
            icount = 10
            ii = 0
            icount = icount / ii
        Catch ex As Exception
            ErrorAction(MethodInfo.GetCurrentMethod, ex.ToString, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Matches UnhandledExceptionEventHandler. The exception text becomes the extended text and the
    ''' sender's ToString becomes info text 1. "No_Txt" is what the fallback prints if reading the
    ''' exception object itself fails.
    ''' </summary>
    Public Sub UnhandledExceptionHandler(ByVal sender As Object, ByVal args As System.UnhandledExceptionEventArgs)
        Dim sExtendText As String = "No_Txt"
        Dim sSenderName As String = String.Empty
        Try
            sExtendText = args.ExceptionObject.ToString()
            If sender IsNot Nothing Then
                sSenderName = sender.ToString()
            End If
            ErrorAction(MethodBase.GetCurrentMethod, sExtendText, sSenderName)
        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": UnhandledExceptionHandler: CriticalError. " & sExtendText)
        End Try
    End Sub

    ''' <summary>
    ''' Matches ThreadExceptionEventHandler; the exception message goes into info text 1 and the
    ''' sender text into info text 2.
    ''' </summary>
    Public Sub ThreadExceptionHandler(ByVal sender As Object, ByVal args As System.Threading.ThreadExceptionEventArgs)
        Dim sExtendText As String = "No_Txt"
        Dim sSenderName As String = String.Empty
        Try
            sExtendText = args.Exception.ToString()
            If sender IsNot Nothing Then
                sSenderName = sender.ToString()
            End If
            ErrorAction(MethodBase.GetCurrentMethod, sExtendText, args.Exception.Message, sSenderName)
        Catch ex As Exception
            OutputDebugString(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": UnhandledExceptionHandler: CriticalError. " & sExtendText)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The file name also serves as a registry value name under ErrorRegkey. LogWriteToFile("x",
    ''' "_sql") writes a Debug event only when that "_sql" value converts to True; a missing value
    ''' defaults to "0" and returns at once. Failures are reported through ErrorAction.
    ''' </summary>
    Public Sub LogWriteToFile(ByVal _sInfoText As String, ByVal _sFileName As String)
        Dim bLogPrint As Boolean
        Try
            bLogPrint = CType(GetRegValue(Registry.CurrentUser, ErrorRegkey, _sFileName, "0"), Boolean)
            If bLogPrint = False Then Exit Sub

            Dim oNewEvent As clsEventLog = clsEventLogFactory.EventLog _
                (modEventLoggerEnums.EventLogType.Debug, modEventLoggerEnums.EventLogGroup.Default, _sInfoText)

            Dim sFile As String = IO.Path.Combine(GetLogFileDirectory(), GetLogFileName(_sFileName))
            File_PrintToLog(oNewEvent.ToString, sFile)

        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
        End Try
    End Sub

End Module
