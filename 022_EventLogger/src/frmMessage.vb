' A message dialog that shows a short text, an optional long text behind a toggle button, and an
' icon and caption picked by a type code. It can also ask a question with Yes and No buttons. Each
' constructor fills the controls and sets two flags: cbType chooses message or question behaviour
' for the buttons, and cbSpecialCaption decides whether the Load handler keeps the caption. Each
' button and the Escape key set DialogResult and then hide the form instead of closing it.
Imports System.Reflection

Public Class frmMessage

    ''' <summary>
    ''' Window captions indexed by SetIcon, 0 for information through 4 for question, so this order
    ''' must match the cases there.
    ''' </summary>
    Public csLangString02() As String = {"Information", "Error", "Warning", "Critical Error", "Question"}
    Public csLangString03 As String = "OK"
    Public csLangString04 As String = "No"
    Public csLangString05 As String = "Details"
    Public csLangString06 As String = "Ready"
    Public csLangString14 As String = "Yes"
    Public csLangString19 As String = "Hide"
    ''' <summary>
    ''' True in message mode, where Details toggles the long text and OK returns OK; False in
    ''' question mode, where the Details button acts as Yes and the OK button as No.
    ''' </summary>
    Private cbType As Boolean
    ''' <summary>
    ''' While False, the Load handler overwrites whatever caption SetIcon or a constructor set.
    ''' </summary>
    Private cbSpecialCaption As Boolean = False


    ''' <summary>
    ''' cbSpecialCaption stays False here, so the type caption from SetIcon is replaced on Load. An
    ''' empty long message hides the Details button, since there is nothing to expand.
    ''' </summary>
    Public Sub New(ByVal _nType As Integer, ByVal _sShortMessage As String, ByVal _sLongMessage As String)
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
            SetIcon(_nType)
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True, modEventLoggerEnums.EventLogGroup.Default)
        End Try
    End Sub


    ''' <summary>
    ''' Uses fixed type code 1 for the icon. Its caption is then replaced by _sCaptionString, which
    ''' Load keeps because cbSpecialCaption becomes True.
    ''' </summary>
    Public Sub New(ByVal _sShortMessage As String, ByVal _sLongMessage As String, ByVal _sCaptionString As String)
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
            SetIcon(1)
            ' Must come after SetIcon, because SetIcon writes its own caption and would otherwise
            ' overwrite this one.
            Me.Text = _sCaptionString
            cbSpecialCaption = True
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True, modEventLoggerEnums.EventLogGroup.Default)
        End Try
    End Sub

    ''' <summary>
    ''' Showing the checkbox changes what OK returns: Yes if it is checked, No if not, never OK.
    ''' </summary>
    Public Sub New(ByVal _nType As Integer, ByVal _sShortMessage As String, ByVal _sLongMessage As String, ByVal _sDoNotShowMessage As String, ByVal _bSpecialCaption As Boolean)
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
            ' The caller decides whether Load replaces the caption that SetIcon picked.
            cbSpecialCaption = _bSpecialCaption
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True, modEventLoggerEnums.EventLogGroup.Default)
        End Try
    End Sub

    ''' <summary>
    ''' Question mode: the Details button is relabelled Yes and returns OK, and the OK button is
    ''' relabelled No and returns Cancel. The long text box is never filled here.
    ''' </summary>
    Public Sub New(ByVal _nType As Integer, ByVal _sQuestion As String)
        InitializeComponent()
        Try
            cbType = False
            cRtbMsg.Text = _sQuestion
            cBtnDetails.Text = csLangString14
            cBtnOK.Text = csLangString04
            SetIcon(_nType)
            cbSpecialCaption = True
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True, modEventLoggerEnums.EventLogGroup.Default)
        End Try
    End Sub

    Public Sub New(ByVal _nType As Integer, ByVal _sShortMessage As String, ByVal _sLongMessage As String, ByVal _sCaption As String)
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
            SetIcon(_nType)
            Me.Text = _sCaption
            cbSpecialCaption = True
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True, modEventLoggerEnums.EventLogGroup.Default)
        End Try
    End Sub


    ''' <summary>
    ''' Sets the system icon and the caption for a type code; critical reuses the error icon. An
    ''' unknown code leaves both unchanged.
    ''' </summary>
    Private Sub SetIcon(ByVal _nType As Integer)
        Try
            Select Case _nType
                Case enErrType.enInfo
                    cLabImage.Image = SystemIcons.Information.ToBitmap
                    Me.Text = csLangString02(0)
                Case enErrType.enError
                    cLabImage.Image = SystemIcons.Error.ToBitmap
                    Me.Text = csLangString02(1)
                Case enErrType.enWarning
                    cLabImage.Image = SystemIcons.Warning.ToBitmap
                    Me.Text = csLangString02(2)
                Case enErrType.enCritical
                    cLabImage.Image = SystemIcons.Error.ToBitmap
                    Me.Text = csLangString02(3)
                Case enErrType.enQuestion
                    cLabImage.Image = SystemIcons.Question.ToBitmap
                    Me.Text = csLangString02(4)

                Case Else

            End Select
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True, modEventLoggerEnums.EventLogGroup.Default)
        End Try
    End Sub

    Private Sub cBtnDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cBtnDetails.Click
        Try
            If cbType = True Then
                ' A height above 200 counts as expanded. For example, from 151 a click grows the
                ' form to 270, shows the long text and labels the button Hide; the next click
                ' shrinks it back to 151.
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
                ' In question mode this button is the Yes answer.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Hide()
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, False, modEventLoggerEnums.EventLogGroup.Default)
        End Try
    End Sub

    Private Sub cBtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cBtnOK.Click
        Try
            ' The checkbox takes priority over cbType, so a form built with the checkbox never
            ' returns OK or Cancel from this button.
            If cChbDontShow.Visible = True Then
                If cChbDontShow.Checked = True Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.Yes
                Else
                    Me.DialogResult = System.Windows.Forms.DialogResult.No
                End If
            ElseIf cbType = True Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                ' Question mode, where this button is labelled No.
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End If

            Me.Hide()

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, False, modEventLoggerEnums.EventLogGroup.Default)
        End Try
    End Sub

    Private Sub frmMessage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.WindowState = System.Windows.Forms.FormWindowState.Normal
            If cbSpecialCaption = False Then
                ' The caption is the process assembly name plus " Error", whatever the type code,
                ' for example even for information messages.
                Me.Text = Assembly_Name_Get(Assembly_Process_Get()) & " Error"
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True, modEventLoggerEnums.EventLogGroup.Default)
        End Try
    End Sub

    ''' <summary>
    ''' Handled on the form and on each child control so that Escape works whichever control has
    ''' focus. It always returns Cancel, in both modes.
    ''' </summary>
    Private Sub frmMessage_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, cBtnOK.KeyDown, cBtnDetails.KeyDown, cRtbLong.KeyDown, cRtbMsg.KeyDown, cChbDontShow.KeyDown
        Try
            If e.KeyCode = Keys.Escape Then
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me.Hide()
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True, modEventLoggerEnums.EventLogGroup.Default)
        End Try
    End Sub


End Class
