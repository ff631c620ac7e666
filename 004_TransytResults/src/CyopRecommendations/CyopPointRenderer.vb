' Draws a saturation series as vertical bars, one for each valid point, with an oversaturated
' segment on top and an undersaturated segment below it. A bar gets an extra outline when the
' series marks its point as the minimum practical or the lowest network point. Bar x and top come
' from the renderer's Origin and Scale, which must be set before Draw is called, and the shared
' bar base comes from the position argument. Points are visited in the series' X1 order, because
' reading Items sorts them.
Imports Framework.GenericClasses.Geometry
Imports Graphing

Namespace CyopRecommendations
Friend Class CyopPointRenderer
    Inherits PointRenderer

    Public Overrides Sub Draw(ByVal graphics As System.Drawing.Graphics, ByVal series As GraphSeries, ByVal position As Vector3D, ByVal width As Double)
        ' Only a CyopGraphSeries carries the colours and marked points this method needs, so any
        ' other series is rejected with an exception.
        If Not TypeOf series Is CyopGraphSeries Then
            Throw New Exception("The Graphlist cannot be converted to the CYOPlist")
        End If
        Dim cyopSeries As CyopGraphSeries = DirectCast(series, CyopGraphSeries)

        Dim underBrush As SolidBrush = New SolidBrush(cyopSeries.UnderSaturatedColour)
        Dim overBrush As SolidBrush = New SolidBrush(cyopSeries.OverSaturatedColour)
        Dim minPracticalBrush As SolidBrush = New SolidBrush(cyopSeries.MinPracticalPIColour)
        Dim lowestNetworkBrush As SolidBrush = New SolidBrush(cyopSeries.LowestNetworkPIColour)
        Dim barX, barTop, splitY As Double
        ' This is the baseline shared by every bar, and position.y is rounded to an integer before
        ' it is scaled.
        Dim baseY = Origin.y - CInt(position.y) * Scale.y

        For Each point As SaturationPoint In cyopSeries.Items

            ' skip invalid points
            If point.ValidPoint Then


                ' draw bars
                barX = Origin.x + point.X1 * Scale.x
                barTop = Origin.y - point.Y1 * Scale.y


                Dim pen As Pen

                ' Stores the point's screen position on the point itself; unlike barX and barTop,
                ' that position also includes Offset.
                point.ComputeScreen1(Origin, Scale, Offset)

                ' Example: baseY 300, barTop 100 and 25 percent give splitY 250, so the top 50
                ' pixels are oversaturated and the lower 150 undersaturated. At 0 percent the
                ' whole bar is undersaturated, and at 100 percent the whole bar is oversaturated.
                splitY = baseY - ((baseY - barTop) * (point.PercentageOversaturatedLinks / 100))


                ' draw oversaturation bars
                graphics.FillRectangle(overBrush, _
                                         CInt(barX - width / 2), _
                                         CInt(barTop), _
                                         CInt(width), _
                                         CInt(baseY) - CInt(splitY))

                ' draw undersaturation bars
                graphics.FillRectangle(underBrush, _
                                         CInt(barX - width / 2), _
                                         CInt(barTop) + (CInt(baseY) - CInt(splitY)), _
                                         CInt(width), _
                                         CInt(splitY) - CInt(barTop))

                ' The marked points are matched by reference, and when a point is both, the
                ' minimum practical colour wins. The outline starts one pixel left of the bar and
                ' is one pixel wider: width 10 gives x from barX-6 with width 11.
                If cyopSeries.MinPracticalGraphPoint Is point Or _
                   cyopSeries.LowestNetworkPIGraphPoint Is point Then
                    If cyopSeries.MinPracticalGraphPoint Is point Then
                        pen = New Pen(minPracticalBrush, 2)
                    Else
                        pen = New Pen(lowestNetworkBrush, 2)
                    End If
                    graphics.DrawRectangle(pen, _
                                            CInt(barX - (width + 2) / 2), _
                                            CInt(barTop), _
                                            CInt(width + 1), _
                                            CInt(baseY) - CInt(barTop))
                    pen.Dispose()

                End If

            End If

        Next

        underBrush.Dispose()
        overBrush.Dispose()
        minPracticalBrush.Dispose()
        lowestNetworkBrush.Dispose()

    End Sub

End Class
End Namespace
