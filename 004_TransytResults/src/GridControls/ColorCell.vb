' A text box cell that shows its value as a colour swatch and edits it through a colour dialog.
' The value is a string that UtilXmlIO converts to and from a colour. Painting draws the cell
' without text and fills an inset rectangle; double-clicking opens a ColorDialog seeded with the
' current colour and writes back the chosen one.
Namespace GridControls
    Friend Class ColorCell
        Inherits DataGridViewTextBoxCell

        Public Sub New()
        End Sub

        Protected Overrides Sub Paint(ByVal graphics As Graphics, ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, ByVal rowIndex As Integer, ByVal cellState As DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal paintParts As DataGridViewPaintParts)
            ' Passing "" as the formatted value draws the background, borders and selection but no
            ' text.
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, "", errorText, cellStyle, advancedBorderStyle, paintParts)
            If value Is Nothing Then Return

            Dim fillColor As Color = App.Serialization.XmlHelpers.UtilXmlIO.ConvertStringToColour(value.ToString).GetColor
            ' Shrinks the fill by 2 pixels on every side, so a 100 by 20 cell gets a 96 by 16
            ' swatch and its border stays visible.
            cellBounds.Inflate(-2, -2)
            Using fillBrush As New SolidBrush(fillColor)
                graphics.FillRectangle(fillBrush, cellBounds)
            End Using
        End Sub

        Private Function CurrentColor() As Color
            Return App.Serialization.XmlHelpers.UtilXmlIO.ConvertStringToColour(Me.Value.ToString).GetColor
        End Function

        ''' <summary>
        ''' Typing never starts editing; the value changes only through the dialog.
        ''' </summary>
        Public Overrides Function KeyEntersEditMode(ByVal e As KeyEventArgs) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Overridden without calling the base, so the cell adds no behaviour of its own on a
        ''' single click.
        ''' </summary>
        Protected Overrides Sub OnMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As DataGridViewCellEventArgs)
            Dim dialog As New ColorDialog With {
                .Color = Me.CurrentColor
            }
            Dim result As DialogResult = dialog.ShowDialog
            ' The colour is read before Dispose; cancelling the dialog leaves the value unchanged.
            Dim chosenColor As Color = dialog.Color
            dialog.Dispose()
            If (result = DialogResult.OK) Then
                Me.Value = App.Serialization.XmlHelpers.UtilXmlIO.ConvertColourToString(chosenColor)
                ' Clearing the current cell moves the grid off the swatch after the new value is
                ' stored.
                MyBase.OwningRow.DataGridView.CurrentCell = Nothing
            End If
        End Sub
    End Class
End Namespace
