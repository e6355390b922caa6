' Supplies the per-assembly debug switch and time-stamps messages passed through the registry so
' that stale ones are dropped. PrepareMsgToRegistry prefixes a message with the current time as an
' OLE Automation date and a "[TTL]" marker. PrepareMsgFromRegistry splits the two apart and
' returns the text only if it is at most ten seconds old.
Imports System.IO

Module modToolsAppConnector

   Friend sDebugRegistryPath As String

   Friend Function GetDebugRegistryPath() As String
      Try

         ' A non-empty sDebugRegistryPath overrides the default, which is the client key joined to
         ' the assembly name with a backslash.
         If sDebugRegistryPath <> "" Then
            Return sDebugRegistryPath
         Else
            Return Path.Combine("SOFTWARE\SymeMex\Client", Reflection.Assembly.GetExecutingAssembly.GetName.Name)
         End If

      Catch ex As Exception
         ErrorAction(Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, _bModal:=False, _bLogOnly:=True)
         Return ""
      End Try
   End Function

   Friend Function GetDebugFlag() As Boolean
      Dim bReturnValue As Boolean
      Try
         ' CBool turns "0" into False and "1" into True; any other text that is neither numeric
         ' nor Boolean throws, and the catch yields False.
         If CBool(GetRegValue(Microsoft.Win32.Registry.CurrentUser, GetDebugRegistryPath, "Debug", "0")) Then
            bReturnValue = True 'Debug enabled and needed
         End If
      Catch ex As Exception
         ErrorAction(Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, _bModal:=False, _bLogOnly:=True)
         bReturnValue = False
      End Try
      Return bReturnValue
   End Function

   Friend Function PrepareMsgToRegistry(ByVal sMsg As String) As String
      Dim sReturn As String = ""
      Try
         Dim dblDate As Double = Now.ToOADate
         sReturn = CStr(dblDate) & "[TTL]" & sMsg
      Catch ex As Exception
         ErrorAction(Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, _bModal:=False, _bLogOnly:=True)
         sReturn = ""
      End Try
      Return sReturn
   End Function

   Friend Function PrepareMsgFromRegistry(ByVal sMsg As String) As String
      Dim sReturn As String = ""
      Try
         Dim ts As New TimeSpan(0, 0, 10)
         Dim arr() As String = Split(sMsg, "[TTL]")
         ' A message that itself contains "[TTL]" splits into more than two parts and is dropped
         ' like an unmarked one.
         If arr.Length = 2 Then
            Dim dblDate As Double = arr(0)
            Dim dtm As DateTime = DateTime.FromOADate(dblDate)
            ' E.g. a message stamped 12 seconds ago exceeds the 10-second span and returns empty,
            ' while one stamped 3 seconds ago returns its text.
            If Now - dtm > ts Then
               WriteLogIfDebug("Too old message: " & sMsg)
               sReturn = ""
            Else
               sReturn = arr(1)
            End If
         Else
            sReturn = ""
         End If
      Catch ex As Exception
         ErrorAction(Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, _bModal:=False, _bLogOnly:=True)
         sReturn = ""
      End Try
      Return sReturn
   End Function
End Module
