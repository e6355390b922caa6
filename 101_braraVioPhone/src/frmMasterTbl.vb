''' <summary>
''' A dialog where the user picks one of the tables offered for m_sTable and ticks which of its
''' fields to use. The caller fills m_sTable, m_sMasterTable and m_oMasterTableFormCollection before
''' showing it, and reads them back after OK. On load, the list view columns are built and
''' myApp.oDatabase fills both the combo and oTablesCollection with a set of ListViewItems for each
''' table. ReadConfiguration then ticks the saved fields and selects the saved table. Picking a
''' table moves that table's items into lvFields; OK rebuilds the field collection from the ticked
''' items, while Cancel or Escape closes without writing.
''' </summary>
Friend Class frmMasterTbl

    ' -------------------------------------------------------------------
    ' Description: Form to gather by configuration the information for a
    '              master table form.
    ' Arguments:   none
    ' Returns:     Nothing
    ' -------------------------------------------------------------------

    ' Constants required for error handling

    Private Const gcMod As String = "frmMasterTbl"

    ''' <summary>
    ''' Input only: the table name passed to LoadMasterTableFormParams to decide which tables the
    ''' combo offers.
    ''' </summary>
    Friend m_sTable As String
    ''' <summary>
    ''' In and out: the chosen table name. WriteConfiguration sets it to an empty string when
    ''' nothing valid is selected or no field is ticked.
    ''' </summary>
    Friend m_sMasterTable As String

    ''' <summary>
    ''' In and out: the chosen fields, stored as rInputRecord values keyed "MIR_0", "MIR_1" and so
    ''' on. ReadConfiguration creates it when the caller passes Nothing.
    ''' </summary>
    Friend m_oMasterTableFormCollection As Collection
    ''' <summary>
    ''' Maps each table name to its field items. The same ListViewItem objects are shown in lvFields
    ''' and read back here, so a tick made in the list view stays on the stored item after switching
    ''' tables.
    ''' </summary>
    Private oTablesCollection As New Collection

#Region "Form events"

    ''' <summary>
    ''' The order matters: columns must exist before they are translated. The combo and
    ''' oTablesCollection must be filled before ReadConfiguration can tick fields and select the
    ''' saved table.
    ''' </summary>
    Private Sub frmMasterTbl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' -------------------------------------------------------------------
        ' Description: Initialize the form
        ' Arguments:   none
        ' Returns:     Nothing
        ' -------------------------------------------------------------------

        Try

            ' Set columns for list view

            SetColumns()

            ' Get table data

            GetMasterTablesData()

            ' Read configuration

            ReadConfiguration()

            ' Translate form

            If Not myApp.Lang Is Nothing Then
                myApp.Lang.TranslateForm(Me)
                ' Runs after SetColumns, so the column indexes 0 and 1 exist; the translated
                ' headers replace the fixed texts set there.
                lvFields.Columns(0).Text = myApp.Lang.Text(106, "Field")
                lvFields.Columns(1).Text = myApp.Lang.Text(107, "Type")
            End If
        Catch ex As System.Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        ' -------------------------------------------------------------------
        ' Description: Undo the changes and leave the form.
        ' Arguments:   none
        ' Returns:     Nothing
        ' -------------------------------------------------------------------

        Try

            DoCancel()
        Catch ex As System.Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' -------------------------------------------------------------------
        ' Description: Get the fields to configuration and exit.
        ' Arguments:   none
        ' Returns:     Nothing
        ' -------------------------------------------------------------------

        Try

            DoOK()
        Catch ex As System.Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    Private Sub cbMasterTable_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbMasterTable.SelectedValueChanged

        ' -------------------------------------------------------------------
        ' Description: Display the fields in the form
        ' Arguments:   none
        ' Returns:     Nothing
        ' -------------------------------------------------------------------

        Try

            ' Index 0 or an unknown name just empties the list, so the list view never shows
            ' another table's items.
            If oTablesCollection.Contains(cbMasterTable.Text) Then
                lvFields.Items.Clear()
                ' Adds the stored item objects themselves, so any ticks already set on them,
                ' either by ReadConfiguration or by earlier clicks, show again.
                lvFields.Items.AddRange(oTablesCollection.Item(cbMasterTable.Text))
                lvFields.Refresh()
            Else
                lvFields.Items.Clear()
                lvFields.Refresh()
            End If
        Catch ex As System.Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Wired to the form and to every control listed, so Escape cancels wherever the focus is,
    ''' without calling WriteConfiguration.
    ''' </summary>
    Private Sub frmMasterTbl_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp, btnCancel.KeyUp, lvFields.KeyUp, cbMasterTable.KeyUp, btnOK.KeyUp

        ' -------------------------------------------------------------------
        ' Description: Leave form with ESC key
        ' -------------------------------------------------------------------

        Try

            ' Leave With escape

            If e.KeyCode = Keys.Escape Then

                Me.DialogResult = DialogResult.Cancel
                Me.Close()

            End If

        Catch ex As System.Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

#End Region

#Region "Private functions"

    Private Sub DoCancel()

        ' -------------------------------------------------------------------
        ' Description: Undo the changes and leave the form.
        ' Arguments:   none
        ' Returns:     Nothing
        ' -------------------------------------------------------------------

        Try

            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch ex As System.Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    Private Sub DoOK()

        ' -------------------------------------------------------------------
        ' Description: OK and leave the form.
        ' Arguments:   none
        ' Returns:     Nothing
        ' -------------------------------------------------------------------

        Try

            ' Write configuration

            WriteConfiguration()

            ' WriteConfiguration runs before the result is set, so the caller finds the updated
            ' table name and fields as soon as ShowDialog returns OK.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As System.Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    Private Sub GetMasterTablesData()

        ' -------------------------------------------------------------------
        ' Description: Populate the combo and save the fields of the available
        '              tables in a collection
        ' Arguments:   none
        ' Returns:     Nothing
        ' -------------------------------------------------------------------

        Try

            ' When loading fails, both the combo and the map are emptied, so ReadConfiguration
            ' finds no items and selects nothing.
            If Not myApp.oDatabase.LoadMasterTableFormParams(m_sTable, cbMasterTable, oTablesCollection) Then
                cbMasterTable.Items.Clear()
                oTablesCollection.Clear()
                Return
            End If

        Catch ex As System.Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    Private Sub ReadConfiguration()

        ' -------------------------------------------------------------------
        ' Description: Load the form content with the collection
        ' Arguments:   none
        ' Returns:     Nothing
        ' -------------------------------------------------------------------

        Dim MasterTableItem As ListViewItem
        Dim oConfigurationItem As clsConfiguration.rInputRecord

        Try

            ' Initialize collection

            If m_oMasterTableFormCollection Is Nothing Then
                ' Ensures WriteConfiguration can later call Clear on it even when the caller
                ' passed no collection.
                m_oMasterTableFormCollection = New Collection
            End If

            If m_sTable <> "" Then
                If m_sMasterTable <> "" Then
                    ' The saved fields are ticked only when the saved table was loaded and at
                    ' least one field was saved. Otherwise no combo entry is selected at this
                    ' point and the list stays empty.
                    If oTablesCollection.Contains(m_sMasterTable) AndAlso m_oMasterTableFormCollection.Count > 0 Then

                        ' Check readed table fields

                        For Each oConfigurationItem In m_oMasterTableFormCollection

                            ' Look and select field

                            For Each MasterTableItem In DirectCast(oTablesCollection.Item(m_sMasterTable), System.Collections.IEnumerable)
                                ' Fields are matched by their text alone; the first item with that
                                ' name is ticked. A saved field that no longer exists is skipped
                                ' without error.
                                If MasterTableItem.Text = oConfigurationItem.name Then
                                    MasterTableItem.Checked = True
                                    Exit For
                                End If
                            Next

                        Next

                        ' The combo is selected only after the ticks are set. Selecting it fires
                        ' SelectedValueChanged, which loads the already ticked items into
                        ' lvFields.
                        If cbMasterTable.Items.Contains(m_sMasterTable) Then
                            cbMasterTable.SelectedIndex = cbMasterTable.Items.IndexOf(m_sMasterTable)
                        Else
                            If cbMasterTable.Items.Count > 0 Then cbMasterTable.SelectedIndex = 0
                        End If
                    End If
                Else
                    If cbMasterTable.Items.Count > 0 Then cbMasterTable.SelectedIndex = 0
                End If
            Else
                If cbMasterTable.Items.Count > 0 Then cbMasterTable.SelectedIndex = 0
            End If

        Catch ex As System.Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    Private Sub WriteConfiguration()

        ' -------------------------------------------------------------------
        ' Description: Get form contents in a collection 
        ' Arguments:   none
        ' Returns:     Nothing
        ' -------------------------------------------------------------------

        Dim i As Integer
        Dim MasterTableItem As ListViewItem
        Dim oConfigurationItem As clsConfiguration.rInputRecord

        Try

            ' Save table name and fields

            If cbMasterTable.SelectedIndex > 0 Then

                ' Combo index 0 and no selection (-1) both take the Else branch below and clear
                ' the saved table and fields.
                m_sMasterTable = cbMasterTable.Text

                ' Clear collection

                m_oMasterTableFormCollection.Clear()

                ' A combo text that isn't a key in the map, for example one typed in by the user,
                ' is saved as no table.
                If Not oTablesCollection.Contains(m_sMasterTable) Then
                    m_sMasterTable = ""
                Else

                    ' i counts ticked items only, so the keys stay consecutive. For fields A, B, C
                    ' with A and C ticked, A gets "MIR_0" and C gets "MIR_1".
                    i = 0

                    ' Write in collection field marked

                    For Each MasterTableItem In DirectCast(oTablesCollection.Item(m_sMasterTable), System.Collections.IEnumerable)
                        If MasterTableItem.Checked Then
                            oConfigurationItem.name = MasterTableItem.Text
                            ' The type is read from the hidden second column, which the database
                            ' load is expected to fill for every item.
                            oConfigurationItem.type = MasterTableItem.SubItems(1).Text
                            oConfigurationItem.index = "MIR_" + i.ToString
                            ' The index doubles as the Collection key. The keys are unique because
                            ' i rises after each add and the collection was cleared just before.
                            m_oMasterTableFormCollection.Add(oConfigurationItem, oConfigurationItem.index)
                            i = i + 1
                        End If
                    Next

                    ' If no field selected set empty values

                    If m_oMasterTableFormCollection.Count < 1 Then
                        ' Ticking no field counts as choosing no table, so the caller gets an
                        ' empty name together with an empty collection.
                        m_sMasterTable = ""
                    End If

                End If
            Else
                ' Clearing both keeps the name and the collection consistent: an empty name always
                ' goes with no fields.
                m_sMasterTable = ""
                m_oMasterTableFormCollection.Clear()
            End If

        Catch ex As System.Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try


    End Sub

    Private Sub SetColumns()

        ' -------------------------------------------------------------------
        ' Description: Set columns for list view
        ' Arguments:   none
        ' Returns:     Nothing
        ' -------------------------------------------------------------------

        Dim oColumnHeader As ColumnHeader

        Try

            oColumnHeader = New ColumnHeader()
            oColumnHeader.Text = "Field"
            ' The Field column takes the whole list view width, so only the field names are
            ' visible.
            oColumnHeader.Width = lvFields.Width
            lvFields.Columns.Add(oColumnHeader)

            oColumnHeader = New ColumnHeader()
            oColumnHeader.Text = "Type"
            ' Width 0 hides the Type column, but it still holds SubItems(1), which
            ' WriteConfiguration copies into each saved record.
            oColumnHeader.Width = 0
            lvFields.Columns.Add(oColumnHeader)

        Catch ex As System.Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub


#End Region

End Class
