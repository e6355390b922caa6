''' <summary>
''' Shows a modal dialog that collects a database path, user name and password, checks that the file
''' exists, and tries to open it through the shared database object. The caller sets m_sPath,
''' m_sUser and m_sPwd before showing the dialog and reads m_bResult afterwards. Only a successful
''' open sets m_bResult to True; Cancel and Escape set it to False.
''' </summary>
Friend Class frmOpenDatabaseDlg
    Private Const gcMod As String = "frmOpenDatabaseDlg"

    Friend m_sPath As String
    Friend m_sUser As String
    Friend m_sPwd As String
    Friend m_bResult As Boolean


    Private Sub frmOpenDatabaseDlg_Load( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
            Handles MyBase.Load

        modMain.myApp.Lang.TranslateForm(Me)
        ' KeyPreview lets the form's KeyUp handler see Escape even while a text box has focus.
        Me.KeyPreview = True

        txtPath.Text = m_sPath
        txtUser.Text = m_sUser
        txtPwd.Text = m_sPwd
    End Sub

    Private Sub btnOk_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
            Handles btnOk.Click

        Dim iRetCode As Integer

        If txtPath.Text = "" Then
            modTools.WarningMessage( _
                modMain.myApp.Lang.Text(87, "Please enter the file name and path of an existing database."))
            Exit Sub
        End If

        ' Dir$ returns an empty string when no file matches the path, so a missing database is
        ' rejected before any open attempt.
        If Dir$(txtPath.Text) = "" Then
            modTools.WarningMessage(modMain.myApp.Lang.Text(88, "File not found: ") + txtPath.Text)
            Exit Sub
        End If

        ' A return of zero means the database opened. Any other value is an error code that the
        ' Select below turns into a message, and the dialog stays open for another try.
        iRetCode = modMain.myApp.oDatabase.OpenDatabaseOrReturn(txtPath.Text, txtUser.Text, txtPwd.Text)

        If iRetCode <> 0 Then
            Select Case iRetCode
                Case -2147217357, -2147217360
                    modTools.WarningMessage(modMain.myApp.Lang.Text(90, "Invalid user name: ") + txtUser.Text)
                    Exit Sub
                Case -2147217359, -2147217358
                    modTools.WarningMessage(modMain.myApp.Lang.Text(91, "Invalid password."))
                    Exit Sub
                Case -2147217311
                    modTools.WarningMessage(modMain.myApp.Lang.Text(90, "Invalid user name: ") + txtUser.Text)
                    Exit Sub
                Case Else
                    modTools.WarningMessage(modMain.myApp.Lang.Text(89, "Registration with the database not possible "))
                    Exit Sub
            End Select
        End If

        m_bResult = True
        Me.Close()

    End Sub

    Private Sub btnCancel_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
            Handles btnCancel.Click

        m_bResult = False

        Me.Close()

    End Sub

    Private Sub frmOpenDatabaseDlg_KeyUp( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyEventArgs) _
            Handles Me.KeyUp

        If e.KeyCode = System.Windows.Forms.Keys.Escape Then
            m_bResult = False
            Me.Close()
        End If

    End Sub

    Private Sub btnPath_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
            Handles btnPath.Click

        ' TrimEnd drops the trailing separator, so "...(*.odb)|*.odb|" becomes "...(*.odb)|*.odb"
        ' and the filter holds only whole description and pattern pairs.
        OpenFileDialog1.Filter = modMain.myApp.Lang.Text(86, "braraVio 3.0 Databases (*.odb)|*.odb|").TrimEnd("|"c)

        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtPath.Text = OpenFileDialog1.FileName
        End If

    End Sub

End Class
