' Orders DataGridView rows for sorting, either by a fixed list of rows or by the text in one
' column. The IComparer entry point checks that both arguments are rows and hands them to
' CompareRows. Without a forced order, ascending order puts tagged rows first, then rows with no
' Tag, then note rows, then total rows. Among tagged rows, Nothing text sorts last and the rest
' are compared with AppState.Comparer.
Namespace GridControls
    Friend Class RowComparer
        Implements IComparer

        Private _sortColumn As DataGridViewColumn
        Private _forceOrder As List(Of DataGridViewRow) = Nothing

        Public Sub New(ByVal sortColumnIn As DataGridViewColumn, ByVal forceOrderIn As List(Of DataGridViewRow))
            Me._sortColumn = sortColumnIn
            Me._forceOrder = forceOrderIn
        End Sub

        Public Function CompareRows(ByVal row1 As DataGridViewRow, ByVal row2 As DataGridViewRow) As Integer
            ' With a forced list, each row's position in that list decides the order; a row that
            ' is not in the list has index -1 and so sorts before every listed row.
            If (Not Me._forceOrder Is Nothing) Then
                ' A row not attached to a grid sorts first, whatever row2 is.
                If (row1.DataGridView Is Nothing) Then
                    Return -1
                End If
                If (Me._forceOrder.IndexOf(row1) > Me._forceOrder.IndexOf(row2)) Then
                    Return 1
                End If
                If (Me._forceOrder.IndexOf(row1) < Me._forceOrder.IndexOf(row2)) Then
                    Return -1
                End If
                Return 0
            End If
            Dim cell1 As DataGridViewCell = row1.Cells.Item(Me._sortColumn.Index)
            Dim cell2 As DataGridViewCell = row2.Cells.Item(Me._sortColumn.Index)
            Dim text1 As String = CStr(cell1.Value)
            Dim text2 As String = CStr(cell2.Value)
            ' The cell Tag checks run before the row Tag and text checks, so total and note cells
            ' stay at the end whatever their row Tag or text.
            If (TypeOf cell1.Tag Is CellFormatting.TotalCellFormatter) Then
                Return If(TypeOf cell2.Tag Is CellFormatting.TotalCellFormatter, 0, 1)
            End If
            If (TypeOf cell2.Tag Is CellFormatting.TotalCellFormatter) Then
                Return -1
            End If
            If (TypeOf cell1.Tag Is CellFormatting.NoteCellFormatter) Then
                Return If(TypeOf cell2.Tag Is CellFormatting.NoteCellFormatter, 0, 1)
            End If
            If (TypeOf cell2.Tag Is CellFormatting.NoteCellFormatter) Then
                Return -1
            End If
            If row1.Tag Is Nothing Then
                Return If(row2.Tag Is Nothing, 0, 1)
            End If
            If row2.Tag Is Nothing Then
                Return -1
            End If
            If (text1 Is Nothing) Then
                Return If(text2 Is Nothing, 0, 1)
            End If
            If (text2 Is Nothing) Then
                Return -1
            End If
            ' Reached only when both rows have a Tag and both cells hold text that is not Nothing.
            Return App.Common.AppState.Comparer.Compare(text1, text2)
        End Function

        Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            If (Not TypeOf x Is DataGridViewRow) Then
                Throw New Exception("Wrong Type")
            End If
            If (Not TypeOf y Is DataGridViewRow) Then
                Throw New Exception("Wrong Type")
            End If
            Return Me.CompareRows(DirectCast(x, DataGridViewRow), DirectCast(y, DataGridViewRow))
        End Function
    End Class
End Namespace
