''' <summary>
''' Sorts a browse list on a clicked column with ListViewItemComparer: a new column starts
''' ascending, the same column again flips the order.
''' </summary>
Public Class ListViewColumnSorter
    Private lastColumn As Integer = -1

    Public Sub InitSorter(ByVal lv As ListView, ByVal e As ColumnClickEventArgs)
        If e.Column = lastColumn AndAlso lv.Sorting = SortOrder.Ascending Then lv.Sorting = SortOrder.Descending Else lv.Sorting = SortOrder.Ascending
        ListViewItemComparer.SetSortIcons(lv, lastColumn, e.Column, lv.Sorting)
        lastColumn = e.Column
        lv.ListViewItemSorter = New ListViewItemComparer(e.Column, lv)
        lv.Sort()
    End Sub
End Class
