''' <summary>
''' Shows the forms of the COM add-on modelessly on the message loop of the program that created it
''' (the CRM client), and reports through MessageLoopExit when the last of its forms is closed. Forms
''' still open when that program ends are disposed with it.
''' </summary>
Friend Class FormManager

    Friend Event MessageLoopExit()

    Private ReadOnly mForms As New List(Of Form)

    Friend Sub New(ByVal frm As Form)
        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf Host_Exit
        AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf Host_Exit
        ShowForm(frm)
    End Sub

    Friend Sub ShowForm(ByVal frm As Form)
        If Not mForms.Contains(frm) Then
            mForms.Add(frm)
            AddHandler frm.FormClosed, AddressOf Form_FormClosed
        End If
        frm.Show()
        frm.Activate()
    End Sub

    Private Sub Host_Exit(ByVal sender As Object, ByVal e As EventArgs)
        For Each frm As Form In mForms.ToArray()
            frm.Dispose()
        Next
    End Sub

    Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        Dim frm As Form = CType(sender, Form)
        RemoveHandler frm.FormClosed, AddressOf Form_FormClosed
        mForms.Remove(frm)
        If mForms.Count = 0 Then
            RaiseEvent MessageLoopExit()
        End If
    End Sub

End Class
