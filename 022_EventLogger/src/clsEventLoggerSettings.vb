' Decides, for one assembly, whether a Debug or Warning log entry should be written, while Error
' and Always entries always pass. The constructor builds the registry path from a string field
' read by reflection, falling back to the assembly name, then loads the enable flags and four
' filter lists from that path. Before each Debug or Warning decision, Settings_CheckReload
' compares a stored stamp with the shared stamp in clsEventLoggerSettingsReload and reloads
' everything when they differ. A Debug or Warning entry is logged only if its type is enabled and
' its group and method short name pass the matching non-empty filter sets.
Option Explicit On
Option Infer Off
Option Strict On

Friend Class clsEventLoggerSettings

#Region "Declarations"

#Region "Properties"
#Region "BaseKey"
   ''' <summary>
   ''' Key under which all flags and filter lists are read; it stays empty when neither the
   ''' reflected field nor AssemblyName yields a name, and the registry reads then get an empty
   ''' path.
   ''' </summary>
   Private Property AssemblyRootRegPath As String = String.Empty

   ''' <summary>
   ''' Wrapped around the trimmed directory name by RegPathCombine to form the full key.
   ''' </summary>
   Private Const EventLogReg_Prefix As String = "SOFTWARE\JALVAVIO\"
   Private Const EventLogReg_Suffix As String = "\Logging"
#End Region

#Region "FileName"
   ''' <summary>
   ''' Names of string fields looked up by reflection in the assembly's modMain: one gives the
   ''' registry directory, the other the log file name suffix.
   ''' </summary>
   Private Const APPRegistryDirectoryInClassFieldName As String = "EVENTLOG_ASSEMBLYNAME"
   Private Const APPFileSuffixInClassFieldName As String = "EVENTLOG_FILESUFFIX"
   Private Const APPRegistryDirectoryInAssemblyModuleName As String = "modMain"

#End Region

#Region "Filters"
#Region "Debug"
   ''' <summary>
   ''' Each set holds upper-cased names and is rebuilt on every reload; an empty or Nothing set
   ''' disables filtering on that criterion.
   ''' </summary>
   Private oFilter_DebugFuncionNamesDict As HashSet(Of String)
   Private oFilter_DebugGroupNamesDict As HashSet(Of String)
#End Region
#Region "Warning"
   Private oFilter_WarningFuncionNamesDict As HashSet(Of String)
   Private oFilter_WarningGroupNamesDict As HashSet(Of String)
#End Region
#End Region
#End Region

   ''' <summary>
   ''' Shared stamp recorded at the last load; while both this and the shared stamp are empty no
   ''' load happens, so both flags stay False.
   ''' </summary>
   Private sLastSettingsUpdateTimeStamp As String = String.Empty
   Private bIsWarningEnabled As Boolean = False
   Private bIsDebugEnabled As Boolean = False

   Friend Property AssemblyName As String = String.Empty
   Private Property AssemblyObj As System.Reflection.Assembly = Nothing
#End Region


   ''' <summary>
   ''' Class Constructor
   ''' </summary>
   ''' <param name="_oAssemblyName"></param>
   ''' <param name="_sAssemblyName"></param>
   ''' <remarks></remarks>
   Friend Sub New(ByVal _oAssemblyName As System.Reflection.Assembly, ByVal _sAssemblyName As String)
      ' The path must be set before Settings_CheckReload, because every flag and filter read uses
      ' AssemblyRootRegPath; an exception here is only written to debug output and leaves the
      ' later steps unrun.
      Try
         Me.AssemblyObj = _oAssemblyName
         Me.AssemblyName = _sAssemblyName
         Settings_SetAssemblyRegPath()
         Settings_SetFileNameSuffix()
         Settings_CheckReload()
      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
   End Sub

#Region "Settings.."
   ''' <summary>
   ''' Set Assembly 'base' registry path containing 'logging " keys
   ''' 
   ''' </summary>
   ''' <remarks></remarks>
   Private Sub Settings_SetAssemblyRegPath()
      Dim bIsOK As Boolean = False
      Dim sAssemblyDirectory As String = String.Empty
      Try
         ' The path is computed once per instance; a non-empty value is never recomputed.
         If Not String.IsNullOrEmpty(Me.AssemblyRootRegPath) Then Exit Sub
         bIsOK = modReflection.StringByName_FromClass_TryGet(Me.AssemblyObj, APPRegistryDirectoryInAssemblyModuleName, APPRegistryDirectoryInClassFieldName, sAssemblyDirectory)
         ' Without the reflected field the assembly name is used, so AssemblyName "MyApp" gives
         ' the fixed prefix, then "MyApp\Logging".
         If Not bIsOK Then sAssemblyDirectory = Me.AssemblyName
         Me.AssemblyRootRegPath = RegPathCombine(sAssemblyDirectory)
      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
   End Sub
   ''' <summary>
   ''' Set FileNameSuffix from the assembly (once)
   ''' </summary>
   ''' <remarks></remarks>
   Private Sub Settings_SetFileNameSuffix()
      Try
         ' The suffix lives in modEventLogger and is shared, so the first assembly that yields a
         ' non-empty value sets it and later instances skip the lookup.
         If Not String.IsNullOrEmpty(modEventLogger.FileName_Suffix) Then Exit Sub
         ' FileName_Suffix is passed in the output position of the same lookup that fills
         ' sAssemblyDirectory above.
         modReflection.StringByName_FromClass_TryGet(Me.AssemblyObj, APPRegistryDirectoryInAssemblyModuleName, APPFileSuffixInClassFieldName, modEventLogger.FileName_Suffix)
      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
   End Sub

   ''' <summary>
   ''' Compose given registry path
   ''' </summary>
   ''' <param name="_sDirName"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Private Function RegPathCombine(ByVal _sDirName As String) As String
      Dim sOutput As String = String.Empty
      Try
         ' An empty name gives an empty path rather than a bare prefix and suffix.
         If String.IsNullOrEmpty(_sDirName) Then Return sOutput
         sOutput = EventLogReg_Prefix & _sDirName.Trim & EventLogReg_Suffix
      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
      Return sOutput
   End Function

   Private Sub Settings_CheckReload()
      Try
         ' Reloads only when the shared stamp has changed since this instance last loaded.
         If Not clsEventLoggerSettingsReload.SettingsTimeStamp_IsOutOfDate(Me.sLastSettingsUpdateTimeStamp) Then Exit Sub
         ' The stamp is recorded before loading, so a failure during the loads is not retried
         ' until the next stamp change.
         Me.sLastSettingsUpdateTimeStamp = clsEventLoggerSettingsReload.SettingsTimeStamp

         Settings_LoadFlags()

         Me.oFilter_DebugFuncionNamesDict = Settings_LoadFilterList("EventLog_Debug_Functions")
         Me.oFilter_DebugGroupNamesDict = Settings_LoadFilterList("EventLog_Debug_Groups")
         Me.oFilter_WarningFuncionNamesDict = Settings_LoadFilterList("EventLog_Warning_Functions")
         Me.oFilter_WarningGroupNamesDict = Settings_LoadFilterList("EventLog_Warning_Groups")

      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
   End Sub
   Private Sub Settings_LoadFlags()
      Try
         ' Missing values default to "0", so CBool makes them False; "1" gives True, and text that
         ' is neither a number nor True/False throws, leaving any flags not yet assigned
         ' unchanged.
         bIsWarningEnabled = CBool(modRegistry_EventLogger.GetRegValueHKCU_HKLM_EventLog(Me.AssemblyRootRegPath, "", "EventLog_Warning", "0"))
         bIsDebugEnabled = CBool(modRegistry_EventLogger.GetRegValueHKCU_HKLM_EventLog(Me.AssemblyRootRegPath, "", "EventLog_Debug", "0"))

      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
   End Sub
   Private Function Settings_LoadFilterList(ByVal _sRegName As String) As HashSet(Of String)
      Dim sFiltersList As String = String.Empty
      Settings_LoadFilterList = Nothing
      Try
         ' The set is created before the registry read, so a failed read returns an empty set,
         ' which means no filtering.
         Settings_LoadFilterList = New HashSet(Of String)()
         ' Upper-casing here and in EventLog_FunctionIsActivated makes matching case-insensitive.
         sFiltersList = modRegistry_EventLogger.GetRegValueHKCU_HKLM_EventLog(Me.AssemblyRootRegPath, "", _sRegName, "").ToUpper

         Dim asFiltersArray() As String = sFiltersList.Split(";"c)

         For Each sFilter As String In asFiltersArray
            ' A value "net; Io;;NET" becomes "NET; IO;;NET", and after trimming and skipping
            ' blanks and repeats the set is {NET, IO}.
            Dim sFilterName As String = (sFilter & "").Trim
            If Not String.IsNullOrEmpty(sFilterName) AndAlso Not Settings_LoadFilterList.Contains(sFilterName) Then
               Settings_LoadFilterList.Add(sFilterName)
            End If
         Next sFilter

      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
   End Function
#End Region

#Region "EvantLog.."
   ''' <summary>
   ''' Error and Always messages are always logged.
   ''' Debug and Warning messages are logged only if enabled (in Registry) and if they fit the filters.
   ''' </summary>
   ''' <param name="_oEventLog">clsEventLog object</param>
   ''' <returns>Boolean</returns>
   ''' <remarks></remarks>
   Friend Function EventLog_ActiveIs(ByVal _oEventLog As clsEventLog) As Boolean
      Dim bIsLogActive As Boolean = False
      Try
         ' Error and Always return before any reload, so they never pay the reload cost and ignore
         ' both flags and filters.
         If _oEventLog.MessageType = modEventLoggerEnums.EventLogType.Error OrElse _oEventLog.MessageType = modEventLoggerEnums.EventLogType.Always Then Return True
         Settings_CheckReload()

         ' Any other message type, or a disabled Debug or Warning type, leaves the result False; a
         ' Nothing entry throws and is caught, also giving False.
         If _oEventLog.MessageType = modEventLoggerEnums.EventLogType.Debug AndAlso bIsDebugEnabled Then
            bIsLogActive = EventLog_FunctionIsActivated(_oEventLog, oFilter_DebugGroupNamesDict, oFilter_DebugFuncionNamesDict)
         ElseIf _oEventLog.MessageType = modEventLoggerEnums.EventLogType.Warning AndAlso bIsWarningEnabled Then
            bIsLogActive = EventLog_FunctionIsActivated(_oEventLog, oFilter_WarningGroupNamesDict, oFilter_WarningFuncionNamesDict)
         End If

      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
      Return bIsLogActive
   End Function

   ''' <summary>
   ''' Check if (group or functions) filtering is required and if this new EventLogMessage fits the filters criteria
   ''' </summary>
   ''' <param name="_oEventLog">clsEventLog to verify if to be logged (filters)</param>
   ''' <param name="_oFiltersGroup">Groups filter list</param>
   ''' <param name="_oFiltersFunctions">Functions filter</param>
   ''' <returns>Boolean</returns>
   ''' <remarks></remarks>
   Private Function EventLog_FunctionIsActivated(ByVal _oEventLog As clsEventLog, ByVal _oFiltersGroup As HashSet(Of String), ByVal _oFiltersFunctions As HashSet(Of String)) As Boolean
      ' Starts True so that with both filter sets empty every entry passes; each non-empty set can
      ' only turn the result False.
      Dim bLogIsActive As Boolean = True
      Try
         'if No Filters return TRUE
         If _oFiltersGroup IsNot Nothing AndAlso _oFiltersGroup.Count > 0 Then
            ' With a group filter active, an entry with no group is rejected.
            If String.IsNullOrEmpty(_oEventLog.MessageGroup) Then
               bLogIsActive = False ' If filtering group is active and this EventLog doesn't (define) belong to a => FALSE
            Else
               ' With groups {NET} and no function filter, group "net" becomes "NET" and passes,
               ' while group "db" fails.
               bLogIsActive = bLogIsActive And _oFiltersGroup.Contains(_oEventLog.MessageGroup.ToUpper) 'Log is activate if filter Contains this log group (name)
            End If
         End If

         If _oFiltersFunctions IsNot Nothing AndAlso _oFiltersFunctions.Count > 0 Then
            If String.IsNullOrEmpty(_oEventLog.Message_Method_Short) Then
               bLogIsActive = False
            Else
               ' When both filters are set, the entry needs its group and its method short name in
               ' their sets.
               bLogIsActive = bLogIsActive And _oFiltersFunctions.Contains(_oEventLog.Message_Method_Short.ToUpper)
            End If
         End If

      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
      Return bLogIsActive
   End Function

#End Region

End Class
