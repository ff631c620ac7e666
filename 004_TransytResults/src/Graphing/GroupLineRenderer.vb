Namespace Graphing
''' <summary>
''' Draws a coordinate graph for category lists - all the plotting variables which will be the height of the bar
''' have the same change variable and the points are arranged in groups
''' </summary>
Friend Class GroupLineRenderer
    Inherits PointRenderer

    Public Sub New()


    End Sub

    ''' <summary>
    ''' Joins one point per group, placed as in GroupedBarRenderer, with lines lineWidth wide and a
    ''' 4x4 dot on each valid point. Every group must have a matching point, or groupPoint stays
    ''' Nothing and ComputeScreen1 throws.
    ''' </summary>
    Public Overrides Sub Draw(gfx As System.Drawing.Graphics, series As GraphSeries, minScale As Global.Framework.GenericClasses.Geometry.Vector3D, lineWidth As Double)
        If Not TypeOf series Is GroupedSeries Then Throw (New System.Exception("The Graphlist cannot be converted to the GraphCategoryList"))

        Dim val1 As Double
        Dim val2 As Double
        Dim val3 As Double
        Dim val4 As Double
        Dim list1 As GroupedSeries = DirectCast(series, GroupedSeries)
        Dim flag1 As Boolean = True
        Dim flag2 As Boolean = True
        Dim brush1 As New SolidBrush(list1.PointColour)
        Dim pen1 As New Pen(list1.PointColour, CType(lineWidth, Single))
        Dim pen2 As New Pen(list1.InvalidPointColour, CType(lineWidth, Single))
        Dim num1 As Integer = 1
        Dim list2 As List(Of GraphGroup) = list1.GetGroupNames()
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
                    ' With a second point the line follows Y2; otherwise it follows Y1.
                    val2 = (Origin.y - Offset.y) - groupPoint.Y2 * Scale.y
                Else
                    val1 = Origin.x + Offset.x + num1 * Scale.x
                    val2 = (Origin.y - Offset.y) - groupPoint.Y1 * Scale.y
                End If
                ' No segment is drawn before the first point has been stored, or when this point
                ' rounds to the same pixel column as the stored one. val3 and val4 hold the last
                ' stored point.
                If Not flag2 And Not CInt(val1) = CInt(val3) Then
                    If flag1 And groupPoint.ValidPoint Then
                        gfx.DrawLine(pen1, CInt(val1), CInt(val2), CInt(val3), CInt(val4))
                    ElseIf Not flag1 And groupPoint.ValidPoint Then
                        gfx.DrawLine(pen2, CInt(val1), CInt(val2), CInt(val3), CInt(val4))
                    End If
                Else
                    If flag2 And groupPoint.ValidPoint Then
                        flag2 = False
                    End If
                End If

                If groupPoint.ValidPoint Then
                    gfx.FillEllipse(brush1, CInt(val1 - 2), CInt(val2 - 2), 4, 4)
                    ' The stored point moves only when the pixel column changes, so points sharing
                    ' a column all join to the first one in it.
                    If CInt(val1) <> CInt(val3) Then
                        val3 = val1
                        val4 = val2
                    End If
                End If
                flag1 = groupPoint.ValidPoint
            End If
            ' An invalid group leaves a gap in x, and the next valid point links back to the last
            ' stored one across that gap.
            num1 += 1
        Next
        brush1.Dispose()
        pen1.Dispose()
        pen2.Dispose()
    End Sub
End Class
End Namespace
