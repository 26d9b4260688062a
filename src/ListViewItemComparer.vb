' Sorts ListView items by the text of one subitem column, in a direction fixed when the comparer
' is constructed.
Imports System.Windows.Forms
Imports System.Collections

Class ListViewItemComparer
    Implements IComparer

    Private col As Integer
    Private Sort As SortOrder
    Public Sub New()
        col = 0
    End Sub
    Public Sub New(ByVal column As Integer, ByVal Sorting As SortOrder)
        col = column
        Sort = Sorting
    End Sub

    ''' <summary>
    ''' Compares as text, so "10" sorts before "9", and descending order just swaps the operands.
    ''' Any order other than Ascending or Descending reaches the end with no Return and yields 0.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Select Case Sort
            Case SortOrder.Ascending
                Return [String].Compare(DirectCast(x, ListViewItem).SubItems(col).Text, DirectCast(y, ListViewItem).SubItems(col).Text)
            Case SortOrder.Descending
                Return [String].Compare(DirectCast(y, ListViewItem).SubItems(col).Text, DirectCast(x, ListViewItem).SubItems(col).Text)
        End Select
    End Function
End Class
