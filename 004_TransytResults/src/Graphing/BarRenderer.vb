Namespace Graphing
''' <summary>
''' Draws each valid DataPoint of a ScatterSeries as a vertical bar one Scale.x wide, shifted 2
''' pixels left of its x position.
''' </summary>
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
        Dim val1 As Double
        Dim val2 As Double
        Dim val4 As Double
        Dim brush1 As SolidBrush = Nothing
        If Not TypeOf series Is ScatterSeries Then Throw (New System.Exception("The Graphlist cannot be converted to the CYOPlist"))
        Dim list1 As ScatterSeries = DirectCast(series, ScatterSeries)
        ' These are the screen y values of the floored axis minimum (val5) and the ceilinged
        ' MaxScale.y (val6). A single-value bar starts at val5 when Y1 is 0 or above and at val6
        ' otherwise.
        Dim val5 As Double = Origin.y - Math.Floor(minScale.y) * Scale.y
        Dim val6 As Double = Origin.y - Math.Ceiling(MaxScale.y) * Scale.y
        For Each entry As DataPoint In list1.Items
            ' A per-point colour overrides the series colour. A new brush is made and disposed for
            ' each point.
            If Not entry.Colour Is Nothing Then
                brush1 = New SolidBrush(entry.Colour.GetColor)
            Else
                brush1 = New SolidBrush(list1.PointColour)
            End If
            entry.ComputeScreen1(Origin, Scale, Offset)
            If Not entry.Point2 Is Nothing Then
                entry.ComputeScreen2(Origin, Scale, Offset)
            End If
            If entry.ValidPoint Then
                ' With a second point the bar spans from Y1 to Y2 rather than from an axis line.
                If Not entry.Point2 Is Nothing Then
                    val1 = Origin.x + Offset.x + entry.X1 * Scale.x
                    val2 = (Origin.y - Offset.y) - entry.Y1 * Scale.y
                    val4 = (Origin.y - Offset.y) - entry.Y2 * Scale.y
                Else
                    val1 = Origin.x + Offset.x + entry.X1 * Scale.x
                    If entry.Y1 >= 0 Then
                        val2 = val5
                    Else
                        val2 = val6
                    End If
                    val4 = (Origin.y - Offset.y) - entry.Y1 * Scale.y
                End If
                ' Coordinates are held within plus or minus 99,999,999 before they are converted
                ' to Single for FillRectangle.
                Dim num4 As Integer = -99999999
                Dim num5 As Integer = 99999999
                ' Screen y grows downward, so the smaller value is the top edge and the height is
                ' never negative.
                If val2 > val4 Then
                    Dim single1 As Single = CSng(Math.Min(CDbl(num5), Math.Max(CDbl(num4), val1 - 2)))
                    Dim single2 As Single = CSng(Math.Min(CDbl(num5), Math.Max(CDbl(num4), val4)))
                    Dim single3 As Single = CSng(Math.Min(CDbl(num5), Math.Max(CDbl(num4), val2 - val4)))
                    gfx.FillRectangle(brush1, single1, single2, CInt(Scale.x), single3)
                Else
                    Dim single4 As Single = CSng(Math.Min(CDbl(num5), Math.Max(CDbl(num4), val1 - 2)))
                    Dim single5 As Single = CSng(Math.Min(CDbl(num5), Math.Max(CDbl(num4), val2)))
                    Dim single6 As Single = CSng(Math.Min(CDbl(num5), Math.Max(CDbl(num4), val4 - val2)))
                    gfx.FillRectangle(brush1, single4, single5, CInt(Scale.x), single6)
                End If
            End If
            brush1.Dispose()
        Next
    End Sub
End Class
End Namespace
