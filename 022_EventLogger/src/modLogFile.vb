Imports System.IO
Imports System.Reflection

''' <summary>
''' Log files in Path_AppData\JALVAVIO\Logs, one per program, suffix and day; files older than
''' 30 days are deleted when the error registry key changes. 101 braraVio.Phone holds its own copy
''' of GetLogFileDirectory, GetLogFileName and LogFilesControl.
''' </summary>
Friend Module modLogFile
    Private ReadOnly coSyncObj As New Object

    ''' <summary>
    ''' The file that events go to: the program's name with FileName_Suffix.
    ''' </summary>
    Friend ReadOnly Property LogFile_Current_FullPath As String
        Get
            Return Path.Combine(GetLogFileDirectory(), GetLogFileName(FileName_Suffix))
        End Get
    End Property

    ''' <summary>
    ''' Appends msg to the file; one thread writes at a time.
    ''' </summary>
    Friend Sub File_PrintToLog(ByVal msg As String, ByVal FileName As String)
        Try
            SyncLock coSyncObj
                File.AppendAllText(FileName, msg)
            End SyncLock
        Catch ex As Exception
            OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & csErrMsg02 & "(File_PrintToLog): " & csErrMsg01)
        End Try
    End Sub

    ''' <summary>
    ''' Marks a program start in the file: program, version, build date and start time.
    ''' </summary>
    Friend Sub File_HeaderLineAdd(ByVal FileName As String)
        File_PrintToLog(vbNewLine & "***** " & Assembly_Process_NameAndVersionAndCompilationDate_GetAsString() & " started " & Process_StartTime_GetAsString() & " *****" & vbNewLine, FileName)
    End Sub

    ''' <summary>
    ''' For program "App" and suffix "_debug": "App_debug_yyyy_MM_dd.log".
    ''' </summary>
    Friend Function GetLogFileName(ByVal sFileSuffix As String) As String
        GetLogFileName = String.Empty
        Try
            Dim sName As String = ProcessAssemblyName
            If sName = "" Then sName = Assembly.GetExecutingAssembly().GetName().Name
            GetLogFileName = sName & sFileSuffix & "_" & DateTime.Now.ToString("yyyy_MM_dd") & ".log"
        Catch ex As Exception
            OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & " - error!")
        End Try
    End Function

    ''' <summary>
    ''' The log folder, created when missing.
    ''' </summary>
    Friend Function GetLogFileDirectory() As String
        Dim sLogFileDirectory As String = String.Empty
        Try
            sLogFileDirectory = Path.Combine(Path_AppData, Path.Combine("JALVAVIO", "Logs"))
            If Not Directory.Exists(sLogFileDirectory) Then Directory.CreateDirectory(sLogFileDirectory)
        Catch ex As Exception
            OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & " - error!")
        End Try
        Return sLogFileDirectory
    End Function

    ''' <summary>
    ''' Deletes the log files created more than 30 days ago.
    ''' </summary>
    Friend Sub LogFilesControl()
        Try
            For Each fi As FileInfo In New DirectoryInfo(GetLogFileDirectory()).GetFiles("*.log")
                If fi.CreationTime.AddDays(30) < DateTime.Now Then File.Delete(fi.FullName)
            Next
        Catch ex As Exception
            OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & " - error!")
        End Try
    End Sub
End Module
