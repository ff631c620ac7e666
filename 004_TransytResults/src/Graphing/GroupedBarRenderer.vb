Namespace Graphing
''' <summary>
''' CategoryBarCoord - all the graph groups are used for the x axis ordinates, don't have bisection
''' </summary>
Friend Class GroupedBarRenderer
    Inherits PointRenderer

    Public Sub New()


    End Sub

    ''' <summary>
    ''' Draws one bar per group, in GetGroupNames order. Group n sits n Scale.x steps right of the
    ''' origin and is barWidth wide.
    ''' </summary>
    Public Overrides Sub Draw(gfx As System.Drawing.Graphics, series As GraphSeries, minScale As Global.Framework.GenericClasses.Geometry.Vector3D, barWidth As Double)
        If Not TypeOf series Is GroupedSeries Then Throw (New System.Exception("The Graphlist cannot be converted to the GraphCategoryList"))

        Dim barX As Double
        Dim barStartY As Double
        Dim barEndY As Double
        Dim groupedSeries As GroupedSeries = DirectCast(series, GroupedSeries)
        ' These are the screen y values of the axis minimum (axisMinY) and MaxScale.y (axisMaxY), offset
        ' included. They are used to spot bars running past the plot limits.
        Dim axisMinY As Double = Origin.y - minScale.y * Scale.y - Offset.y
        Dim axisMaxY As Double = Origin.y - MaxScale.y * Scale.y - Offset.y
        Dim brush As New SolidBrush(groupedSeries.PointColour)
        Dim groupSlot As Integer = 1
        Dim groups As List(Of GraphGroup) = groupedSeries.GetGroupNames()
        ' Takes the first point whose GraphGroup is this same instance, and later points in that
        ' group are ignored. Every group must have a point; otherwise groupPoint stays Nothing and
        ' ComputeScreen1 throws.
        For Each currentGroup As GraphGroup In groups
            Dim groupPoint As GroupedPoint = Nothing
            For Each item As GraphPoint In groupedSeries.Items
                If (TypeOf item Is GroupedPoint) AndAlso (CType(item, GroupedPoint).GraphGroup Is currentGroup) Then
                    groupPoint = CType(item, GroupedPoint)
                    Exit For
                End If
            Next
            groupPoint.ComputeScreen1(Origin, Scale, Offset)
            If Not groupPoint.Point2 Is Nothing Then
                groupPoint.ComputeScreen2(Origin, Scale, Offset)
            End If
            If groupPoint.ValidPoint Then
                If Not groupPoint.Point2 Is Nothing Then
                    barX = Origin.x + Offset.x + groupSlot * Scale.x
                    'category graphs use the absolute height of the bar as ordinate and we must use the height of the first point
                    barStartY = (Origin.y - Offset.y) - (groupPoint.Y1) * Scale.y
                    barEndY = (Origin.y - Offset.y) - (groupPoint.Y2) * Scale.y
                Else
                    ' Both branches start a single-value bar at the line where Y equals 0.
                    barX = Origin.x + Offset.x + groupSlot * Scale.x
                    If groupPoint.Y1 >= 0 Then
                        'category graphs use the absolute height of the bar as ordinate
                        barStartY = Origin.y - Offset.y
                    Else
                        barStartY = Origin.y - Offset.y
                    End If
                    barEndY = (Origin.y - Offset.y) - (groupPoint.Y1) * Scale.y
                End If
                ' The smaller screen y is the top edge, so a bar can be drawn from either end.
                If barStartY > barEndY Then
                    gfx.FillRectangle(brush, CType(barX, Single), CType(barEndY, Single), CType(barWidth, Single), CType(barStartY, Single) - CType(barEndY, Single))
                Else
                    gfx.FillRectangle(brush, CType(barX, Single), CType(barStartY, Single), CType(barWidth, Single), CType(barEndY, Single) - CType(barStartY, Single))
                End If
                'plot the maximum and minimum
                Dim arrowPosition As Framework.GenericClasses.Geometry.Vector3D = Nothing
                ' A bar crossing the MaxScale line gets an Up arrow 16 pixels below that line. A
                ' bar crossing the minimum line gets a Down arrow 16 pixels above it. There are
                ' two checks for each line because barStartY and barEndY can be in either order.
                If barEndY < axisMaxY AndAlso barStartY > axisMaxY Then
                    arrowPosition = New Framework.GenericClasses.Geometry.Vector3D(barX, CType(axisMaxY + 16, Single))
                    Me.DrawArrow(gfx, arrowPosition, barWidth, PointRenderer.ArrowDirection.Up)
                End If

                If barStartY > axisMinY AndAlso barEndY < axisMinY Then
                    arrowPosition = New Framework.GenericClasses.Geometry.Vector3D(barX, CType(axisMinY - 16, Single))
                    Me.DrawArrow(gfx, arrowPosition, barWidth, PointRenderer.ArrowDirection.Down)
                End If

                If barEndY > axisMinY AndAlso barStartY < axisMinY Then
                    arrowPosition = New Framework.GenericClasses.Geometry.Vector3D(barX, CType(axisMinY - 16, Single))
                    Me.DrawArrow(gfx, arrowPosition, barWidth, PointRenderer.ArrowDirection.Down)
                End If


                If barStartY < axisMaxY AndAlso barEndY > axisMaxY Then
                    arrowPosition = New Framework.GenericClasses.Geometry.Vector3D(barX, CType(axisMaxY + 16, Single))
                    Me.DrawArrow(gfx, arrowPosition, barWidth, PointRenderer.ArrowDirection.Up)
                End If
            End If
            ' Advances for every group, including invalid ones, so each group keeps its own x
            ' slot.
            groupSlot += 1
        Next
        brush.Dispose()
    End Sub
End Class
End Namespace
