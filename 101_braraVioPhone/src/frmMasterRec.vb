' Collects values for a new record in a configured master table and saves them through the
' database layer. On load it builds one ctlRec input row per entry of
' recSaveTable.cMasterTableFormCollection in a single-column table layout. It also routes each
' row's Enter and Escape callbacks to the OK and Cancel paths, and shrinks the form when there are
' three or fewer rows. OK gathers each row's id, type and values into a collection for AddRecord,
' and only a successful save closes the form with DialogResult.OK. recSaveTable must be filled in
' before the form loads, since Load reads it.
Option Explicit On
Option Strict On

Imports System.Reflection
Imports braraVio.Communication
Imports braraVio.Database

Friend Class frmMasterRec
    Private Const gcMod As String = "frmMasterRec"
    Dim oControls As Collection
    ''' <summary>
    ''' Only DoSave uses this, as the row currently being read.
    ''' </summary>
    Dim oControl As ctlRec

#Region "public"
    ''' <summary>
    ''' LoadControls builds rows from cMasterTableFormCollection and DoSave writes to mastertable.
    ''' </summary>
    Friend recSaveTable As clsConfiguration.rSaveTable


#End Region


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        DoOK()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DoCancel()
    End Sub

    Private Sub DoCancel()
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            ErrorAction(MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub DoOK()
        Try
            If DoSave() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                ' On failure the form stays open, so the values can be corrected or the dialog
                ' cancelled.
                MsgBox(myApp.Lang.Text(109, "New record could not be added."))
            End If
        Catch ex As Exception
            ErrorAction(MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub


    Private Sub LoadControls()
        Try
            Dim oInputControl As clsConfiguration.rInputRecord
            Dim bMulti As Boolean
            Dim iRow As Integer
            Dim iCalcH As Integer

            tblRows.Controls.Clear()
            tblRows.ColumnCount = 0
            tblRows.RowCount = 0

            ' More than three fields passes bMulti as True to every ctlRec and keeps the panel
            ' height; three or fewer shrinks the form below.
            If recSaveTable.cMasterTableFormCollection.Count > 3 Then
                bMulti = True
            End If
            tblRows.ColumnCount = 1
            iRow = 0
            For Each oInputControl In recSaveTable.cMasterTableFormCollection
                tblRows.RowCount += 1
                ' The row index follows the collection order, so DoSave later reads the fields in
                ' that same order.
                tblRows.Controls.Add(New ctlRec(oInputControl.name, oInputControl.name, oInputControl.type, bMulti), 0, iRow)
                iRow += 1
            Next

            'configure enter keys
            For Each oRecControl As ctlRec In tblRows.Controls
                ' Delegates let Enter or Escape inside a row act like the OK and Cancel buttons.
                oRecControl.EscapeEvent = AddressOf DoCancel
                oRecControl.EnterEvent = AddressOf DoOK
            Next

            If Not bMulti Then
                ' iCalcH becomes the height the panel lost: with a panel of 300 and a table of
                ' 120, the new height is 130 and iCalcH is 170, so the line, both buttons and the
                ' form move up by 170.
                iCalcH = pRows.Height
                pRows.Height = tblRows.Height + 10
                iCalcH = iCalcH - pRows.Height
                gbxLine.Top -= iCalcH
                btnOK.Top -= iCalcH
                btnCancel.Top -= iCalcH
                Me.Height -= iCalcH
            End If

        Catch ex As Exception
            ErrorAction(MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub frmMasterRec_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sForm As String
        Dim sTableTitle As String
        Try
            Call LoadControls()

            If Not myApp.Lang Is Nothing Then
                myApp.Lang.TranslateForm(Me)

                sForm = myApp.Lang.Text(110, "Neuer Datensatz in Tabelle {0}")
                sTableTitle = myApp.oDatabase.GetTableTitle(recSaveTable.mastertable)
                ' Without a table title the translated caption stays.
                If sTableTitle <> "" Then
                    Me.Text = String.Format(sForm, sTableTitle)
                End If
            End If
        Catch ex As Exception
            ErrorAction(MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Function DoSave() As Boolean
        Dim bRes As Boolean = False
        Dim val As clsDbSql.rFieldToAdd
        Dim col As New Collection
        Dim iEnum As System.Collections.IEnumerator

        Try

            iEnum = tblRows.Controls.GetEnumerator

            Do While iEnum.MoveNext
                ' The cast relies on LoadControls adding only ctlRec rows to tblRows.
                oControl = CType(iEnum.Current, ctlRec)

                val.sName = oControl.Id
                val.sType = oControl.FieldTyp
                ' Text and boolean results are both sent, together with the field type.
                val.sValue = oControl.TextResult
                val.bValue = oControl.BoolResult
                col.Add(val)
            Loop
            ' With no rows nothing is saved and the result stays False, so DoOK shows its failure
            ' message.
            If col.Count > 0 Then
                bRes = myApp.oDatabase.AddRecord(CStr(recSaveTable.mastertable), col)
            End If
        Catch ex As Exception
            ErrorAction(MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            bRes = False
        End Try
        DoSave = bRes
        col = Nothing
    End Function

    ''' <summary>
    ''' Handles both the form and the OK button, so Escape cancels and Return confirms.
    ''' </summary>
    Private Sub frmMasterRec_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, btnOK.KeyDown
        Try
            If e.KeyCode = Keys.Escape Then
                DoCancel()
            ElseIf e.KeyCode = Keys.Return Then
                DoOK()
            End If
        Catch ex As Exception
            ErrorAction(MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The Cancel button reacts only to Escape.
    ''' </summary>
    Private Sub btnCancel_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnCancel.KeyDown
        Try
            If e.KeyCode = Keys.Escape Then
                DoCancel()
            End If
        Catch ex As Exception
            ErrorAction(MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub


End Class
