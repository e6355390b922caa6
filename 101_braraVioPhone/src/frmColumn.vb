''' <summary>
''' Lets the user choose which columns of the protocol list are shown. The choice is written to
''' the main form's column table and the list's headers are rebuilt from it.
''' </summary>
Friend Class frmColumn
    Inherits Form

    Private ReadOnly clbColumns As New CheckedListBox
    Private WithEvents OK_Button As New Button
    Private ReadOnly Cancel_Button As New Button
    Private ReadOnly mIndexes As New List(Of Integer)

    Friend Sub New()
        Text = myApp.mainForm.ColumnsToolStripMenuItem.Text.Replace("&", "")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Drawing.Size(240, 260)
        clbColumns.SetBounds(8, 8, 224, 208)
        clbColumns.CheckOnClick = True
        OK_Button.SetBounds(76, 224, 75, 26)
        OK_Button.Text = "OK"
        OK_Button.DialogResult = DialogResult.OK
        Cancel_Button.SetBounds(157, 224, 75, 26)
        Cancel_Button.Text = "Cancel"
        Cancel_Button.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {clbColumns, OK_Button, Cancel_Button})
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        ' The icon column and the hidden DateAndTime column (width 0) are not offered.
        With myApp.mainForm
            For i As Integer = .lvProtocolClomuns.GetLowerBound(0) To .lvProtocolClomuns.GetUpperBound(0)
                If Not .lvProtocolClomuns(i).icon AndAlso .lvProtocolClomuns(i).name <> "DateAndTime" Then
                    mIndexes.Add(i)
                    clbColumns.Items.Add(.lvProtocolClomuns(i).text, .lvProtocolClomuns(i).visible)
                End If
            Next
        End With
    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        Try
            With myApp.mainForm
                For n As Integer = 0 To mIndexes.Count - 1
                    .lvProtocolClomuns(mIndexes(n)).visible = clbColumns.GetItemChecked(n)
                Next
                .SetColumns(False)
            End With
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

End Class
