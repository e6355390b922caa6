' Holds a shared settings stamp that a timer replaces with the current time on every tick. Each
' clsEventLoggerSettings instance compares its own stored stamp with this value and reloads from
' the registry when they differ. The timer interval, in seconds, is read from the registry at
' construction and again before each restart, with 180 seconds as default. Destroy stops the timer
' for good.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Timers

Friend Class clsEventLoggerSettingsReload

   ''' <summary>
   ''' Check if the given settings time stamp differs from the current one
   ''' </summary>
   ''' <param name="_sTimeStamp"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Friend Shared Function SettingsTimeStamp_IsOutOfDate(ByVal _sTimeStamp As String) As Boolean
      Dim bIsReloadNeeded As Boolean = False
      Try
         ' Appending "" makes Nothing and an empty string compare equal.
         If SettingsTimeStamp & "" <> _sTimeStamp & "" Then bIsReloadNeeded = True
      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
      Return bIsReloadNeeded
   End Function

   ''' <summary>
   ''' Shared by all instances and all assemblies; it stays empty until an instance of this class is
   ''' constructed.
   ''' </summary>
   Private Shared sSettingsCurrentTimeStamp As String = String.Empty
   Friend Shared Property SettingsTimeStamp As String
      Get
         Dim sOut As String = String.Empty
         Try
            ' Interlocked.Exchange sets sOut to the current value and replaces the field's content
            ' only in the setter, so reads and writes of the reference are atomic.
            System.Threading.Interlocked.Exchange(sOut, sSettingsCurrentTimeStamp)
         Catch ex As Exception
            modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
         End Try
         Return sOut
      End Get
      Set(ByVal value As String)
         Try
            System.Threading.Interlocked.Exchange(sSettingsCurrentTimeStamp, value)
         Catch ex As Exception
            modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
         End Try
      End Set
   End Property
   Private oTimer_SettingsChangedDetection As System.Timers.Timer
   Private Const SETTINGSCHANGEDETECTION_INTERVAL_S As Double = 3.0 * 60 'm

   Private Sub oTimer_SettingsChangedDetection_Elapsed(sender As Object, e As ElapsedEventArgs)
      Try
         ' The timer is stopped first so that ticks never overlap, and Finally restarts it with a
         ' freshly read interval.
         CType(sender, System.Timers.Timer).Stop()
         ' Any new string makes every settings instance reload on its next Debug or Warning check.
         SettingsTimeStamp = Date.Now.ToString
      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      Finally
         Try
            If oTimer_SettingsChangedDetection IsNot Nothing Then
               ' The interval is read again here, so a registry change takes effect from the next
               ' cycle.
               oTimer_SettingsChangedDetection.Interval = Timer_SettingsChanged_Interval_ms
               oTimer_SettingsChangedDetection.Start()
            End If
         Catch ex As Exception
            modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ":EX2: " & ex.ToString)
         End Try
      End Try
   End Sub
   Friend Sub Destroy()
      Try
         If oTimer_SettingsChangedDetection IsNot Nothing Then
            With oTimer_SettingsChangedDetection
               ' The field is cleared before stopping, so an Elapsed handler already running finds
               ' Nothing in Finally and does not restart the timer.
               oTimer_SettingsChangedDetection = Nothing
               .Stop()
               RemoveHandler .Elapsed, AddressOf oTimer_SettingsChangedDetection_Elapsed
               .Dispose()
            End With
         End If
      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try

   End Sub

   ''' <summary>
   ''' Timer interval for Settings CheckSum Check 
   ''' </summary>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Private ReadOnly Property Timer_SettingsChanged_Interval_ms As Double
      Get
         Dim lTimeOut As Double = 3 * 60 * 1000
         Try
            ' Registry value is in seconds, default "180": 30 gives 30000 ms, while 0 or a
            ' negative value falls back to 180000 ms; non-numeric text throws and keeps 180000 ms.
            lTimeOut = CInt(modRegistry_ErrorAction.GetRegValueHKCU_ErrorAction("", "RegSettingsReloadInterval_s", SETTINGSCHANGEDETECTION_INTERVAL_S.ToString))
            If lTimeOut <= 0 Then
               lTimeOut = 3 * 60 * 1000
            Else
               lTimeOut = lTimeOut * 1000
            End If
         Catch ex As Exception
            modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
         End Try
         Return lTimeOut
      End Get
   End Property


   Friend Sub New()
      Try
         ' The stamp is set before the timer starts, so settings instances created afterwards load
         ' on their first check.
         Me.SettingsTimeStamp = System.DateTime.Now.ToString
         Me.oTimer_SettingsChangedDetection = New Timers.Timer(Me.Timer_SettingsChanged_Interval_ms)
         AddHandler Me.oTimer_SettingsChangedDetection.Elapsed, AddressOf oTimer_SettingsChangedDetection_Elapsed
         Me.oTimer_SettingsChangedDetection.Start()

      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
   End Sub
End Class
