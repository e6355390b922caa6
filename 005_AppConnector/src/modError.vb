' Reports an error by optionally showing a frmMessage dialog and then always appending an "Error"
' line to the log through WriteLog. The dialog's details pane gets the calling method's declaring
' type and signature ahead of the extended text.
Imports System.Reflection
Module modError
#Region " enums "

	''' <summary>
	''' Numbering starts at 1 so that each member minus one indexes frmMessage's caption array.
	''' </summary>
	Enum enErrType
		enInfo = 1
		enError
		enWarning
		enCritical
		enQuestion
		enLogOnly 'rem Not in use
	End Enum

#End Region

#Region " Variables "

	Friend Const LogOnly As Boolean = True
	Friend Const Modal As Boolean = True

	Friend csErrMsg01 As String = "Cant Save log file"
	Friend csErrMsg02 As String = "Critical Error"

#End Region

#Region " Routines "

	' ***************************************************************************************************
	'  Write To Logfile: Write To Logfile
	' ***************************************************************************************************
	Friend Function ErrorAction(ByVal _oMethod As MethodBase, _
								ByVal _sExtendedText As String, _
								Optional ByVal _sInfoText1 As String = "", Optional ByVal _sInfoText2 As String = "", _
								Optional ByVal _bModal As Boolean = True, Optional ByVal _bLogOnly As Boolean = False) As Boolean
		Dim bRetVal As Boolean = False
		Dim sFurtherInfo As String = String.Empty
		Try
			'''''' LOG ONLY PLUS NO DIALOG
			If _bLogOnly = False And GetRegValue(Microsoft.Win32.Registry.CurrentUser, "SOFTWARE\SymeMex\Client\ErrorAction", "FileLogOnly", "1") = False Then

				' Reached only when the caller did not ask for log-only and the current user's
				' FileLogOnly value, read with default "1" when absent, compares equal to False.
				sFurtherInfo = "Module: " & _oMethod.DeclaringType.FullName & vbNewLine & vbNewLine & "Function: " & _oMethod.ToString & vbNewLine & vbNewLine

				' A non-empty second info text goes on its own line under the first.
				Dim oForm As New frmMessage(enErrType.enError, IIf(_sInfoText2 <> "", _sInfoText1 & vbNewLine & _sInfoText2, _sInfoText1), sFurtherInfo & _sExtendedText)

				If _bModal = True Then

					oForm.ShowDialog()
					' A modal form is disposed here once ShowDialog returns; a modeless form
					' opened by Show is released when the user closes it.
					oForm.Dispose()

				Else

					oForm.Show()

				End If

			End If ''' MAIN IF
			WriteLog(_sInfoText1 & " " & _sInfoText2, _
					 _sExtendedText, _
					 _oMethod.ToString, _
					 _oMethod.DeclaringType.FullName, _
					 "Error")

			Return True


		Catch ex As Exception

			' After this box the function returns False, its default value.
			System.Windows.Forms.MessageBox.Show(csErrMsg02, _
												 csErrMsg01, _
												 Windows.Forms.MessageBoxButtons.OK, _
												 Windows.Forms.MessageBoxIcon.Error)

		End Try

	End Function

#End Region

End Module
