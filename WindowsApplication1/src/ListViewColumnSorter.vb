''' <summary>
''' Sorts ListView rows by the text of the SortColumn sub-item, without regard to case, in the
''' direction Order gives. Order None leaves the rows as they are.
''' </summary>
Public Class ListViewColumnSorter
    Implements System.Collections.IComparer

    Public Property SortColumn As Integer
    Public Property Order As SortOrder = SortOrder.None

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim result As Integer
        If Order = SortOrder.None Then Return 0
        result = String.Compare(CType(x, ListViewItem).SubItems(SortColumn).Text, CType(y, ListViewItem).SubItems(SortColumn).Text, StringComparison.CurrentCultureIgnoreCase)
        If Order = SortOrder.Descending Then result = -result
        Return result
    End Function
End Class
