''' <summary>
''' Orders the rows of a ListView by the text of one column (frmMain's lvwStatus).
''' </summary>
Friend Class ListViewColumnSorter
    Implements IComparer

    ''' <summary>
    ''' Sorting is by this column's subitem text; column 0 is the item's own text.
    ''' </summary>
    Public Property SortColumn As Integer = 0
    Public Property Order As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.None

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        ' With no order set, every pair compares equal.
        If Order = System.Windows.Forms.SortOrder.None Then Return 0
        Dim a As ListViewItem = CType(x, ListViewItem)
        Dim b As ListViewItem = CType(y, ListViewItem)
        ' A row with fewer subitems than SortColumn + 1 sorts as empty text.
        Dim sA As String = If(SortColumn < a.SubItems.Count, a.SubItems(SortColumn).Text, "")
        Dim sB As String = If(SortColumn < b.SubItems.Count, b.SubItems(SortColumn).Text, "")
        Dim iResult As Integer
        ' Numbers compare as numbers only when both texts are numeric, so "10" follows "9"; "9"
        ' against "abc" compares as text, ignoring case.
        If IsNumeric(sA) And IsNumeric(sB) Then
            iResult = CDbl(sA).CompareTo(CDbl(sB))
        Else
            iResult = String.Compare(sA, sB, StringComparison.CurrentCultureIgnoreCase)
        End If
        ' Descending negates the result.
        If Order = System.Windows.Forms.SortOrder.Descending Then iResult = -iResult
        Return iResult
    End Function
End Class
