''' <summary>
''' Read by EventLogger through reflection: this assembly's registry folder under
''' SOFTWARE\JALVAVIO (unique per run) and the suffix of its log file.
''' </summary>
Public Module modMain
    Public EVENTLOG_ASSEMBLYNAME As String = "EventLoggerTests_" & Guid.NewGuid.ToString("N")
    Public EVENTLOG_FILESUFFIX As String = "_tests"
End Module
