''' <summary>
''' Appends one semicolon-separated line per call to a log file in the per-user application data
''' folder and rotates the file once it passes about 1 MB. Folder and file names are cached in the
''' module fields on the first call, so that call's FileNameSuffix fixes the names for all later
''' calls, whatever suffix they pass. WriteLog builds and appends the line, then calls
''' LogFileSizeControl, which reuses the same cached fields.
''' </summary>
Module modLogFile

#Region " Varbiables "

	Friend csFilePath As String

   Friend csFileName As String = String.Empty
   Friend csFileNameOld As String = String.Empty

#End Region

#Region " Routines "

	' ***************************************************************************************************
	'  Write To Logfile: Write To Logfile
	' ***************************************************************************************************
	Friend Sub WriteLog(ByVal _sInfoText As String, _
                        ByVal _sExtendedText As String, _
                        ByVal _sFunction As String, _
                        ByVal _sModule As String, _
                        ByVal _sPrefix As String, _
                        Optional ByVal FileNameSuffix As String = "_error")

		Try

			Dim sbLog As New Text.StringBuilder

         ' filename =part of application name without extension (extension is usually ".vshost.exe"
         ' suffix =_error.log
         If csFileName = String.Empty Then
            csFileName = Reflection.Assembly.GetExecutingAssembly().GetName().Name & FileNameSuffix & ".log"
         End If

         ' filename =part of application name without extension (extension is usually ".vshost.exe"
         ' suffix =_error.old
         If csFileNameOld = String.Empty Then
            csFileNameOld = Reflection.Assembly.GetExecutingAssembly().GetName().Name & FileNameSuffix & ".old"
         End If

         ' An unset csFilePath is Nothing, which VB string equality also treats as empty.
         If csFilePath = String.Empty Then

				csFilePath = Application.UserAppDataPath

			End If

         Dim csAbsoluteFile As String = IO.Path.Combine(csFilePath, csFileName)

			'''''''' create logstring
			sbLog.Append(DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss:fff"))

			' A line reads "yyyy.MM.dd HH:mm:ss:fff; Error; Module Function; info; extended" and
			' ends with a newline.
			sbLog.Append("; " & _sPrefix & "; ")

			sbLog.Append(_sModule)

			sbLog.Append(" ")

			sbLog.Append(_sFunction)

			sbLog.Append("; ")

			sbLog.Append(_sInfoText)

			sbLog.Append("; ")

			sbLog.Append(_sExtendedText & vbNewLine)

         IO.File.AppendAllText(csAbsoluteFile, sbLog.ToString)

			LogFileSizeControl()

		Catch ex As Exception

			' Failures show a plain MessageBox rather than calling ErrorAction, because
			' ErrorAction itself writes through this method.
			System.Windows.Forms.MessageBox.Show(csErrMsg02, csErrMsg01, MessageBoxButtons.OK, MessageBoxIcon.Error)

		End Try

	End Sub

	Private Sub LogFileSizeControl()

		Try

            Dim csAbsoluteFile As String = IO.Path.Combine(csFilePath, csFileName)
            Dim csAbsoluteFileOld As String = IO.Path.Combine(csFilePath, csFileNameOld)

            Dim FileSize As New System.IO.FileInfo(csAbsoluteFile)

			' Past 1,024,000 bytes the current file replaces any earlier .old file, and the next
			' append starts a fresh log.
			If FileSize.Length > 1024000 Then

				IO.File.Delete(csAbsoluteFileOld)

				IO.File.Move(csAbsoluteFile, csAbsoluteFileOld)

			End If

		Catch ex As Exception

			System.Windows.Forms.MessageBox.Show(csErrMsg02, csErrMsg01, MessageBoxButtons.OK, MessageBoxIcon.Error)

		End Try

	End Sub

#End Region

End Module
