' Shows a frmMessage of the caller's chosen type unless log-only is requested, and always appends
' an "Information" line to the log through WriteLog. Unlike ErrorAction, it reads no registry
' switch, and it adds the module and function header only when there is extended text.
Imports System.Reflection
Module modMessage

#Region " Variables "

	Friend csMsgFilePath As String

	Friend csMsgFileName As String = String.Empty
	Friend csMsgFileNameOld As String = String.Empty

#End Region

#Region " Routines "

	' ***************************************************************************************************
	'  Write To Logfile: Write To Logfile
	' ***************************************************************************************************
	Friend Function MessageBoxEx(ByVal _oMethod As MethodBase, _
						 ByVal _sExtendedText As String, _
						 Optional ByVal _sInfoText As String = "", _
						 Optional ByVal _bDialog As Boolean = True, _
						 Optional ByVal _bLogOnly As Boolean = False, _
						 Optional ByVal _enType As enErrType = enErrType.enInfo) As Boolean

		Dim bRetVal As Boolean = False
		Dim sFurtherInfo As String = String.Empty

		Try
			'''''' LOG ONLY PLUS NO DIALOG
			If _bLogOnly = False Then

            ' With empty extended text the long message passed on is empty too, so the form hides
            ' its details button.
            If _sExtendedText <> String.Empty Then

               sFurtherInfo = "Module: " & _oMethod.DeclaringType.FullName & vbNewLine & vbNewLine &
                              "Function: " & _oMethod.ToString & vbNewLine & vbNewLine

            End If

            Dim oForm As New frmMessage(_enType, _sInfoText, sFurtherInfo & _sExtendedText)

            If _bDialog = True Then

               oForm.ShowDialog()
               oForm.Dispose()

            Else

               oForm.Show()

            End If

         End If ''' MAIN IF

         WriteLog(_sInfoText, _
                  _sExtendedText, _
                  _oMethod.ToString, _
                  _oMethod.DeclaringType.FullName, _
                  "Information")

			' Returns True after logging; any exception shows a MessageBox and leaves the default
			' False.
			Return True


		Catch ex As Exception

			System.Windows.Forms.MessageBox.Show(csErrMsg02, _
												 csErrMsg01, _
												 Windows.Forms.MessageBoxButtons.OK, _
												 Windows.Forms.MessageBoxIcon.Error)

		End Try

	End Function

#End Region

End Module
