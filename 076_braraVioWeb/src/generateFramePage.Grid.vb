Imports braraVio.Interop.DbServer

Namespace braraVio.Web
Partial Public Class generateFramePage

    ''' <summary>
    ''' Binds the list of the table layout: one row per record of the current table, one column per
    ''' list column of _columnList (its parser request evaluated on the record, else its field's
    ''' value), then the hidden columns __Org_RecordNo and __Org_RecordOid (the record's oid as Guid,
    ''' the grid's data key). The list columns come first, so that radList_ColumnCreated lines up the
    ''' i-th bound column with the i-th entry of _columnList. The table is put back on the record it
    ''' was on.
    ''' </summary>
    Private Sub FillGrid()
        Dim list As New Data.DataTable()
        For Each column As ListColumn In _columnList
            list.Columns.Add("Column" & column.Index.ToString(), GetType(String))
        Next
        list.Columns.Add("__Org_RecordNo", GetType(Integer))
        list.Columns.Add("__Org_RecordOid", GetType(Guid))

        If _table IsNot Nothing AndAlso _table.CanRead Then
            Dim currentOid As String = _table.RecordOid
            Dim recordNo As Integer = 0
            _table.GoTop()
            While Not _table.Eof
                Dim row As Data.DataRow = list.NewRow()
                For Each column As ListColumn In _columnList
                    If Not String.IsNullOrEmpty(column.ParserRequest) Then
                        row("Column" & column.Index.ToString()) = Convert.ToString(_database.Parser.CreateRequest(System.Web.HttpUtility.HtmlDecode(column.ParserRequest)).Evaluate(OrgDbFieldEvalModesEnum.OrgDbFieldEvalDefault))
                    Else
                        row("Column" & column.Index.ToString()) = Convert.ToString(_table.Fields(column.Field).Value)
                    End If
                Next
                recordNo += 1
                row("__Org_RecordNo") = recordNo
                row("__Org_RecordOid") = New Guid(_table.RecordOid)
                list.Rows.Add(row)
                _table.Skip()
            End While
            If Not String.IsNullOrEmpty(currentOid) Then _table.FindOid(currentOid)
        End If

        radList.MasterTableView.DataKeyNames = New String() {"__Org_RecordOid"}
        radList.DataSource = list
    End Sub

End Class
End Namespace
