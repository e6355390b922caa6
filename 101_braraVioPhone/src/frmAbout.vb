Friend Class frmAbout


    Private Sub frmAbout_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub AboutBox1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim output As String

            output = My.Application.Info.ProductName & " "
            ' Chr(13) & Chr(10) is a CR+LF pair, so each part begins on its own line.
            output &= My.Application.Info.Version.ToString & Chr(13) & Chr(10)
            output &= My.Application.Info.Copyright & Chr(13) & Chr(10)
            output &= Chr(13) & Chr(10)
            output &= "Alle Rechte vorbehalten." & Chr(13) & Chr(10) & _
                      "Diese Software ist urheberrechtlich geschützt." & Chr(13) & Chr(10) & _
                      "braraVio ® ist ein eingetragenes Warenzeichen" & Chr(13) & Chr(10) & _
                      "der " & My.Application.Info.CompanyName & "."

            ' Two extra line breaks pad the text below the notice.
            btnBackground.Text = output & Chr(13) & Chr(10) & Chr(13) & Chr(10)
        Catch ex As Exception
            ' If building the text fails, the dialog closes rather than showing partial text.
            Me.Close()
        End Try
    End Sub
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) 
        Me.Close()
    End Sub
End Class
