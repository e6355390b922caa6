Friend Class frmSaveCall
    Private Const gcMod As String = "frmSaveCall"
    ''' <summary>
    ''' Friend, so code outside the form can read it. SelectionChanged sets it to the name selected
    ''' in lbSaveTable after its loop.
    ''' </summary>
    Friend m_sTable As String
    ''' <summary>
    ''' True only while the selected table has displayflag "1" and IsMasterOK returns True for it.
    ''' NoDisplay() is then skipped and YesDisplay() shows lbRecords.
    ''' </summary>
    Friend m_bDisplay As Boolean
    Friend m_sDisplayExp As String
    Friend m_sDisplayVal As String
    Friend m_sDisplayOid As String
    ''' <summary>
    ''' The rSaveTable records from the configuration. LoadTables, SelectTable, SelectionChanged and
    ''' btnAdd_Click each match a record to a list entry by its table name.
    ''' </summary>
    Private m_cSaveTablesCollection As Collection
    Private m_sDefaultTable As String
    ''' <summary>
    ''' Created at declaration, so SelectionChanged can Clear it before any load. Entries are looked
    ''' up by the lbRecords index converted to a string.
    ''' </summary>
    Private m_cOidCollection As New Collection
    ''' <summary>
    ''' A non-empty value makes btn_Find visible and is the search text for btn_Find_Click.
    ''' </summary>
    Friend m_sRecordToFind As String

    Private Sub frmSaveCall_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If myApp.Lang IsNot Nothing Then
                myApp.Lang.TranslateForm(Me)
            End If
            ' The steps run in order: read the tables, fill the list, then select the default.
            ' Selecting raises lbSaveTable_SelectedIndexChanged, so the record list is loaded
            ' before the form is shown.
            m_cSaveTablesCollection = myApp.oConfiguration.GetSaveTables
            m_sDefaultTable = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_DefaultTable", "Aktivitaeten")
            LoadTables()
            SelectTable()
            ' With no tables OK stays disabled, and the Enter branch of frmSaveCall_KeyDown then
            ' does nothing either.
            OK_Button.Enabled = (lbSaveTable.Items.Count > 0)
            btn_Find.Visible = m_sRecordToFind <> ""
            tt_Find.SetToolTip(Me.btn_Find, "Datensatz finden")
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub frmSaveCall_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        If myApp.mSymeMex Then
            'Set some display properties for a nice telephone manager
            CenterToScreen()
            Activate()
            BringToFront()
            ' TopMost is switched off and back on around the modal frmMasterRec in btnAdd_Click.
            TopMost = True
            Me.Select()
        End If
    End Sub


    Private Sub lbSaveTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbSaveTable.SelectedIndexChanged
        SelectionChanged()
    End Sub

    Private Sub lbRecords_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lbRecords.SelectedIndexChanged
        Try
            ' Set value to display
            m_sDisplayVal = lbRecords.SelectedItem
            ' Set OID
            If m_cOidCollection.Contains(CStr(lbRecords.SelectedIndex)) Then
                m_sDisplayOid = m_cOidCollection(CStr(lbRecords.SelectedIndex))
            End If
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub Help_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Help_Button.Click
        ShowHelp()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' DialogResult is set before Close so the code that called ShowDialog receives it.
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub LoadTables()
        Try
            Dim r As clsConfiguration.rSaveTable
            ' Clearing first keeps the list from doubling when btn_Find_Click calls this again.
            ' Items keep the collection's order, so list indexes match the collection's
            ' enumeration order.
            lbSaveTable.Items.Clear()
            If m_cSaveTablesCollection.Count > 0 Then
                For Each r In m_cSaveTablesCollection
                    lbSaveTable.Items.Add(r.table)
                Next
            End If
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Linear scan that returns the index of the first item equal to sText. With no match the
    ''' function returns Integer's default, 0. SelectTable only calls it for a name taken from the
    ''' collection that fills the list.
    ''' </summary>
    Private Function GetIndexByItemText(ByVal sText As String) As Integer
        Try
            Dim i As Integer = -1
            For i = 0 To lbSaveTable.Items.Count - 1
                If sText = lbSaveTable.Items.Item(i) Then
                    ' Table exists!
                    GetIndexByItemText = i
                    Exit For
                End If
            Next i
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Function

    ''' <summary>
    ''' Example: configured tables "A", "Aktivitaeten", "B" with the fallback default gives index 1.
    ''' If the default is not configured, i stays -1, nothing is selected and SelectionChanged does
    ''' not run.
    ''' </summary>
    Private Sub SelectTable()
        Try
            Dim i As Integer = -1
            Dim r As clsConfiguration.rSaveTable
            For Each r In m_cSaveTablesCollection
                If r.table = m_sDefaultTable Then
                    i = GetIndexByItemText(m_sDefaultTable)
                    Exit For
                End If
            Next r
            ' Setting SelectedIndex raises SelectedIndexChanged, which loads the records. After
            ' LoadTables has cleared the list, reselecting the same index still raises it.
            If i > -1 Then lbSaveTable.SelectedIndex = i
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub SelectionChanged()
        Try
            Dim r As clsConfiguration.rSaveTable
            Dim sSelectedTable As String = lbSaveTable.Items(lbSaveTable.SelectedIndex)
            For Each r In m_cSaveTablesCollection
                If r.table = sSelectedTable Then
                    ' VB's And does not short-circuit, so IsMasterOK is called even when
                    ' displayflag is not "1".
                    If myApp.oDatabase.IsMasterOK(sSelectedTable) And r.displayflag = "1" Then
                        ' Display abfragen
                        YesDisplay()
                        m_bDisplay = True
                        m_sDisplayExp = r.displayexp
                        ' Clearing first keeps OIDs from the previously selected table from
                        ' matching new row indexes.
                        m_cOidCollection.Clear()
                        ' LoadResultToList receives the list box, table, display expression,
                        ' displayrecmax and the OID collection to fill.
                        myApp.oDatabase.LoadResultToList(lbRecords, r.table, r.displayexp, r.displayrecmax, m_cOidCollection)
                        If lbRecords.Items.Count > 0 Then
                            ' Selecting row 0 raises lbRecords_SelectedIndexChanged, which sets
                            ' the display value and OID. Emptying the list raises no change, so an
                            ' empty list clears them here.
                            lbRecords.SelectedIndex = 0
                        Else
                            m_sDisplayVal = Nothing
                            m_sDisplayOid = Nothing
                        End If
                        ' Adding a record is only offered for tables that name a mastertable.
                        If r.mastertable <> "" Then
                            btnAdd.Enabled = True
                        Else
                            btnAdd.Enabled = False
                        End If
                    Else
                        NoDisplay()
                        m_bDisplay = False
                    End If
                End If
            Next r
            m_sTable = lbSaveTable.SelectedItem
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub NoDisplay()
        lbRecords.Visible = False
        ' Lang.Text takes a text number and the English fallback shown here. YesDisplay uses the
        ' same pattern.
        lAlloc.Text = myApp.Lang.Text(67, "The allocation will be made to the current record.")
        pAdd.Visible = False
        btnAdd.Visible = False
    End Sub

    Private Sub YesDisplay()
        lbRecords.Visible = True
        lAlloc.Text = myApp.Lang.Text(68, "and give the allocation for the following record")
        pAdd.Visible = True
        btnAdd.Visible = True
    End Sub

    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Try
            Dim r As clsConfiguration.rSaveTable
            Dim sSelectedTable As String = lbSaveTable.Items(lbSaveTable.SelectedIndex)
            For Each r In m_cSaveTablesCollection
                If r.table = sSelectedTable Then
                    ' The child dialog gets the full rSaveTable record of the selected table.
                    Dim f As New frmMasterRec
                    f.recSaveTable = r
                    ' Clearing TopMost lets the modal child come to the front. Afterwards the form
                    ' is set to TopMost whatever the child returned.
                    TopMost = False
                    If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                        ' Only an OK result re-runs SelectionChanged, which reloads lbRecords and
                        ' the OID collection for the same table.
                        SelectionChanged()
                    End If
                    TopMost = True
                    Me.Select()
                    Exit For
                End If
            Next r
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub


    Private Sub frmSaveCall_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Cancel
            DialogResult = Windows.Forms.DialogResult.Cancel
            Close()
        End If
        ' Because KeyPreview is on, Enter confirms the dialog from any control while OK is enabled.
        If e.KeyCode = Keys.Enter AndAlso OK_Button.Enabled Then
            ' OK
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub


    Private Sub btnAdd_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnAdd.KeyDown
        ' Escape on btnAdd also closes the form with Cancel.
        If e.KeyCode = Keys.Escape Then
            ' Cancel
            DialogResult = Windows.Forms.DialogResult.Cancel
            Close()
        End If
    End Sub

    Private Sub btn_Find_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Find.Click

        Try
            Dim sOid As String = ""

            If m_sRecordToFind <> "" Then
                ' The returned string is an OID. Only a non-empty result reloads the tables and
                ' reselects the default, which also recomputes whether OK is enabled.
                sOid = myApp.oDatabase.SearchNameLoop(m_sRecordToFind, True)
            End If

            If sOid <> "" Then
                LoadTables()
                SelectTable()
                OK_Button.Enabled = (lbSaveTable.Items.Count > 0)
            End If

        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    Private Sub btn_Find_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Find.MouseEnter

        ' Re-sets the same tooltip text that frmSaveCall_Load assigns, each time the pointer
        ' enters the button.
        tt_Find.SetToolTip(Me.btn_Find, "Datensatz finden")

    End Sub
End Class
