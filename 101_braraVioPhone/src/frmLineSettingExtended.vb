''' <summary>
''' Dialog to set the Global Call Options (e.g. International prefix, National prefix)
''' </summary>
Friend Class frmLineSettingExtended

    ''' <summary>
    ''' Module name constant for this form.
    ''' </summary>
    Const gcMod As String = "frmLineSettingExtended"

    ''' <summary>
    ''' Name of the line this dialog was opened for. It is only used to extend the window caption.
    ''' </summary>
    Private sLine As String

#Region "   Windows Form Designer generated code "

    ''' <summary>
    ''' Stores the line name before the form is shown, because the Load handler appends it to the
    ''' caption.
    ''' </summary>
    Friend Sub New(ByVal sLineName As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        sLine = sLineName

    End Sub

#End Region

    ''' <summary>
    ''' Fills every text box from the modPhoneNum getters, then sets whether the digits box is
    ''' enabled. Reading goes through modPhoneNum, while SaveConfig writes the configuration keys
    ''' directly.
    ''' </summary>
    Private Sub LoadConfig()
        Try
            '-> telephone system
            tbPhoneOutPrefix.Text = modPhoneNum.getOutPrefix
            tbPhoneDigits.Text = modPhoneNum.getNumLenForUseOutPrefix
            '-> location
            tbLocationAreaPrefix.Text = modPhoneNum.getAreaCodeAllString
            tbLocationCountryPrefix.Text = modPhoneNum.getCountryCode
            tbLocationInterPrefix.Text = modPhoneNum.getInternationalPrefix

            tbPhoneInFilterCut.Text = modPhoneNum.getInFilterCut
            tbPhoneInFilterAdd.Text = modPhoneNum.getInFilterAdd
            tbPhoneOutFilterCut.Text = modPhoneNum.getOutFilterCut
            tbPhoneOutFilterAdd.Text = modPhoneNum.getOutFilterAdd

            ' The digit count only matters when an outside-line prefix exists. For example, prefix
            ' "0" enables the box and an empty prefix disables it. The same rule runs again when
            ' the prefix box loses focus.
            If IsPbx(tbPhoneOutPrefix.Text) = True Then
                tbPhoneDigits.Enabled = True
            Else
                tbPhoneDigits.Enabled = False
            End If


        Catch ex As Exception
            ' Errors are reported through ErrorAction and not rethrown. The form still opens, with
            ' the boxes filled before the failure.
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub frmLineSettingExtended_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The line name is appended after translation, so it follows the translated caption.
            myApp.Lang.TranslateForm(Me)
            Text = Text & " " & sLine
            LoadConfig()
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Normalises the prefix with GetNumberString, then re-checks IsPbx. Clearing the prefix
    ''' therefore greys out the digits box straight away.
    ''' </summary>
    Private Sub tbPhoneOutPrefix_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPhoneOutPrefix.LostFocus
        tbPhoneOutPrefix.Text = GetNumberString(tbPhoneOutPrefix.Text, False)
        If IsPbx(tbPhoneOutPrefix.Text) = True Then
            tbPhoneDigits.Enabled = True
        Else
            tbPhoneDigits.Enabled = False
        End If
    End Sub

    Private Sub tbPhoneDigits_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPhoneDigits.LostFocus
        ' Each LostFocus handler rewrites its box through GetNumberString(..., False). Values are
        ' normalised as the user leaves a field, before SaveConfig reads them.
        tbPhoneDigits.Text = GetNumberString(tbPhoneDigits.Text, False)
    End Sub

    Private Sub tbPhoneInFilterCut_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPhoneInFilterCut.LostFocus
        tbPhoneInFilterCut.Text = GetNumberString(tbPhoneInFilterCut.Text, False)
    End Sub

    Private Sub tbPhoneInFilterAdd_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPhoneInFilterAdd.LostFocus
        tbPhoneInFilterAdd.Text = GetNumberString(tbPhoneInFilterAdd.Text, False)
    End Sub

    Private Sub tbPhoneOutFilterCut_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPhoneOutFilterCut.LostFocus
        tbPhoneOutFilterCut.Text = GetNumberString(tbPhoneOutFilterCut.Text, False)
    End Sub

    Private Sub tbPhoneOutFilterAdd_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPhoneOutFilterAdd.LostFocus
        tbPhoneOutFilterAdd.Text = GetNumberString(tbPhoneOutFilterAdd.Text, False)
    End Sub

    Private Sub tbLocationAreaPrefix_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbLocationAreaPrefix.LostFocus
        tbLocationAreaPrefix.Text = GetNumberString(tbLocationAreaPrefix.Text, False)
    End Sub

    Private Sub tbLocationInterPrefix_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbLocationInterPrefix.LostFocus
        tbLocationInterPrefix.Text = GetNumberString(tbLocationInterPrefix.Text, False)
    End Sub

    Private Sub tbLocationCountryPrefix_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbLocationCountryPrefix.LostFocus
        tbLocationCountryPrefix.Text = GetNumberString(tbLocationCountryPrefix.Text, False)
    End Sub

    ''' <summary>
    ''' Treats any non-empty prefix as a PBX; no other test is made. For example, "9" gives True,
    ''' and "" or Nothing gives False because Len returns 0 for both.
    ''' </summary>
    Private Function IsPbx(ByVal sNumber As String) As Boolean
        Dim bIsPbx As Boolean = False

        '-> For Trius ACTAPI
        If Len(sNumber) > 0 Then
            bIsPbx = True
        End If
        Return bIsPbx
    End Function

    ''' <summary>
    ''' Writes each box's current text under a PELDEVEX_UserSettings key. The digit count is saved
    ''' even while its box is disabled.
    ''' </summary>
    Private Sub SaveConfig()
        Try
            '-> telephone system
            myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_OutPrefix", tbPhoneOutPrefix.Text)
            myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_UseOutPrefixIfNumLenIs", tbPhoneDigits.Text)
            '-> Filters
            myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_InFilterCut", tbPhoneInFilterCut.Text)
            myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_InFilterAdd", tbPhoneInFilterAdd.Text)
            myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_OutFilterCut", tbPhoneOutFilterCut.Text)
            myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_OutFilterAdd", tbPhoneOutFilterAdd.Text)
            '-> location
            myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_AreaLocalCode", tbLocationAreaPrefix.Text)
            myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_InternationalPrefix", tbLocationInterPrefix.Text)
            myApp.oConfiguration.SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_CountryCode", tbLocationCountryPrefix.Text)
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            ' Saving comes before DialogResult is set, so the caller sees OK only after the values
            ' are written or reported as failed.
            SaveConfig()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            ' Cancel writes nothing; edits made in the boxes are discarded.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Escape acts like Cancel. The handler is attached to the form and to each control, so it
    ''' reacts whichever of them has focus.
    ''' </summary>
    Private Sub frmLineSettingExtended_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp, tbLocationCountryPrefix.KeyUp, tbLocationInterPrefix.KeyUp, tbLocationAreaPrefix.KeyUp, tbPhoneDigits.KeyUp, tbPhoneOutPrefix.KeyUp, btnCancel.KeyUp, btnOK.KeyUp, tbPhoneOutFilterCut.KeyUp, tbPhoneOutFilterAdd.KeyUp, tbPhoneInFilterCut.KeyUp, tbPhoneInFilterAdd.KeyUp
        If e.KeyCode = Windows.Forms.Keys.Escape Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

End Class
