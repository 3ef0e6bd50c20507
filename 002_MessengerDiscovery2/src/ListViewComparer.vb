''' <summary>
''' Orders ListView rows by the text in one chosen column, so a ListView can be sorted by that
''' column. If both texts are numeric, they are compared as numbers through Val. Otherwise they are
''' compared as strings. For descending order, the same comparisons are made with the operands
''' swapped.
''' </summary>
Friend Class ListViewComparer
    Implements IComparer
    Private m_ColumnNumber As Integer
    Private m_SortOrder As SortOrder

    Public Sub New(ByVal column_number As Integer, ByVal sort_order As SortOrder)
        m_ColumnNumber = column_number
        m_SortOrder = sort_order
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        ' Get the objects to compare.
        Dim item_x As ListViewItem = CType(x, ListViewItem)
        Dim item_y As ListViewItem = CType(y, ListViewItem)

        ' Get the values.
        Dim string_x As String
        ' A row with too few sub-items for this column is treated as having empty text there.
        If item_x.SubItems.Count <= m_ColumnNumber Then
            string_x = ""
        Else
            string_x = item_x.SubItems(m_ColumnNumber).Text
        End If

        Dim string_y As String
        If item_y.SubItems.Count <= m_ColumnNumber Then
            string_y = ""
        Else
            string_y = item_y.SubItems(m_ColumnNumber).Text
        End If

        ' Return the comparison result.
        If m_SortOrder = SortOrder.Ascending Then
            ' Numeric comparison makes "9" sort before "10", whereas string comparison would put
            ' "10" first. If only one value is numeric, for example "10" and "abc", both are
            ' compared as strings.
            If IsNumeric(string_x) And IsNumeric(string_y) Then
                Return Val(string_x).CompareTo(Val(string_y))
            Else
                Return String.Compare(string_x, string_y)
            End If
        Else
            If IsNumeric(string_x) And IsNumeric(string_y) Then
                Return Val(string_y).CompareTo(Val(string_x))
            Else
                Return String.Compare(string_y, string_x)
            End If
        End If

    End Function
End Class
