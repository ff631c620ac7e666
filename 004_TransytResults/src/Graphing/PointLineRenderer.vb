' Draws a ScatterSeries as a line with a 4-pixel dot on each valid point. Entries are taken in
' Items order, and each is placed at Origin plus Offset plus its X1 and Y1 times Scale. A segment
' joins a valid point to the last stored point when the two fall in different pixel columns. Only
' the first point of each entry is used.
Namespace Graphing
Friend Class PointLineRenderer
    Inherits PointRenderer

    Public Sub New()


    End Sub

    Public Overrides Sub Draw(gfx As System.Drawing.Graphics, series As GraphSeries, minScale As Global.Framework.GenericClasses.Geometry.Vector3D, lineWidth As Double)
        Dim screenX As Double
        Dim screenY As Double
        Dim lastX As Double
        Dim lastY As Double
        Dim previousValid As Boolean = True
        Dim noPointYet As Boolean = True
        ' Any other series type throws System.Exception.
        If Not TypeOf series Is ScatterSeries Then Throw (New System.Exception("The GraphList cannot be converted to the GraphList"))
        Dim scatter As ScatterSeries = DirectCast(series, ScatterSeries)
        'create the pens
        Dim validPen As New Pen(scatter.PointColour, CType(lineWidth, Single))
        Dim invalidPen As New Pen(scatter.InvalidPointColour, CType(lineWidth, Single))
        Dim pointBrush As New SolidBrush(scatter.PointColour)
        For Each entry As DataPoint In scatter.Items
            entry.ComputeScreen1(Origin, Scale, Offset)
            ' Example: Origin.x 40, Offset.x 0, Scale.x 10 and X1 2 give screenX 60.
            screenX = Origin.x + Offset.x + entry.X1 * Scale.x
            screenY = (Origin.y - Offset.y) - entry.Y1 * Scale.y

            ' previousValid holds whether the previous point was valid, so a segment that crosses invalid
            ' points is drawn with InvalidPointColour. It always joins back to the last valid
            ' point stored in lastX and lastY.
            If Not noPointYet And Not CInt(screenX) = CInt(lastX) Then
                If previousValid And entry.ValidPoint Then
                    gfx.DrawLine(validPen, CInt(screenX), CInt(screenY), CInt(lastX), CInt(lastY))
                ElseIf Not previousValid And entry.ValidPoint Then
                    gfx.DrawLine(invalidPen, CInt(screenX), CInt(screenY), CInt(lastX), CInt(lastY))
                End If
            Else
                ' The first valid point only starts the line; it gets a dot but no segment.
                If noPointYet And entry.ValidPoint Then
                    noPointYet = False
                End If
            End If

            If entry.ValidPoint Then
                gfx.FillEllipse(pointBrush, CInt(screenX - 2), CInt(screenY - 2), 4, 4)
                ' The stored point changes only when the pixel column does, so a later point in
                ' the same column is dotted but not stored.
                If CInt(screenX) <> CInt(lastX) Then
                    lastX = screenX
                    lastY = screenY
                End If
            End If

            previousValid = entry.ValidPoint
        Next
        pointBrush.Dispose()
        validPen.Dispose()
        invalidPen.Dispose()
    End Sub
End Class
End Namespace
