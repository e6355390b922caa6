''' <summary>
''' formular damit neue nummer zugewiesen werden kann
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class frmIncomingDef
    Private Const gcMod = "frmIncomingDef"
    ''' <summary>
    ''' m_bActive, m_sNumber and m_sName are in/out values: the caller sets them before showing the
    ''' form, Load copies them into the controls, and only OK writes them back.
    ''' </summary>
    Friend m_bActive As Boolean
    Friend m_sNumber As String
    Friend m_sName As String

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Escape acts like the Cancel button and leaves the fields unchanged.
    ''' </summary>
    Private Sub frmIncomingDef_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub frmIncomingDef_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.tbNumber.Text = Me.m_sNumber
        Me.tbName.Text = Me.m_sName
        Me.chbActiv.Checked = Me.m_bActive
        ' KeyPreview lets the form's KeyUp see Escape while a child control has focus.
        Me.KeyPreview = True
        myApp.Lang.TranslateForm(Me)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Both fields are required; when both are empty, focus goes to the number first, and the
        ' dialog stays open.
        If Me.tbNumber.Text = "" Or Me.tbName.Text = "" Then
            MsgBox(myApp.Lang.Text(80, "Please enter a value!"), MsgBoxStyle.Exclamation)
            If Me.tbNumber.Text = "" Then
                Me.tbNumber.Focus()
                Exit Sub
            ElseIf Me.tbName.Text = "" Then
                Me.tbName.Focus()
                Exit Sub
            End If
        Else
            ' The fields are overwritten only with valid input, together with DialogResult OK.
            Me.m_sNumber = Me.tbNumber.Text
            Me.m_sName = Me.tbName.Text
            Me.m_bActive = Me.chbActiv.Checked
            Me.DialogResult = Windows.Forms.DialogResult.OK

            Me.Close()
        End If
    End Sub
End Class
