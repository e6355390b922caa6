Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Log files go to a temp folder; the settings reload every second, so switches turned in the
''' registry take effect during a test.
''' </summary>
Public Class LogFolderFixture
    Implements IDisposable

    Public Const ErrorActionKey As String = "SOFTWARE\JALVAVIO\ErrorAction"
    Public ReadOnly LogDir As String = Path.Combine(Path.GetTempPath(), "EventLoggerTests_" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        ' A reload every second lets SetSwitches' registry changes take effect within its wait.
        Registry.CurrentUser.CreateSubKey(ErrorActionKey).SetValue("RegSettingsReloadInterval_s", "1")
        ' All log files of these tests go below this temp folder, in the Logs folder that LogText
        ' reads.
        EventLogger.modError.Path_AppData = LogDir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.CreateSubKey(ErrorActionKey).DeleteValue("RegSettingsReloadInterval_s", False)
        ' Removes this run's registry folder, named by EVENTLOG_ASSEMBLYNAME, with the Logging and
        ' Errors keys that the tests create.
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\JALVAVIO\" & modMain.EVENTLOG_ASSEMBLYNAME, False)
        If Directory.Exists(LogDir) Then Directory.Delete(LogDir, True)
    End Sub
End Class

Public Class EventLoggerTests
    Implements IClassFixture(Of LogFolderFixture)

    Private ReadOnly oFixture As LogFolderFixture
    ''' <summary>
    ''' All tests share one fixture and one log folder, so the id in each message keeps Contains
    ''' from matching text of another test.
    ''' </summary>
    Private ReadOnly sId As String = Guid.NewGuid.ToString("N")

    Public Sub New(ByVal _oFixture As LogFolderFixture)
        oFixture = _oFixture
    End Sub

    Private Function LogText() As String
        Dim sText As String = ""
        ' Every file is read, because entries go to several files (such as the "_extra" one) whose
        ' names the tests do not fix.
        For Each sFile As String In Directory.GetFiles(Path.Combine(oFixture.LogDir, "JALVAVIO", "Logs"))
            sText &= File.ReadAllText(sFile)
        Next
        Return sText
    End Function

    Private Shared Sub SetSwitches(ByVal sDebug As String, ByVal sWarning As String)
        ' The Debug and Warning switches sit in the Logging subkey of this assembly's own registry
        ' folder.
        Dim oKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\JALVAVIO\" & modMain.EVENTLOG_ASSEMBLYNAME & "\Logging")
        oKey.SetValue("EventLog_Debug", sDebug)
        oKey.SetValue("EventLog_Warning", sWarning)
        oKey.Close()
        ' At one reload a second, 2.5 seconds let the logger re-read the switches before the next
        ' write.
        Thread.Sleep(2500) ' two reloads
    End Sub

    <Fact>
    Public Sub Events_AreWrittenAsTheRegistrySwitchesSay()
        Dim oMethod As MethodBase = MethodBase.GetCurrentMethod
        ' Debug on and Warning off: the Error and Always entries are expected whatever the
        ' switches, "debug-on" is written and "warning-off" is not.
        SetSwitches("1", "0")
        EventLogger.ErrorAction(oMethod, "error-" & sId, "info")
        EventLogger_Always_Write(oMethod, "always-" & sId)
        EventLogger_Debug_Write(oMethod, "debug-on-" & sId)
        EventLogger_Warning_Write(oMethod, "warning-off-" & sId)
        ' Switched the other way: "debug-off" must be missing and "warning-on" present.
        SetSwitches("0", "1")
        EventLogger_Debug_Write(oMethod, "debug-off-" & sId)
        EventLogger_Warning_Write(oMethod, "warning-on-" & sId)

        Dim sLog As String = LogText()
        Assert.Contains("; Error; EventLogger.Tests.EventLoggerTests", sLog)
        Assert.Contains("error-" & sId, sLog)
        Assert.Contains("; Always; ", sLog)
        Assert.Contains("always-" & sId, sLog)
        Assert.Contains("debug-on-" & sId, sLog)
        Assert.Contains("warning-on-" & sId, sLog)
        Assert.DoesNotContain("debug-off-" & sId, sLog)
        Assert.DoesNotContain("warning-off-" & sId, sLog)
        ' All entries of this test land in one file whose name carries EVENTLOG_FILESUFFIX
        ' "_tests".
        Assert.Single(Directory.GetFiles(Path.Combine(oFixture.LogDir, "JALVAVIO", "Logs"), "*_tests_*.log"))
    End Sub

    <Fact>
    Public Sub StackTrace_IsAppendedWhenStackFunctionPrintIsOne()
        ' Logged before StackFunctionPrint is set, so its entry ends with a line break right after
        ' the message.
        EventLogger.ErrorAction(MethodBase.GetCurrentMethod, "plain-" & sId)
        ' The value is removed in Finally even if ErrorAction throws, so it does not stay set for
        ' later tests.
        Registry.CurrentUser.CreateSubKey(LogFolderFixture.ErrorActionKey).SetValue("StackFunctionPrint", "1")
        Try
            EventLogger.ErrorAction(MethodBase.GetCurrentMethod, "traced-" & sId)
        Finally
            Registry.CurrentUser.CreateSubKey(LogFolderFixture.ErrorActionKey).DeleteValue("StackFunctionPrint", False)
        End Try

        Dim sLog As String = LogText()
        Assert.Contains("plain-" & sId & vbNewLine, sLog)
        ' With the switch on, "FullStackTrace:" follows the message directly and the trace names
        ' this test method.
        Assert.Contains("traced-" & sId & "FullStackTrace:", sLog)
        ' Only the text from the traced entry on is searched, as the plain entry before it may
        ' name the method too.
        Assert.Contains("StackTrace_IsAppendedWhenStackFunctionPrintIsOne", sLog.Substring(sLog.IndexOf("traced-" & sId)))
    End Sub

    <Fact>
    Public Sub LogWriteToFile_WritesOnlyWhenItsValueIsOn()
        Dim sKey As String = "SOFTWARE\JALVAVIO\" & modMain.EVENTLOG_ASSEMBLYNAME & "\Errors"
        ' The second argument of LogWriteToFile is both the value name under the Errors key that
        ' switches it and the suffix of its file (*_extra_*.log).
        ErrorRegkeySet(sKey)
        LogWriteToFile("extra-off-" & sId, "_extra")
        Registry.CurrentUser.CreateSubKey(sKey).SetValue("_extra", "1")
        LogWriteToFile("extra-on-" & sId, "_extra")

        Dim asFiles As String() = Directory.GetFiles(Path.Combine(oFixture.LogDir, "JALVAVIO", "Logs"), "*_extra_*.log")
        ' A single file with only the second message shows that the call made while "_extra" was
        ' not "1" wrote nothing.
        Assert.Single(asFiles)
        Assert.Contains("extra-on-" & sId, File.ReadAllText(asFiles(0)))
        Assert.DoesNotContain("extra-off-" & sId, File.ReadAllText(asFiles(0)))
    End Sub

End Class
