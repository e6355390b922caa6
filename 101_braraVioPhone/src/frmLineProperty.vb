''' <summary>
''' Shows a read-only dialog listing the current phone line's capabilities, titled with the line
''' name. On load, LoadLineProperty reads the shared line info and gets six localized row labels
''' from getNamesOfProperties. It builds one value per row and fills a two-column list with them.
''' Escape and the OK button both close the dialog with DialogResult.OK, and caught exceptions are
''' passed to ErrorAction.
''' </summary>
Friend Class frmLineProperty
    Private Const gcMod As String = "frmLineProperty"
    ''' <summary>
    ''' Label index i matches value index i in LoadLineProperty, so the order of text ids 27 to 32
    ''' sets the row order. Returns Nothing if a lookup throws.
    ''' </summary>
    Private Function getNamesOfProperties() As String()
        Dim myList(5) As String
        Dim mRes() As String = Nothing
        Try
            myList(0) = myApp.Lang.Text(27, "")
            myList(1) = myApp.Lang.Text(28, "")
            myList(2) = myApp.Lang.Text(29, "")
            myList(3) = myApp.Lang.Text(30, "")
            myList(4) = myApp.Lang.Text(31, "")
            myList(5) = myApp.Lang.Text(32, "")
            mRes = myList

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
        Return mRes
    End Function
    ''' <summary>
    ''' Escape gives the same result as clicking OK.
    ''' </summary>
    Private Sub frmLineProperty_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Windows.Forms.Keys.Escape Then
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub
    Private Sub frmLineProperty_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        LoadLineProperty()
    End Sub
    Private Sub LoadLineProperty()
        Dim i As Integer
        Dim sName As String
        Dim mPropertyNames() As String
        Dim myList(6) As String
        Try
            With myApp.oPhoneFunctions.sctLineInfo : sName = .sLineName : End With
            Me.Text = sName
            mPropertyNames = getNamesOfProperties()
            ' The numeric counts are implicitly converted to strings for display.
            myList(0) = myApp.oPhoneFunctions.sctLineInfo.nMaxCallNum
            myList(1) = myApp.oPhoneFunctions.sctLineInfo.nMaxHoldNum
            ' Rows 2 to 5 show text 34 when the matching count is above zero, else text 35; one
            ' transfer count sets both rows 3 and 4.
            If myApp.oPhoneFunctions.sctLineInfo.nMaxHoldNum > 0 Then
                myList(2) = myApp.Lang.Text(34, "")
            Else
                myList(2) = myApp.Lang.Text(35, "")
            End If

            If myApp.oPhoneFunctions.sctLineInfo.nMaxTransferNum > 0 Then
                myList(3) = myApp.Lang.Text(34, "")
                myList(4) = myApp.Lang.Text(34, "")
            Else
                myList(3) = myApp.Lang.Text(35, "")
                myList(4) = myApp.Lang.Text(35, "")
            End If

            If myApp.oPhoneFunctions.sctLineInfo.nMaxConferenceNum > 0 Then
                myList(5) = myApp.Lang.Text(34, "")
            Else
                myList(5) = myApp.Lang.Text(35, "")
            End If


            If myList Is Nothing = False Then
                For i = 0 To 5
                    Dim x As String
                    ' If getNamesOfProperties returned Nothing, this indexing throws and the Catch
                    ' handles it.
                    x = mPropertyNames(i)
                    ' Pads short labels with spaces to 40 characters; an 11-character label gains
                    ' 29 spaces, and longer labels are left as they are.
                    Do While Len(x) < 40
                        x = x & " "
                    Loop
                    ListViewInfo.Items.Add(x)
                Next i
                Dim r As Integer = 0
                ' Relies on the first loop having added rows 0 to 5 in order, so row r gets value
                ' r.
                For r = 0 To 5
                    ListViewInfo.Items(r).SubItems.Add(myList(r))
                Next r
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
End Class
