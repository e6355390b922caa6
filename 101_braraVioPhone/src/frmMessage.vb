' Shows a dialog that works either as a message box with an optional details pane or as a yes/no
' question. cbType chooses which role the Details button plays. cbSpecialCaption decides whether
' the Load handler replaces the caption. The buttons and Escape report through DialogResult and
' then Hide rather than Close, so the caller can still read the form after it closes. When the
' "don't show" checkbox is visible, it takes priority over every other result.
Imports System.Reflection
Public Class frmMessage
    ''' <summary>
    ''' The order of these captions must match the indexes used in SetIcon.
    ''' </summary>
    Friend csLangString02() As String = {"Information", "Error", "Warning", "Critical Error", "Question"}
    Friend csLangString03 As String = "OK"
    Friend csLangString04 As String = "No"
    Friend csLangString05 As String = "Details"
    Friend csLangString06 As String = "Ready"
    Friend csLangString14 As String = "Yes"
    Friend csLangString19 As String = "Hide"
    ''' <summary>
    ''' True means message mode, where Details shows or hides the long text. False means question
    ''' mode, where Details acts as Yes and OK acts as No.
    ''' </summary>
    Private cbType As Boolean
    ''' <summary>
    ''' When this is False, frmMessage_Load overwrites any caption set earlier.
    ''' </summary>
    Private cbSpecialCaption As Boolean = False
    Friend Sub New(ByVal _nType As Integer, ByVal _sShortMessage As String, ByVal _sLongMessage As String)
        InitializeComponent()
        Try
            cbType = True
            cRtbMsg.Text = _sShortMessage
            cBtnDetails.Text = csLangString05
            cBtnOK.Text = csLangString03

            ' VB treats a Nothing string as equal to String.Empty, so a Nothing long message also
            ' hides the Details button.
            If _sLongMessage = String.Empty Then
                cBtnDetails.Visible = False
            Else
                cRtbLong.Text = _sLongMessage
            End If

            ' cbSpecialCaption stays False in this constructor, so the caption chosen here is
            ' replaced on Load. Only the icon remains.
            SetIcon(_nType)
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    Friend Sub New(ByVal _sShortMessage As String, ByVal _sLongMessage As String, ByVal _sCaptionString As String)
        InitializeComponent()
        Try
            cbType = True
            cRtbMsg.Text = _sShortMessage
            cBtnDetails.Text = csLangString05
            cBtnOK.Text = csLangString03

            If _sLongMessage = String.Empty Then
                cBtnDetails.Visible = False
            Else
                cRtbLong.Text = _sLongMessage
            End If

            ' SetIcon also sets a caption, so the caller's caption must be assigned after it to
            ' win. cbSpecialCaption = True keeps that caption through Load.
            SetIcon(1)
            Me.Text = _sCaptionString
            cbSpecialCaption = True
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    Friend Sub New(ByVal _nType As Integer, ByVal _sShortMessage As String, ByVal _sLongMessage As String, _
                   ByVal _sDoNotShowMessage As String, Optional ByVal _bSpecialCaption As Boolean = False)
        InitializeComponent()
        Try
            ' When this checkbox is visible, cBtnOK_Click returns Yes or No based on it.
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
            cbSpecialCaption = _bSpecialCaption
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    Friend Sub New(ByVal _nType As Integer, ByVal _sQuestion As String)
        InitializeComponent()
        Try
            cbType = False
            cRtbMsg.Text = _sQuestion
            ' The button labels are swapped compared with message mode: Details reads Yes and OK
            ' reads No.
            cBtnDetails.Text = csLangString14
            cBtnOK.Text = csLangString04

            SetIcon(_nType)
            cbSpecialCaption = True
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub SetIcon(ByVal _nType As Integer)
        Try
            ' enError and enCritical share the error icon and differ only in caption. Any other value
            ' leaves no icon and the designer caption.
            Select Case _nType
                Case enErrType.enInfo
                    Me.cLabImage.Image = Drawing.SystemIcons.Information.ToBitmap
                    Me.Text = csLangString02(0)
                Case enErrType.enError
                    Me.cLabImage.Image = Drawing.SystemIcons.Error.ToBitmap
                    Me.Text = csLangString02(1)
                Case enErrType.enWarning 'Warning
                    Me.cLabImage.Image = Drawing.SystemIcons.Warning.ToBitmap
                    Me.Text = csLangString02(2)
                Case enErrType.enCritical
                    Me.cLabImage.Image = Drawing.SystemIcons.Error.ToBitmap
                    Me.Text = csLangString02(3)
                Case enErrType.enQuestion
                    Me.cLabImage.Image = Drawing.SystemIcons.Question.ToBitmap
                    Me.Text = csLangString02(4)
            End Select
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub cBtnDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cBtnDetails.Click
        Try
            If cbType Then
                ' The height acts as the toggle state. For example, starting at 151 the test
                ' fails, so the form grows to 270 and the pane appears. At 270 the test passes, so
                ' the form returns to 151. Any new layout height has to stay on the correct side
                ' of 200.
                If Me.Height > 200 Then
                    Me.Height = 151
                    Me.cRtbLong.Visible = False
                    Me.cBtnDetails.Text = csLangString05
                Else
                    Me.Height = 270
                    Me.cRtbLong.Visible = True
                    Me.cBtnDetails.Text = csLangString19
                End If
            Else
                ' In question mode, "Yes" is reported as OK.
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Hide()
            End If

        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, False)
        End Try
    End Sub

    Private Sub cBtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cBtnOK.Click
        Try
            ' The checkbox is checked first. With it visible, the result is Yes or No even when
            ' cbType is True.
            If Me.cChbDontShow.Visible Then
                If Me.cChbDontShow.Checked = True Then
                    Me.DialogResult = Windows.Forms.DialogResult.Yes
                Else
                    Me.DialogResult = Windows.Forms.DialogResult.No
                End If
            ElseIf cbType Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Else
                ' In question mode the "No" button reports Cancel, the same result that Escape
                ' produces.
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
            Me.Hide()
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, False)
        End Try
    End Sub
    Private Sub frmMessage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Reset every time the form loads, so a window left minimized or maximized reopens at
            ' its normal size.
            Me.WindowState = FormWindowState.Normal
            If Not cbSpecialCaption Then Me.Text = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + " Error"
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The handler is attached to each control as well as the form, because the focused control
    ''' receives the key.
    ''' </summary>
    Private Sub frmMessage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, cRtbMsg.KeyDown, cRtbLong.KeyDown, _
    cBtnOK.KeyDown, cBtnDetails.KeyDown, cChbDontShow.KeyDown
        Try
            If e.KeyCode = System.Windows.Forms.Keys.Escape Then
                ' Escape gives Cancel in every mode and ignores the checkbox.
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Hide()
            End If
        Catch ex As Exception
            ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub


End Class
