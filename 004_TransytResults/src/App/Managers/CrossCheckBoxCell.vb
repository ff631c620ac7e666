' Shows a cell that is flagged as banned in the interstage matrix as a red cross on top of the
' normal checkbox in a DataGridView. The default checkbox drawing runs first. The cross is then
' drawn, centred in the cell, only when all of these hold: the cell's Tag is a
' ValidatedCellFormatter, its validator is a BooleanFieldEditor, that editor's schema path ends in
' InterstageMatrix/ISelement/Banned, and its value is True.
Imports System.Windows.Forms

Imports Framework.GenericClasses.Geometry
Imports ItemEditors
Imports CellFormatting

Namespace App.Managers
Friend Class CrossCheckBoxCell
  Inherits DataGridViewCheckBoxCell

  Protected Overloads Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, _
                                          ByVal clipBounds As Rectangle, _
                                          ByVal cellBounds As Rectangle, _
                                          ByVal rowIndex As Integer, _
                                          ByVal elementState As _
                                             DataGridViewElementStates, _
                                          ByVal value As Object, _
                                          ByVal formattedValue As Object, _
                                          ByVal errorText As String, _
                                          ByVal cellStyle As _
                                             DataGridViewCellStyle, _
                                          ByVal advancedBorderStyle As _
                                             DataGridViewAdvancedBorderStyle, _
                                          ByVal paintParts As DataGridViewPaintParts)
    ' Call the default Paint method. 
    MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, elementState, value, _
                 formattedValue, errorText, cellStyle, advancedBorderStyle, _
                 paintParts)

    ' Check the tag to see if it is provided.
    If Tag IsNot Nothing AndAlso TypeOf (Tag) Is ValidatedCellFormatter Then
      Dim iValidatorTag = DirectCast(Tag, ValidatedCellFormatter).validator

      ' AndAlso short-circuits, so the DirectCast in the last condition runs only after the
      ' BooleanFieldEditor type test has passed.
      If TypeOf iValidatorTag Is BooleanFieldEditor AndAlso
        iValidatorTag.DataItem.Schema.Lookup.EndsWith("InterstageMatrix/ISelement/Banned") AndAlso
        DirectCast(iValidatorTag, BooleanFieldEditor).Value Then

        Dim r As New Vector3D(cellBounds.X + cellBounds.Width / 2, cellBounds.Y + cellBounds.Height / 2)
        ' The 11x12 box starts 7 pixels up and left of the cell centre. For example, X=100,
        ' Width=40, Y=50, Height=20 gives a centre of (120, 60) and a box from (113, 53) to (124,
        ' 65), so the cross sits slightly up and left of the true centre.
        Dim rect As Rectangle = New Rectangle(CInt(r.x) - 7, CInt(r.y) - 7, 11, 12)
        Using crossPen As New Pen(Color.Red, 3)
          graphics.DrawLine(crossPen, rect.X, rect.Y, rect.X + rect.Width, rect.Y + rect.Height)
          graphics.DrawLine(crossPen, rect.X, rect.Y + rect.Height, rect.X + rect.Width, rect.Y)
        End Using
      End If
    End If
  End Sub
End Class
End Namespace
