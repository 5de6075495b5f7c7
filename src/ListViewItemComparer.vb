''' <summary>
''' Sorts ListView rows by the text of one column, ascending or descending. Column 0 is the item
''' text; a row without that column sorts as "".
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer

    Private m_Column As Integer
    Private m_Order As SortOrder

    Public Sub New(ByVal column As Integer, ByVal order As SortOrder)
        m_Column = column
        m_Order = order
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim Result As Integer = String.Compare(ColumnText(CType(x, ListViewItem)), ColumnText(CType(y, ListViewItem)))
        If m_Order = SortOrder.Descending Then Result = -Result
        Return Result
    End Function

    Private Function ColumnText(ByVal Item As ListViewItem) As String
        If m_Column < Item.SubItems.Count Then Return Item.SubItems(m_Column).Text
        Return ""
    End Function
End Class
