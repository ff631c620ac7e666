Namespace App.Base
''' <summary>
''' Compares ListView items by the text in SortColumn, ignoring case under the current culture.
''' Every item must have that subitem, or indexing throws.
''' </summary>
Friend Class ListViewItemSorter
    Implements System.Collections.IComparer

    Private columnToSort As Integer = 0
    Private orderOfSort As System.Windows.Forms.SortOrder = SortOrder.None
    Private objectCompare As New System.Collections.CaseInsensitiveComparer()

    Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim firstItem As System.Windows.Forms.ListViewItem = CType(x, System.Windows.Forms.ListViewItem)
        Dim secondItem As System.Windows.Forms.ListViewItem = CType(y, System.Windows.Forms.ListViewItem)

        ' Compare the two items
        Dim compareResult As Integer = Me.objectCompare.Compare(firstItem.SubItems(Me.columnToSort).Text, secondItem.SubItems(Me.columnToSort).Text)

        ' Calculate correct return value based on object comparison
        If Me.orderOfSort = SortOrder.Ascending Then
            ' Ascending sort is selected, return normal result of compare operation
            Return compareResult
        ElseIf Me.orderOfSort = SortOrder.Descending Then
            ' Descending sort is selected, return negative result of compare operation
            Return (-compareResult)
        Else
            ' Return '0' to indicate they are equal
            Return 0
        End If
    End Function

    Public Property SortColumn() As Integer
        Get
            Return columnToSort
        End Get
        Set(ByVal Value As Integer)
            Me.columnToSort = Value
        End Set
    End Property

    Public Property Order() As System.Windows.Forms.SortOrder
        Get
            Return Me.orderOfSort
        End Get
        Set(ByVal Value As System.Windows.Forms.SortOrder)
            Me.orderOfSort = Value
        End Set
    End Property
End Class
End Namespace
