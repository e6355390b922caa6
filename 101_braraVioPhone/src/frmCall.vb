' Dialog that collects the number for an outgoing call, either typed into the text box or taken
' from the second column of an extension list filled from the database on load. Enter, the OK
' button and a double-click on the list all accept through CheckNumber, which normalizes the text
' with GetNumberStringExt, warns and keeps the dialog open on an empty result, and otherwise
' stores it in mNumber before closing with DialogResult OK. The caller reads the Number property
' after the dialog returns.
Option Explicit On

''' <summary>
''' Dialog for outgoing calls
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class frmCall

    Const gcMod As String = "frmCall"

    Private mNumber As String
    Private dbExist As Boolean

    ''' <summary>
    ''' Translate
    ''' </summary>
    Private Sub TranslateMe()
        myApp.Lang.TranslateForm(Me)

        ' The header text set in the designer is passed along with the text id, as with the
        ' literal in CheckNumber's message.
        lvExtension.Columns(0).Text = myApp.Lang.Text(16, lvExtension.Columns(0).Text)
        lvExtension.Columns(1).Text = myApp.Lang.Text(17, lvExtension.Columns(1).Text)
    End Sub

    ''' <summary>
    ''' Number to dial
    ''' </summary>
    Friend Property Number() As String
        Get
            Return mNumber
        End Get
        Set(ByVal Value As String)
            ' Values set from outside are trimmed here, while CheckNumber writes mNumber directly
            ' after its own trim.
            mNumber = Trim(Value)
        End Set
    End Property

    Private Sub frmCall_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        txPhoneNr.Focus()
    End Sub


    Private Sub frmCall_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            TranslateMe()
            LoadDB()
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Load the extension list from the database
    ''' </summary>
    Private Sub LoadDB()

        Dim strColName As String

        ' Without a database the list stays empty and only a typed number can be dialed.
        If myApp.oDatabase.IsDb Then
            ' The configuration decides which column holds the direct-dial numbers, with the
            ' second argument passed as a fallback.
            strColName = myApp.oConfiguration.GetConfigValueC("PELDEVEX_DatabaseSettings.PELDEVEX_DirectDial", "Durchwahl")
            myApp.oDatabase.LoadUserPublicPropertyToListView(lvExtension, strColName)
        End If

    End Sub

    ''' <summary>
    ''' Setup form
    ''' </summary>
    Private Sub frmCall_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' The form is only forced to the center, the foreground and topmost when this application
        ' flag is set.
        If myApp.mSymeMex Then
            Me.CenterToScreen()
            Me.Activate()
            Me.BringToFront()
            Me.TopMost = True
            Me.Select()
        End If
    End Sub

    Private Function CheckNumber() As Boolean
        Dim s As String

        ' The normalized text is written back so the box shows what will be dialed, and the later
        ' trim means a whitespace-only entry counts as empty.
        txPhoneNr.Text = GetNumberStringExt(txPhoneNr.Text)
        s = Trim(txPhoneNr.Text)

        If s = "" Then
            MsgBox(myApp.Lang.Text(18, "No number"), MsgBoxStyle.Exclamation)
            CheckNumber = False
        Else
            mNumber = s
            CheckNumber = True
        End If
    End Function

    ''' <summary>
    ''' This handles key presses from both the text box and the form: character 13 (Enter) accepts
    ''' and 27 (Escape) cancels.
    ''' </summary>
    Private Sub txPhoneNr_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txPhoneNr.KeyPress, Me.KeyPress
        If Asc(e.KeyChar) = 13 Then
            Call OK_Button_Click(sender, Nothing)
        End If
        If Asc(e.KeyChar) = 27 Then
            Call Cancel_Button_Click(sender, Nothing)
        End If
    End Sub

    Private Sub lvExtension_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvExtension.SelectedIndexChanged
        Dim lvi As ListViewItem

        If lvExtension.SelectedItems.Count > 0 Then
            lvi = lvExtension.SelectedItems(0)
        Else
            lvi = Nothing
        End If

        If Not (lvi Is Nothing) Then
            ' SubItems(1) is the list's second column, which holds the number, so each row needs
            ' at least two columns.
            txPhoneNr.Text = lvi.SubItems(1).Text
        End If
    End Sub

    Private Sub lvExtension_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvExtension.MouseDoubleClick
        Dim lvi As ListViewItem

        If lvExtension.SelectedItems.Count > 0 Then
            lvi = lvExtension.SelectedItems(0)
        Else
            lvi = Nothing
        End If

        If Not (lvi Is Nothing) Then
            txPhoneNr.Text = lvi.SubItems(1).Text
            ' A double-click both copies the number and accepts it, closing only if validation
            ' passes.
            If CheckNumber() Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If CheckNumber() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmCall_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub
End Class
