''' <summary>
''' Gathers registry read and write helpers and a log writer that is gated by the debug flag. Their
''' failures end either in a log-only ErrorAction call or in a returned default value.
''' </summary>
Module modTools
   Friend Sub WriteLogIfDebug(ByVal _sInfoText As String, _
                           Optional ByVal _sExtendedText As String = "", _
                           Optional ByVal _sFunction As String = "", _
                           Optional ByVal _sModule As String = "", _
                           Optional ByVal _sPrefix As String = "")
      Try
         ' The "_debug" suffix takes effect only if no earlier log call has already fixed the file
         ' name.
         If GetDebugFlag() = True Then
            WriteLog(_sInfoText, _sExtendedText, _sFunction, _sModule, _sPrefix, "_debug")
         End If
      Catch ex As Exception
         ErrorAction(Reflection.MethodInfo.GetCurrentMethod(), ex.ToString(), ex.Message, "", _bModal:=False, _bLogOnly:=True)
      End Try
   End Sub
   Friend Function GetRegValue(ByVal key As Microsoft.Win32.RegistryKey, _
                               ByVal sKey As String, _
                               ByVal sName As String, _
                               Optional ByVal sDefault As String = "") As String

      Try
         Dim regTempKey As Microsoft.Win32.RegistryKey
         ' A missing subkey makes OpenSubKey return Nothing, so the next line throws and the catch
         ' returns sDefault; a missing value also yields sDefault.
         regTempKey = key.OpenSubKey(sKey, False)
         GetRegValue = regTempKey.GetValue(sName, sDefault)
         regTempKey.Close()
      Catch ex As Exception
         GetRegValue = sDefault
      End Try
   End Function

   Friend Sub WriteRegValue(ByVal key As Microsoft.Win32.RegistryKey, _
                            ByVal sKey As String, _
                            ByVal sName As String, _
                            ByVal value As String)

      Try
         Dim regTempKey As Microsoft.Win32.RegistryKey
         ' The key is opened writable but not created, so a missing key makes SetValue throw, and
         ' that error is only logged.
         regTempKey = key.OpenSubKey(sKey, True)
         regTempKey.SetValue(sName, value)
         regTempKey.Close()
      Catch ex As Exception
         ErrorAction(Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, _bModal:=False, _bLogOnly:=True)
      End Try
   End Sub
End Module
