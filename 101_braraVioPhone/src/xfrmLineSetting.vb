' A dialog edits the dialing rules for a phone line: whether to strip the local or long-distance
' area code, strip leading characters, or add a prefix. LoadConfig fills the controls from
' configuration keys at load time, and SaveConfig writes them back only when OK is clicked. Flags
' are stored as "1" or "0" strings and the two texts are stored verbatim. The line name passed to
' the constructor appears only in the window title, because the keys do not include it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class xfrmLineSetting
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set in the constructor before the form loads, so ImproveLooks can append it to the title.
    ''' </summary>
    Private sLine As String
    Private Const gcMod As String = "frmLineSetting"

    ''' <summary>
    ''' Each flag defaults to "0" when missing, so an absent key leaves its box unchecked. Assigning
    ''' Checked raises CheckedChanged when the value changes, which keeps each textbox's Enabled
    ''' state matched to its box.
    ''' </summary>
    Private Sub LoadConfig()
        Try
            If myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_RemoveAreaCodeLocalFlag", "0") = "1" Then
                cbRemoveAreaLocal.Checked = True
                ' Both branches fill the current-prefix label, so the prefix shows whether or not
                ' the option is on.
                lblRemLocalCurrent.Text = modPhoneNum.getLocalPrefix()
            Else
                cbRemoveAreaLocal.Checked = False
                lblRemLocalCurrent.Text = modPhoneNum.getLocalPrefix
            End If
            If myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_RemoveAreaCodeRemoteFlag", "0") = "1" Then
                cbRemoveAreaNoLocal.Checked = True
                lblRemLongCurrent.Text = modPhoneNum.getLongPrefix
            Else
                cbRemoveAreaNoLocal.Checked = False
                lblRemLongCurrent.Text = modPhoneNum.getLongPrefix
            End If
            If myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_RemoveFirstFlag", "0") = "1" Then
                cbRemoveFirst.Checked = True
            Else
                cbRemoveFirst.Checked = False
            End If
            If myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_AddPrefixFlag", "0") = "1" Then
                cbAddPrefix.Checked = True

            Else
                cbAddPrefix.Checked = False
            End If

            ' The texts load regardless of their flags and default to empty.
            tbRemoveFirst.Text = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_FirstToRemove", "")
            tbAddPrefix.Text = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_PrefixToAdd", "")
        Catch ex As System.Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' The line name is stored before InitializeComponent, and it is only read later in the Load
    ''' handler.
    ''' </summary>
    Friend Sub New(ByVal sLineName As String)
        MyBase.New()

        sLine = sLineName
        'This call is required by the Windows Form Designer.
        InitializeComponent()


    End Sub

    ''' <summary>
    ''' Escape closes the dialog like Cancel, without calling SaveConfig.
    ''' </summary>
    Private Sub frmLineSetting_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape
                DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me.Close()
        End Select
    End Sub
    ''' <summary>
    ''' Translation runs before ImproveLooks so that the measured widths and the title are the
    ''' translated ones. LoadConfig runs last.
    ''' </summary>
    Private Sub frmLineSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            myApp.Lang.TranslateForm(Me)

            Call ImproveLooks()

            Call LoadConfig()

        Catch ex As System.Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try

	
	End Sub
	
	Private Sub ImproveLooks()
		Dim iWidth As Integer
		
		
		

        Try
            Me.Text = Me.Text & " " & sLine

            ' Places the current-prefix label 4 px past the caption's width, ignoring the
            ' caption's X. For example, a caption 120 px wide puts the label at 124.
            iWidth = lRemoveAreaLocal.Size.Width
            lblRemLocalCurrent.Left = iWidth + 4

            iWidth = lRemoveAreaNoLocal.Size.Width
            lblRemLongCurrent.Left = iWidth + 4

            ' Here X is included. For example, a checkbox at X 12 that is 100 px wide puts the
            ' textbox at 116, and a textbox 40 px wide puts lRemoveFirst at 112 + 40 + 8 = 160.
            iWidth = cbAddPrefix.Size.Width + cbAddPrefix.Location.X
            tbAddPrefix.Left = iWidth + 4
            iWidth = cbRemoveFirst.Size.Width + cbRemoveFirst.Location.X
            tbRemoveFirst.Left = iWidth + 4
            lRemoveFirst.Left = iWidth + tbRemoveFirst.Width + 8

        Catch ex As System.Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try

	
	End Sub

    ''' <summary>
    ''' The text can be edited only while its option is checked.
    ''' </summary>
    Private Sub cbRemoveFirst_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbRemoveFirst.CheckedChanged
        tbRemoveFirst.Enabled = cbRemoveFirst.Checked
    End Sub


    Private Sub cbAddPrefix_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbAddPrefix.CheckedChanged
        tbAddPrefix.Enabled = cbAddPrefix.Checked
    End Sub

    ''' <summary>
    ''' Mirrors LoadConfig's keys and "1"/"0" encoding. Text values are saved even when their option
    ''' is unchecked, so they come back on the next load.
    ''' </summary>
    Private Sub SaveConfig()
        Try
            If cbRemoveAreaLocal.Checked = True Then

                myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_RemoveAreaCodeLocalFlag", "1")

            Else
                myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_RemoveAreaCodeLocalFlag", "0")
            End If
            If cbRemoveAreaNoLocal.Checked = True Then

                myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_RemoveAreaCodeRemoteFlag", "1")
            Else
                myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_RemoveAreaCodeRemoteFlag", "0")
            End If

            If cbRemoveFirst.Checked = True Then

                myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_RemoveFirstFlag", "1")
            Else
                myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_RemoveFirstFlag", "0")
            End If

            If cbAddPrefix.Checked = True Then

                myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_AddPrefixFlag", "1")
            Else
                myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_AddPrefixFlag", "0")
            End If

            myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_FirstToRemove", tbRemoveFirst.Text)
            myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_PrefixToAdd", tbAddPrefix.Text)
        Catch ex As System.Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' SaveConfig catches its own errors, so a failed save still closes the dialog with OK.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK_Button.Click
        Try
            Call SaveConfig()

            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As System.Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Closes with Cancel, leaving configuration untouched.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel_Button.Click
        Try
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As System.Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Sub

End Class
