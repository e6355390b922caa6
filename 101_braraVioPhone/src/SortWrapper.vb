''' <summary>
''' Holds a list item with the column it is sorted by, so that a list of items can be sorted by
''' the text of that column (ascending or descending) and put back into the list view.
''' </summary>
Friend Class SortWrapper

    Friend sortItem As ListViewItem
    Friend sortColumn As Integer

    Friend Sub New(ByVal Item As ListViewItem, ByVal iColumn As Integer)
        sortItem = Item
        sortColumn = iColumn
    End Sub

    Friend ReadOnly Property Text() As String
        Get
            If sortColumn < sortItem.SubItems.Count Then
                Return sortItem.SubItems(sortColumn).Text
            End If
            Return ""
        End Get
    End Property

    Friend Class SortComparer
        Implements IComparer

        Private ReadOnly mAscending As Boolean

        Friend Sub New(ByVal asc As Boolean)
            mAscending = asc
        End Sub

        Friend Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim nResult As Integer = String.Compare(CType(x, SortWrapper).Text, CType(y, SortWrapper).Text, StringComparison.CurrentCultureIgnoreCase)
            Return If(mAscending, nResult, -nResult)
        End Function

    End Class

End Class
