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

        Dim val1 As Double
        Dim val2 As Double
        Dim val3 As Double
        Dim list1 As GroupedSeries = DirectCast(series, GroupedSeries)
        ' These are the screen y values of the axis minimum (val6) and MaxScale.y (val7), offset
        ' included. They are used to spot bars running past the plot limits.
        Dim val6 As Double = Origin.y - minScale.y * Scale.y - Offset.y
        Dim val7 As Double = Origin.y - MaxScale.y * Scale.y - Offset.y
        Dim brush1 As New SolidBrush(list1.PointColour)
        Dim num1 As Integer = 1
        Dim list2 As List(Of GraphGroup) = list1.GetGroupNames()
        ' Takes the first point whose GraphGroup is this same instance, and later points in that
        ' group are ignored. Every group must have a point; otherwise groupPoint stays Nothing and
        ' ComputeScreen1 throws.
        For Each currentGroup As GraphGroup In list2
            Dim groupPoint As GroupedPoint = Nothing
            For Each item As GraphPoint In list1.Items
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
                    val1 = Origin.x + Offset.x + num1 * Scale.x
                    'category graphs use the absolute height of the bar as ordinate and we must use the height of the first point
                    val2 = (Origin.y - Offset.y) - (groupPoint.Y1) * Scale.y
                    val3 = (Origin.y - Offset.y) - (groupPoint.Y2) * Scale.y
                Else
                    ' Both branches start a single-value bar at the line where Y equals 0.
                    val1 = Origin.x + Offset.x + num1 * Scale.x
                    If groupPoint.Y1 >= 0 Then
                        'category graphs use the absolute height of the bar as ordinate
                        val2 = Origin.y - Offset.y
                    Else
                        val2 = Origin.y - Offset.y
                    End If
                    val3 = (Origin.y - Offset.y) - (groupPoint.Y1) * Scale.y
                End If
                ' The smaller screen y is the top edge, so a bar can be drawn from either end.
                If val2 > val3 Then
                    gfx.FillRectangle(brush1, CType(val1, Single), CType(val3, Single), CType(barWidth, Single), CType(val2, Single) - CType(val3, Single))
                Else
                    gfx.FillRectangle(brush1, CType(val1, Single), CType(val2, Single), CType(barWidth, Single), CType(val3, Single) - CType(val2, Single))
                End If
                'plot the maximum and minimum
                Dim arrowPosition As Framework.GenericClasses.Geometry.Vector3D = Nothing
                ' A bar crossing the MaxScale line gets an Up arrow 16 pixels below that line. A
                ' bar crossing the minimum line gets a Down arrow 16 pixels above it. There are
                ' two checks for each line because val2 and val3 can be in either order.
                If val3 < val7 AndAlso val2 > val7 Then
                    arrowPosition = New Framework.GenericClasses.Geometry.Vector3D(val1, CType(val7 + 16, Single))
                    Me.DrawArrow(gfx, arrowPosition, barWidth, PointRenderer.ArrowDirection.Up)
                End If

                If val2 > val6 AndAlso val3 < val6 Then
                    arrowPosition = New Framework.GenericClasses.Geometry.Vector3D(val1, CType(val6 - 16, Single))
                    Me.DrawArrow(gfx, arrowPosition, barWidth, PointRenderer.ArrowDirection.Down)
                End If

                If val3 > val6 AndAlso val2 < val6 Then
                    arrowPosition = New Framework.GenericClasses.Geometry.Vector3D(val1, CType(val6 - 16, Single))
                    Me.DrawArrow(gfx, arrowPosition, barWidth, PointRenderer.ArrowDirection.Down)
                End If


                If val2 < val7 AndAlso val3 > val7 Then
                    arrowPosition = New Framework.GenericClasses.Geometry.Vector3D(val1, CType(val7 + 16, Single))
                    Me.DrawArrow(gfx, arrowPosition, barWidth, PointRenderer.ArrowDirection.Up)
                End If
            End If
            ' Advances for every group, including invalid ones, so each group keeps its own x
            ' slot.
            num1 += 1
        Next
        brush1.Dispose()
    End Sub
End Class
End Namespace
