' Fills one vertical rectangle per valid entry of a ScatterSeries, in the entry's own colour or
' else the series PointColour. An entry with a second point spans Y1 to Y2, and a single-value
' entry spans from one of the axis edge lines to Y1. Each rectangle is Scale.x pixels wide and
' starts 2 pixels left of the entry's x, and its edges are clamped before drawing.
Namespace Graphing
Friend Class BarRenderer
    Inherits PointRenderer

    Private _colour As Color = Color.Green

    Public Property Colour As Color
        Get
            Return _colour
        End Get
        Set(ByVal value As Color)
            _colour = value
        End Set
    End Property

    Public Overrides Sub Draw(gfx As System.Drawing.Graphics, series As GraphSeries, minScale As Global.Framework.GenericClasses.Geometry.Vector3D, barWidth As Double)
        Dim barX As Double
        Dim barStartY As Double
        Dim barEndY As Double
        Dim brush As SolidBrush = Nothing
        ' Any other series type throws System.Exception before anything is drawn.
        If Not TypeOf series Is ScatterSeries Then Throw (New System.Exception("The Graphlist cannot be converted to the CYOPlist"))
        Dim scatterSeries As ScatterSeries = DirectCast(series, ScatterSeries)
        ' These are the screen y values of the floored axis minimum (axisMinY) and the ceilinged
        ' MaxScale.y (axisMaxY). A single-value bar starts at axisMinY when Y1 is 0 or above and at axisMaxY
        ' otherwise.
        Dim axisMinY As Double = Origin.y - Math.Floor(minScale.y) * Scale.y
        Dim axisMaxY As Double = Origin.y - Math.Ceiling(MaxScale.y) * Scale.y
        ' A new brush is made for each entry and disposed at the end of the same pass, including
        ' for entries that draw nothing.
        For Each entry As DataPoint In scatterSeries.Items
            If Not entry.Colour Is Nothing Then
                brush = New SolidBrush(entry.Colour.GetColor)
            Else
                brush = New SolidBrush(scatterSeries.PointColour)
            End If
            ' Screen positions are computed before ValidPoint is read, and the second one only for
            ' entries that have a Point2.
            entry.ComputeScreen1(Origin, Scale, Offset)
            If Not entry.Point2 Is Nothing Then
                entry.ComputeScreen2(Origin, Scale, Offset)
            End If
            If entry.ValidPoint Then
                If Not entry.Point2 Is Nothing Then
                    barX = Origin.x + Offset.x + entry.X1 * Scale.x
                    barStartY = (Origin.y - Offset.y) - entry.Y1 * Scale.y
                    barEndY = (Origin.y - Offset.y) - entry.Y2 * Scale.y
                Else
                    barX = Origin.x + Offset.x + entry.X1 * Scale.x
                    ' Example: Origin.y 300, Offset.y 0, Scale.y 10, minScale.y 0 and Y1 5 give
                    ' barStartY 300 and barEndY 250.
                    If entry.Y1 >= 0 Then
                        barStartY = axisMinY
                    Else
                        barStartY = axisMaxY
                    End If
                    barEndY = (Origin.y - Offset.y) - entry.Y1 * Scale.y
                End If
                ' Coordinates and height are capped at plus or minus 99999999 before the
                ' conversion to Single, so far off-scale values become a fixed bound.
                Dim minCoordinate As Integer = -99999999
                Dim maxCoordinate As Integer = 99999999
                ' The smaller y is used as the top so the height is positive; in the example
                ' above, the top is 250 and the height is 50.
                If barStartY > barEndY Then
                    Dim barLeft As Single = CSng(Math.Min(CDbl(maxCoordinate), Math.Max(CDbl(minCoordinate), barX - 2)))
                    Dim barTop As Single = CSng(Math.Min(CDbl(maxCoordinate), Math.Max(CDbl(minCoordinate), barEndY)))
                    Dim barHeight As Single = CSng(Math.Min(CDbl(maxCoordinate), Math.Max(CDbl(minCoordinate), barStartY - barEndY)))
                    gfx.FillRectangle(brush, barLeft, barTop, CInt(Scale.x), barHeight)
                Else
                    Dim barLeft As Single = CSng(Math.Min(CDbl(maxCoordinate), Math.Max(CDbl(minCoordinate), barX - 2)))
                    Dim barTop As Single = CSng(Math.Min(CDbl(maxCoordinate), Math.Max(CDbl(minCoordinate), barStartY)))
                    Dim barHeight As Single = CSng(Math.Min(CDbl(maxCoordinate), Math.Max(CDbl(minCoordinate), barEndY - barStartY)))
                    gfx.FillRectangle(brush, barLeft, barTop, CInt(Scale.x), barHeight)
                End If
            End If
            brush.Dispose()
        Next
    End Sub
End Class
End Namespace
