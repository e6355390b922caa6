Option Strict On

Imports System.Text
Imports System.IO
Imports System.Threading
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Module modError
    ''' <summary>
    ''' Empty means not yet set; the getter then derives a default key from the assembly name on
    ''' first read.
    ''' </summary>
    Private sErrorRegkey As String = String.Empty
    Public Const ERR_MSGBOXHIDE As Boolean = True 'Do not show msgbox
    Public Const ERR_MODAL As Boolean = True
    Public oErrorCallback As New clsError
    '
    Friend csErrMsg01 As String = "Can't save log file"
    Friend csErrMsg02 As String = "Critical Error"
    '
    Private coSyncObj As Object = String.Empty
    Friend oFrmDebug As Windows.Forms.Form = Nothing
    ''' <summary>
    ''' Appended to the assembly name to form the full type name looked up by reflection, so the
    ''' debug form's type must be named exactly that.
    ''' </summary>
    Friend oFrmDebug_Name As String = ".frmDebug"

    ''' <summary>
    ''' Native debug output. It is the fallback channel whenever writing a log file or showing a
    ''' dialog fails.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="OutputDebugString")>
    Friend Sub OutputDebugString(ByVal lpOutputString As String)
    End Sub

    ''' <summary>
    ''' Must match the debug form's DebugLog method (a Sub with one String) for CreateDelegate to
    ''' bind.
    ''' </summary>
    Private Delegate Sub dSubDebugView(sVal As String)

    Public Enum enErrType
        enInfo = 1
        enError = 2
        enWarning = 3
        enCritical = 4
        enQuestion = 5
        enLogOnly = 6
    End Enum
    ''' <summary>
    ''' System Registry Key, where program will look for configuration key to activate debuging.
    ''' Setting a new value deletes old log files.
    ''' </summary>
    Friend Property ErrorRegkey() As String
        Get
            ' Default key, read under HKCU. For an assembly named "App" the last segment is "App".
            If sErrorRegkey = "" Then
                Dim sProgramGuid As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
                sErrorRegkey = "SOFTWARE\JALVAVIO\" & sProgramGuid
            End If
            Return sErrorRegkey
        End Get
        Set(value As String)
            ' Assigning the current value does nothing; any different value also deletes log files
            ' older than thirty days.
            If value <> sErrorRegkey Then
                sErrorRegkey = value
                LogFilesControl()
            End If
        End Set
    End Property
    Public Sub ErrorRegkeySet(_strValue As String)
        ErrorRegkey = _strValue
    End Sub

    ''' <summary>
    ''' Carries the dialog data to the background thread through the single Object argument of
    ''' ParameterizedThreadStart.
    ''' </summary>
    Private Class ErrorObject
        Friend nType As Integer
        Friend _sShortMessage As String
        Friend _sLongMessage As String
        '
        Friend Sub New(_nType As Integer, _sShortMessage As String, _sLongMessage As String)
            Try
                nType = _nType
                Me._sShortMessage = _sShortMessage
                Me._sLongMessage = _sLongMessage
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            End Try
        End Sub
    End Class
    ''' <summary>
    ''' Runs on its own thread; ShowDialog gives the form a message loop there. Anything but an
    ''' ErrorObject fails in the constructor call and only reaches debug output.
    ''' </summary>
    Private Sub ShowDialog(RefObjects As Object)
        Try
            Dim _oErrorObject As ErrorObject = TryCast(RefObjects, ErrorObject)
            Dim oFrmError As New frmMessage(_oErrorObject.nType, _oErrorObject._sShortMessage, _oErrorObject._sLongMessage)
            oFrmError.ShowDialog()
            oFrmError.Dispose()
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": " & csErrMsg02 & "(ShowDialog) ")
        End Try
    End Sub
    ''' <summary>
    ''' Debug function.
    ''' It will get user parameters and show the message on screen.
    ''' The Debug switch is read from the Windows registry key given by ErrorRegkey.
    ''' _sExtendedText: <b>Date Time: Location: Extended Info </b>: INFO
    ''' _sLongMessage: Location: and Extended Info will be shown in big text block.
    ''' </summary>
    ''' <param name="_sInfoText1">First part of the Info. It wiil be shown on MsgBox screen line 1</param>
    ''' <param name="_sInfoText2">Second part of the Info. It wiil be shown on MsgBox screen line 2</param>
    ''' <param name="_bModal">If it is varning message, user has to press OK button before working for program is resumed.</param>
    ''' <param name="_bMsgBox_Hide">During debbuging, it is necessary to show all errors as they appeared.</param>
    Public Function ErrorAction(ByVal _oMethod As MethodBase, ByVal _sExtendedText As String, Optional ByVal _sInfoText1 As String = "", Optional ByVal _sInfoText2 As String = "", Optional ByVal _bModal As Boolean = False, Optional ByVal _bMsgBox_Hide As Boolean = True) As Boolean
        ' Stays False only when the Try below fails.
        ErrorAction = False
        Try
            Dim _Debug As Boolean
            Dim _sModuleName As String = String.Empty
            Dim _sLongMessage As String = String.Empty
            Dim _sFunctionName As String = String.Empty
            Dim oStringBuilder As StringBuilder = New StringBuilder()
            Dim _sFullLogPath As String = String.Empty
            Dim _sErrorLine As String = String.Empty
            ' The Debug flag is reread on every call, defaulting to "0". A value CBool cannot
            ' convert throws, and the whole call then ends in the Catch without writing the log
            ' file.
            _Debug = CBool(GetRegValue(Microsoft.Win32.Registry.CurrentUser, ErrorRegkey, "Debug", "0"))
            '
            If Not _oMethod Is Nothing Then
                _sFunctionName = _oMethod.ToString
                _sModuleName = _oMethod.DeclaringType.FullName
            End If
            _sFullLogPath = Path.Combine(GetLogFileDirectory(), GetLogFileName("_error"))
            _sErrorLine = GetLogString(_sInfoText1 & " " & _sInfoText2, _sExtendedText, _sFunctionName, _sModuleName, "Error")
            ' Sent to debug output before the file write, so it is seen even if the write fails.
            OutputDebugString(_sErrorLine)
            ' The stack trace goes only to the file, not to debug output or the callback.
            PrintToLogFile(_sErrorLine & GetStackTraceIfAllowed(), _sFullLogPath)
            '
            If Not _bMsgBox_Hide Or _Debug Then
                If Not _oMethod Is Nothing Then
                    _sLongMessage = "Module: " & _oMethod.DeclaringType.FullName & vbNewLine & vbNewLine &
                                "Function: " & _oMethod.ToString & vbNewLine & vbNewLine
                End If
                If _bModal Then
                    ' Info lines are joined with a line break only when the second part is
                    ' non-empty.
                    Dim oFrmError As New frmMessage(enErrType.enError, CStr(IIf(_sInfoText2 <> "", _sInfoText1 & vbNewLine & _sInfoText2, _sInfoText1)), _sLongMessage & _sExtendedText)
                    oFrmError.ShowDialog()
                    oFrmError.Dispose()
                Else
                    ' Non-modal: the dialog gets its own thread so the caller is not blocked. As a
                    ' background thread, an open dialog does not keep the process alive at exit.
                    Dim tDialogThread As New Thread(New ParameterizedThreadStart(AddressOf ShowDialog))
                    tDialogThread.IsBackground = True
                    Dim oErrorObject = New ErrorObject(enErrType.enError, CStr(IIf(_sInfoText2 <> "", _sInfoText1 & vbNewLine & _sInfoText2, _sInfoText1)), _sLongMessage & _sExtendedText)
                    tDialogThread.Start(oErrorObject)
                End If     'if modal or not
            End If  'if Debug
            ' Raised whether or not a dialog is shown, with the line without stack trace.
            RaiseErrorCallbackEvent(_sErrorLine)
            Return True
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": " & csErrMsg02 & "(ErrorAction): " & csErrMsg01 & ". " & _sExtendedText)
        End Try
    End Function
    ''' <summary>
    ''' Raise an external event. A form included in this project can listen to this event.
    ''' </summary>
    Private Sub RaiseErrorCallbackEvent(sMsg As String)
        Try
            If Not oErrorCallback Is Nothing Then
                oErrorCallback.RaiseErrorCallbackEvent(sMsg)
            End If
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": " & ex.ToString & "(ErrorAction): " & sMsg)
        End Try
    End Sub
    ''' <summary>
    ''' Return one formatted string for LogFile.
    ''' </summary>
    Friend Function GetLogString(_sInfoText As String, Optional ByVal _sExtendedText As String = "", Optional ByVal _sFunction As String = "", Optional ByVal _sModule As String = "", Optional ByVal _sPrefix As String = "") As String
        Dim oStringBuilder As StringBuilder = New StringBuilder()
        Try
            ' Line layout: "timestamp; prefix; module function; info; extended" plus a newline.
            ' "fff" writes milliseconds with three digits, so 7 becomes "007".
            oStringBuilder.Append(DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss:fff"))
            oStringBuilder.Append("; " & _sPrefix & "; ")
            oStringBuilder.Append(_sModule)
            oStringBuilder.Append(" ")
            oStringBuilder.Append(_sFunction)
            oStringBuilder.Append("; ")
            oStringBuilder.Append(_sInfoText)
            oStringBuilder.Append("; ")
            oStringBuilder.Append(_sExtendedText & vbNewLine)
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": " & csErrMsg02 & "(ErrorAction): " & csErrMsg01)
        End Try
        Return oStringBuilder.ToString()
    End Function
    ''' <summary>
    ''' Write LOG information to the LogFile.
    ''' </summary>
    ''' <param name="FileNameSuffix">This value can be included into log file name. </param>
    Public Sub WriteLog(_sInfoText As String, Optional ByVal _sExtendedText As String = "", Optional ByVal _sFunction As String = "", Optional ByVal _sModule As String = "", Optional ByVal _sPrefix As String = "", Optional ByVal FileNameSuffix As String = "_error")
        Dim sFullLogPath As String = String.Empty
        Try
            ' The suffix defaults to "_error", so these lines share the daily file used by
            ' ErrorAction.
            sFullLogPath = Path.Combine(GetLogFileDirectory(), GetLogFileName(FileNameSuffix))
            PrintToLogFile(GetLogString(_sInfoText, _sExtendedText, _sFunction, _sModule, _sPrefix), sFullLogPath)
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ":" & csErrMsg02 & "(ErrorAction): " & csErrMsg01 & ": " & sFullLogPath & ".")
        End Try
    End Sub
    ''' <summary>
    ''' Write LOG information to the LogFile. If Debug is not set, nothing will be writste.
    ''' </summary>
    Public Sub WriteDebugLog(msg As String)
        Dim sLog As String = String.Empty
        Try
            ' Written when the registry flag is on or the debug window exists, either one
            ' suffices.
            If CBool(GetRegValue(Microsoft.Win32.Registry.CurrentUser, ErrorRegkey, "Debug", "0")) Or Not oFrmDebug Is Nothing Then
                sLog = Path.Combine(GetLogFileDirectory(), GetLogFileName("_debug"))
                PrintToLogFile(GetLogString(msg), sLog)
                WriteDebugViewLog(msg)
            End If
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ":" & msg)
        End Try
    End Sub
    ''' <summary>
    ''' Show message on the FrmDebug. if frmDebug is open.
    ''' </summary>
    Private Sub WriteDebugViewLog(msg As String)
        Try
            If Not oFrmDebug Is Nothing Then
                ' Callable from any thread. BeginInvoke queues the call to the form's UI thread
                ' and returns without waiting; there the Else branch runs.
                If oFrmDebug.InvokeRequired Then
                    oFrmDebug.BeginInvoke(New dSubDebugView(AddressOf WriteDebugViewLog), New Object() {msg})
                Else
                    ' The form is shown even when no DebugLog method is found below.
                    If Not oFrmDebug.Visible Then oFrmDebug.Show()
                    Dim FrmDebugType = Type.GetType(Assembly.GetExecutingAssembly().GetName().Name & oFrmDebug_Name, False, False)
                    Dim DebugLog As MethodInfo
                    If Not FrmDebugType Is Nothing Then
                        ' Only an instance, non-public DebugLog is found; a Public one would not
                        ' match these flags.
                        DebugLog = FrmDebugType.GetMethod("DebugLog", BindingFlags.Instance Or BindingFlags.NonPublic)
                        If Not DebugLog Is Nothing Then
                            ' With throwOnBindFailure False a mismatched signature yields Nothing,
                            ' and the Invoke then ends in the Catch.
                            DirectCast([Delegate].CreateDelegate(GetType(dSubDebugView), oFrmDebug, DebugLog, False), dSubDebugView).Invoke(msg)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ":" & msg)
        End Try
    End Sub
    ''' <summary>
    ''' Write message to file.
    ''' This function will insure thad one process (tread) write to the file. If other thread   
    ''' started this function, it will wait for finishing the file operation by previous tread.
    ''' This syncronization is important if debuging is started long running task in the background. 
    ''' </summary>
    Friend Sub PrintToLogFile(msg As String, FileName As String)
        Dim LockWasTaken As Boolean = False
        Try
            ' TryEnter without timeout returns at once, so this polls every 25 ms instead of
            ' blocking. Monitor is reentrant, so the same thread never waits on itself.
            While (Not System.Threading.Monitor.TryEnter(coSyncObj))
                System.Threading.Thread.Sleep(25)
            End While
            ' Set only after the lock is held, so Finally never exits a lock this call does not
            ' own.
            LockWasTaken = True
            ' Creates the file if missing; the directory must already exist, which
            ' GetLogFileDirectory ensures.
            System.IO.File.AppendAllText(FileName, msg)
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": " & csErrMsg02 & "(ErrorAction): " & csErrMsg01)
        Finally
            If LockWasTaken = True Then System.Threading.Monitor.Exit(coSyncObj)
        End Try
    End Sub
    ''' <summary>
    ''' Name of the log file. 
    ''' It contain program name, current day and file type: e.g.: "_debug" or "_error"
    ''' </summary>
    Friend Function GetLogFileName(ByVal sFileSuffix As String) As String
        GetLogFileName = String.Empty
        Try
            ' For assembly "App" and suffix "_debug": "App_debug_yyyy_MM_dd.log", a new file each
            ' calendar day.
            GetLogFileName = Assembly.GetExecutingAssembly().GetName().Name & sFileSuffix & "_" & DateTime.Now.ToString("yyyy_MM_dd") & ".log"
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & " - error!")
        End Try
    End Function
    ''' <summary>
    ''' Return the path of the AppData folder.
    ''' </summary>
    Public Property Path_AppData() As String
        Get
            Dim sLogFileDirectory = String.Empty
            Try
                ' A value assigned through the setter overrides the roaming ApplicationData
                ' folder; empty falls back to it.
                If Path_AppData_ErrorAction = String.Empty Then
                    sLogFileDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
                Else
                    sLogFileDirectory = Path_AppData_ErrorAction
                End If
            Catch ex As Exception
                OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & " - error!")
            End Try
            Return sLogFileDirectory
        End Get
        Set(value As String)
            Path_AppData_ErrorAction = value
        End Set
    End Property
    Private Path_AppData_ErrorAction As String = String.Empty
    ''' <summary>
    ''' Return the directory where the log files are written. If directory not exist, it will be created.
    ''' </summary>
    Friend Function GetLogFileDirectory() As String
        Dim sLogFileDirectory = String.Empty
        Try
            sLogFileDirectory = Path_AppData
            sLogFileDirectory = Path.Combine(sLogFileDirectory, Path.Combine("JALVAVIO", "Logs"))
            ' Created on demand. If a step fails, the partly built path is returned as it stands.
            If Not Directory.Exists(sLogFileDirectory) Then Directory.CreateDirectory(sLogFileDirectory)
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & " - error!")
        End Try
        Return sLogFileDirectory
    End Function
    ''' <summary>
    ''' Delete log files older than 30 days.
    ''' </summary>
    Private Sub LogFilesControl()
        Try
            Dim sLogFileDirectory As String = GetLogFileDirectory()
            Dim di As New IO.DirectoryInfo(sLogFileDirectory)
            ' Every *.log file in the folder counts, whatever program wrote it.
            Dim aryFi As IO.FileInfo() = di.GetFiles("*.log")
            For Each fi As IO.FileInfo In aryFi
                DeleteFileOlderThanDays(30, fi)
            Next
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & " - error!")
        End Try
    End Sub
    ''' <summary>
    ''' Delete one file older than the given number of days.
    ''' </summary>
    Private Sub DeleteFileOlderThanDays(nDays As Integer, oFileInfo As IO.FileInfo)
        Try
            ' Age is measured from creation time, not last write. A file created 31 days ago is
            ' deleted; one created 29 days ago stays.
            If oFileInfo.CreationTime.AddDays(nDays) < DateTime.Now Then
                File.Delete(oFileInfo.FullName)
            End If
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & " - error!")
        End Try
    End Sub
    ''' <summary>
    ''' Function to test Error handling.
    ''' </summary>
    Public Sub TestError()
        Try
            Dim lValue As Integer = 0
            ' "/" divides as Double, so 10 / 0 gives Infinity, and CInt of Infinity throws
            ' OverflowException.
            Dim iValue As Integer = CInt(10 / lValue)
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Handler for unhandled exceptions of the application domain.
    ''' </summary>
    Public Sub UnhandledExceptionHandler(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        ' Kept if reading the exception object fails.
        Dim _sExtendedText As String = "No_Txt"
        Dim _sInfoText1 As String = String.Empty
        Try
            _sExtendedText = args.ExceptionObject.ToString
            If Not sender Is Nothing Then
                _sInfoText1 = sender.ToString
            End If
            ' The method passed is this handler, so the origin of the fault shows only in the
            ' exception text.
            ErrorAction(MethodBase.GetCurrentMethod, _sExtendedText, _sInfoText1)
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": UnhandledExceptionHandler: CriticalError. " & _sExtendedText)
        End Try
    End Sub
    ''' <summary>
    ''' Handler for thread exceptions of the application.
    ''' </summary>
    Public Sub ThreadExceptionHandler(ByVal sender As Object, ByVal args As ThreadExceptionEventArgs)
        Dim _sExtendedText As String = "No_Txt"
        Dim _sInfoText1 As String = String.Empty
        Try
            _sExtendedText = args.Exception.ToString
            If Not sender Is Nothing Then
                _sInfoText1 = sender.ToString
            End If
            ' The exception message becomes the first info line and the sender the second.
            ErrorAction(MethodBase.GetCurrentMethod, _sExtendedText, args.Exception.Message, _sInfoText1)
        Catch ex As Exception
            OutputDebugString(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ": UnhandledExceptionHandler: CriticalError. " & _sExtendedText)
        End Try
    End Sub
    Private Function GetStackTraceIfAllowed() As String
        GetStackTraceIfAllowed = String.Empty
        Try
            ' Only the exact string "1" enables the trace.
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
    Friend Sub LogWriteToFile(_sInfoText As String, _sFileName As String)
        Try
            ' The name is both the HKCU value that switches this log on and the file suffix: "X"
            ' gives App + "X" + "_yyyy_MM_dd.log", written only when value "X" is true.
            If Not CBool(GetRegValue(Microsoft.Win32.Registry.CurrentUser, ErrorRegkey, _sFileName, "0")) Then Exit Sub
            Dim sFullLogPath As String = Path.Combine(GetLogFileDirectory(), GetLogFileName(_sFileName))
            PrintToLogFile(GetLogString(_sInfoText), sFullLogPath)
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
        End Try
    End Sub
End Module
