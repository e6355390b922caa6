' Keeps one clsEventLoggerSettings per assembly name so each assembly's registry settings are
' built once and reused. Every member locks the dictionary itself while using it. Errors, such as
' looking up a missing name, are sent to debug output and return a default value instead of
' throwing.
Option Explicit On
Option Infer Off
Option Strict On

Friend Class clsEventLoggerSettingsDict
   Private oSettings_Assemblies As Dictionary(Of String, clsEventLoggerSettings)

   ''' <summary>
   ''' Class Constructor
   ''' </summary>
   ''' <remarks></remarks>
   Friend Sub New()
      Try
         Me.oSettings_Assemblies = New Dictionary(Of String, clsEventLoggerSettings)
      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
   End Sub

   ''' <summary>
   ''' Check if Dictionary Contains Assembly name Key
   ''' </summary>
   ''' <param name="_sAssemblyName"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Friend Function Contains(ByVal _sAssemblyName As String) As Boolean
      Dim bIsOK As Boolean = False
      Try
         ' Contains and Item take separate locks, so a caller checking then fetching holds no lock
         ' between the two calls.
         SyncLock Me.oSettings_Assemblies
            bIsOK = Me.oSettings_Assemblies.ContainsKey(_sAssemblyName)
         End SyncLock
      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
      Return bIsOK
   End Function

   ''' <summary>
   ''' Get object From Dictionary
   ''' </summary>
   ''' <param name="_sAssemblyName"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Friend Function Item(ByVal _sAssemblyName As String) As clsEventLoggerSettings
      Dim oOut As clsEventLoggerSettings = Nothing
      Try
         SyncLock Me.oSettings_Assemblies
            ' A missing or Nothing name throws inside the lock; the exception is caught and
            ' Nothing is returned.
            oOut = Me.oSettings_Assemblies.Item(_sAssemblyName)
         End SyncLock
      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
      Return oOut
   End Function

   ''' <summary>
   ''' Add object to Dictionary 
   ''' </summary>
   ''' <param name="_oAssemblySettings"></param>
   ''' <remarks></remarks>
   Friend Sub Add(ByVal _oAssemblySettings As clsEventLoggerSettings)
      Try
         SyncLock Me.oSettings_Assemblies
            ' The first settings object added for a name is kept, and later ones with the same
            ' AssemblyName are ignored.
            If Not Me.oSettings_Assemblies.ContainsKey(_oAssemblySettings.AssemblyName) Then
               Me.oSettings_Assemblies.Add(_oAssemblySettings.AssemblyName, _oAssemblySettings)
            End If
         End SyncLock
      Catch ex As Exception
         modError.OutputDebugString([System].Reflection.Assembly.GetExecutingAssembly.GetName.Name & ": " & ex.ToString)
      End Try
   End Sub
End Class
