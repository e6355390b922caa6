''' <summary>
''' Shows a message dialog in one of three modes, chosen by the constructor: a short message with an
''' optional expandable details pane, the same with a captioned checkbox, or a question answered
''' through two buttons. Each constructor calls InitializeComponent before touching any control,
''' fills in the texts, and ends in SetIcon, which sets the picture and window caption from the type
''' code. The constructor also sets cbType, which decides whether cBtnDetails toggles the details
''' pane or answers the question. cBtnOK_Click turns the mode and the checkbox state into the
''' DialogResult the caller reads.
''' </summary>
Friend Class frmMessage

#Region " Variables "

	''' <summary>
	''' Captions are indexed by type code minus one, so their order must match enErrType from enInfo
	''' (1) to enQuestion (5).
	''' </summary>
	Friend csLangString02() As String = {"Information", _
												 "Error", _
												 "Warning", _
												 "Critical Error", _
												 "Question"}

	Friend csLangString03 As String = "OK"
	Friend csLangString04 As String = "No"
	Friend csLangString05 As String = "Details"
	Friend csLangString06 As String = "Ready"
	Friend csLangString14 As String = "Yes"
	Friend csLangString19 As String = "Hide"

	''' <summary>
	''' True in the message modes, where cBtnDetails toggles the details pane; False in question
	''' mode, where cBtnDetails is the Yes answer.
	''' </summary>
	Dim cbType As Boolean


#End Region

#Region " Construct "

	Friend Sub New(ByVal _nType As Integer, ByVal _sShortMessage As String, ByVal _sLongMessage As String)

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		Try

			cbType = True

			cRtbMsg.Text = _sShortMessage

			cBtnDetails.Text = csLangString05

			cBtnOK.Text = csLangString03

			' VB string equality treats Nothing as empty, so a null long message also hides the
			' details button.
			If _sLongMessage = String.Empty Then

				cBtnDetails.Visible = False

			Else

				cRtbLong.Text = _sLongMessage

			End If

			SetIcon(_nType)

		Catch ex As Exception

			ErrorAction(Reflection.MethodInfo.GetCurrentMethod, "EXTENDED TEXT", "SHORT INFO", False)

		End Try

	End Sub

	Friend Sub New(ByVal _nType As Integer, ByVal _sShortMessage As String, ByVal _sLongMessage As String, ByVal _sDoNotShowMessage As String)

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		Try

			cChbDontShow.Visible = True
			cChbDontShow.Text = _sDoNotShowMessage
			cbType = True
			cRtbMsg.Text = _sShortMessage

			cBtnDetails.Text = csLangString05

			cBtnOK.Text = csLangString03

			If _sLongMessage = String.Empty Then

				cBtnDetails.Visible = False

			Else

				cRtbLong.Text = _sLongMessage

			End If

			SetIcon(_nType)

		Catch ex As Exception

			ErrorAction(Reflection.MethodInfo.GetCurrentMethod, "EXTENDED TEXT", "SHORT INFO", False)

		End Try

	End Sub

	Friend Sub New(ByVal _nType As Integer, ByVal _sQuestion As String)

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		Try
			cbType = False
			cRtbMsg.Text = _sQuestion

			cBtnDetails.Text = csLangString14

			cBtnOK.Text = csLangString04

			SetIcon(_nType)

		Catch ex As Exception

			ErrorAction(Reflection.MethodInfo.GetCurrentMethod, "EXTENDED TEXT", "SHORT INFO", False)

		End Try

	End Sub

#End Region

#Region " Routines "

	Private Sub SetIcon(ByVal _nType As Integer)

		Try

			' Codes outside 1 to 5, such as enLogOnly (6), match no case and leave the icon and
			' caption unchanged.
			Select Case _nType

				Case enErrType.enInfo

					cLabImage.Image = SystemIcons.Information.ToBitmap()
					Me.Text = csLangString02(0)

				Case enErrType.enError

					cLabImage.Image = SystemIcons.Error.ToBitmap()
					Me.Text = csLangString02(1)

				Case enErrType.enWarning

					cLabImage.Image = SystemIcons.Warning.ToBitmap()
					Me.Text = csLangString02(2)

				Case enErrType.enCritical

					cLabImage.Image = SystemIcons.Error.ToBitmap()
					Me.Text = csLangString02(3)

				Case enErrType.enQuestion

					cLabImage.Image = SystemIcons.Question.ToBitmap()
					Me.Text = csLangString02(4)

			End Select

		Catch ex As Exception

			ErrorAction(Reflection.MethodInfo.GetCurrentMethod, "EXTENDED TEXT", "SHORT INFO", False)

		End Try

	End Sub

#End Region

#Region " Button Control "

	Private Sub cBtnDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cBtnDetails.Click

		If cbType Then

			' 200 lies between the collapsed height of 151 and the expanded height of 270, e.g. at
			' 151 a click grows the form to 270 and shows the details, and a second click returns
			' it to 151.
			If Me.Height > 200 Then

				Me.Height = 151

				cRtbLong.Visible = False

				cBtnDetails.Text = csLangString05

			Else

				Me.Height = 270

				cRtbLong.Visible = True

				cBtnDetails.Text = csLangString19

			End If

		Else
			DialogResult = Windows.Forms.DialogResult.OK
			Close()
		End If

	End Sub

	Private Sub cBtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cBtnOK.Click
		' Checkbox mode is tested first and reports Yes when checked and No otherwise; outside it,
		' this button means OK in message mode and Cancel, the No answer, in question mode.
		If (cChbDontShow.Visible) Then
			If cChbDontShow.Checked Then
				DialogResult = Windows.Forms.DialogResult.Yes
			Else
				DialogResult = Windows.Forms.DialogResult.No
			End If
		ElseIf cbType Then
			DialogResult = Windows.Forms.DialogResult.OK
		Else
			DialogResult = Windows.Forms.DialogResult.Cancel
		End If
		' Setting DialogResult ends ShowDialog. Close also removes and releases a form opened with Show.
		Close()
	End Sub

#End Region

End Class
