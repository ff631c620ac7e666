' A DataGridView that adds Return/Down navigation with wrap-around, tracks the current location,
' can suppress column-width events, and triggers form validation on certain check box and combo
' box edits. It hides the content of cells whose style Tag holds a FieldDisplayState that is not
' visible. It allows copying only from a single selected cell. The click handler and
' NotifyCurrentCellDirty share a counter, so a combo box triggers validation only after repeated
' dirty notifications.
Namespace GridControls
    Public Class NavigatingDataGridView
        Inherits DataGridView

        ''' <summary>
        ''' Number of dirty notifications since the last cell click; OnCellClick resets it.
        ''' </summary>
        Private _dirtyCount As Integer = 0
        ''' <summary>
        ''' Column and row (as X and Y) of the last cell entered or navigated to, or of the location
        ''' set through SetLocation.
        ''' </summary>
        Private _currentLocation As New Point(0, 0)
        Private _disableColumnSizing As Boolean
        Private _clickedCell As DataGridViewCell = Nothing

        Public Sub New()
            MyBase.New()
        End Sub

        Public ReadOnly Property CurrentLocation As Point
            Get
                Return Me._currentLocation
            End Get
        End Property

        Public Property DisableColumnSizing As Boolean
            Get
                Return Me._disableColumnSizing
            End Get
            Set(ByVal value As Boolean)
                ' Only a change from disabled to enabled triggers the pass below.
                Dim sizingReenabled As Boolean = (Me._disableColumnSizing And Not value)
                Me._disableColumnSizing = value
                If sizingReenabled Then
                    Dim enumerator As IEnumerator = Nothing
                    Try
                        enumerator = MyBase.Columns.GetEnumerator
                        Do While enumerator.MoveNext()
                            Dim current As DataGridViewColumn = DirectCast(enumerator.Current, DataGridViewColumn)
                            ' Widening each column by one pixel raises a width change, which is
                            ' now passed to the base, so width handling runs for every column.
                            ' Each re-enable adds one pixel to every column.
                            current.Width = (current.Width + 1)
                        Loop
                    Finally
                        If TypeOf enumerator Is IDisposable Then
                            TryCast(enumerator, IDisposable).Dispose()
                        End If
                    End Try
                End If
            End Set
        End Property

        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
            ' Return and Down move to the next cell only when there is a current cell and no whole
            ' rows are selected; otherwise the base handles the key.
            If (((keyData = Keys.Return) Or (keyData = Keys.Down)) AndAlso (MyBase.SelectedRows.Count = 0) AndAlso (MyBase.CurrentCell IsNot Nothing)) Then
                Me.MoveToNextCell()
                Return True
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        ''' <summary>
        ''' Moves down one row in the same column and wraps to row 0 at the bottom. In a single-row
        ''' grid it moves to row 0 of the next column instead, and past the last column it wraps to
        ''' column 0. For example, in a 5-row grid, row 4 goes to row 0 of the same column.
        ''' </summary>
        Private Sub MoveToNextCell()
            Dim columnIndex As Integer = MyBase.CurrentCell.ColumnIndex
            Dim rowIndex As Integer = MyBase.CurrentCell.RowIndex
            rowIndex = (rowIndex + 1)
            If (rowIndex = MyBase.RowCount) Then
                If (rowIndex = 1) Then
                    rowIndex = 0
                    columnIndex = (columnIndex + 1)
                Else
                    rowIndex = 0
                End If
            End If
            If (columnIndex = MyBase.ColumnCount) Then
                columnIndex = 0
            End If
            Try
                ' The location is recorded before the move, so it holds the target even if setting
                ' CurrentCell throws and the exception is swallowed.
                Me._currentLocation = New Point(columnIndex, rowIndex)
                MyBase.CurrentCell = MyBase.Rows.Item(rowIndex).Cells.Item(columnIndex)
            Catch ex As Exception
            End Try
        End Sub

        Protected Overrides Sub OnColumnWidthChanged(ByVal e As DataGridViewColumnEventArgs)
            ' While sizing is disabled, the base handler is skipped and the ColumnWidthChanged
            ' event is not raised.
            If Not Me._disableColumnSizing Then
                MyBase.OnColumnWidthChanged(e)
            End If
        End Sub

        Protected Overrides Sub OnCellMouseUp(ByVal e As DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseUp(e)
            ' After a mouse-up on a check box cell in edit mode, validation runs on the form's
            ' visible controls.
            If ((e.RowIndex >= 0) AndAlso ((e.ColumnIndex >= 0) AndAlso ((TypeOf MyBase.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex) Is DataGridViewCheckBoxCell) AndAlso MyBase.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).IsInEditMode))) Then
                Me.FindForm.ValidateChildren(ValidationConstraints.Visible)
            End If
        End Sub

        Protected Overrides Sub OnCellClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellClick(e)
            ' Remembering the clicked cell and zeroing the counter lets NotifyCurrentCellDirty
            ' tell repeated changes in the same clicked combo box apart from the first one.
            Me._clickedCell = MyBase.CurrentCell
            Me._dirtyCount = 0
        End Sub

        Protected Overrides Sub OnCellPainting(ByVal e As DataGridViewCellPaintingEventArgs)
            Dim state As DataEditorFields.FieldDisplayState = TryCast(e.CellStyle.Tag, DataEditorFields.FieldDisplayState)
            ' Cells formatted by ValidatedCellFormatter carry their FieldDisplayState in the style
            ' Tag. When that state is not visible, only the background and border are drawn, and
            ' Handled stops the base from drawing the content.
            If ((Not state Is Nothing) AndAlso Not state.IsVisible) Then
                Using backBrush As New SolidBrush(e.CellStyle.BackColor)
                    e.Graphics.FillRectangle(backBrush, e.CellBounds)
                End Using
                e.Paint(e.ClipBounds, DataGridViewPaintParts.Border)
                e.Handled = True
            End If
            MyBase.OnCellPainting(e)
        End Sub

        Public Overrides Sub NotifyCurrentCellDirty(ByVal dirty As Boolean)
            MyBase.NotifyCurrentCellDirty(dirty)
            Me._dirtyCount += 1
            ' Validation runs only for a combo box that is also the clicked cell, and only from
            ' the second dirty notification after the click onward.
            If (MyBase.CurrentCell IsNot Nothing AndAlso (TypeOf MyBase.CurrentCell Is DataGridViewComboBoxCell AndAlso (MyBase.CurrentCell.Equals(Me._clickedCell) AndAlso (Me._dirtyCount >= 2)))) Then
                Me.FindForm.ValidateChildren()
            End If
        End Sub

        Public Overrides Function GetClipboardContent() As DataObject
            ' Copying yields nothing unless exactly one cell is selected.
            Dim clipboardContent As DataObject = MyBase.GetClipboardContent
            If (MyBase.SelectedCells.Count <> 1) Then
                Return Nothing
            Else
                Return clipboardContent
            End If
        End Function

        Private Sub NavigatingDataGridView_CellEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles MyBase.CellEnter
            Me._currentLocation = New Point(e.ColumnIndex, e.RowIndex)
        End Sub

        ''' <summary>
        ''' Lets callers set the stored location without changing the current cell.
        ''' </summary>
        Public Sub SetLocation(ByVal columnIndex As Integer, ByVal rowIndex As Integer)
            Me._currentLocation = New Point(columnIndex, rowIndex)
        End Sub
    End Class
End Namespace
