' Joins the points of a GroupedSeries in group order with a line and marks each valid point with a
' 4-pixel dot. Groups come from GetGroupNames, and for each one the first GroupedPoint in Items
' whose GraphGroup is that same object supplies the value. The x position is the group's 1-based
' slot times Scale.x rather than a value from the point, so groups are evenly spaced. Pens and the
' brush are created once and disposed after the loop.
Namespace Graphing
''' <summary>
''' Draws a coordinate graph for category lists - all the plotting variables which will be the height of the bar
''' have the same change variable and the points are arranged in groups
''' </summary>
Friend Class GroupLineRenderer
    Inherits PointRenderer

    Public Sub New()


    End Sub

    Public Overrides Sub Draw(gfx As System.Drawing.Graphics, series As GraphSeries, minScale As Global.Framework.GenericClasses.Geometry.Vector3D, lineWidth As Double)
        ' Only a GroupedSeries is accepted; anything else throws System.Exception.
        If Not TypeOf series Is GroupedSeries Then Throw (New System.Exception("The Graphlist cannot be converted to the GraphCategoryList"))

        Dim screenX As Double
        Dim screenY As Double
        Dim lastX As Double
        Dim lastY As Double
        Dim grouped As GroupedSeries = DirectCast(series, GroupedSeries)
        Dim previousValid As Boolean = True
        Dim noPointYet As Boolean = True
        Dim pointBrush As New SolidBrush(grouped.PointColour)
        Dim validPen As New Pen(grouped.PointColour, CType(lineWidth, Single))
        Dim invalidPen As New Pen(grouped.InvalidPointColour, CType(lineWidth, Single))
        ' Slots start at 1, so with Origin.x 50, Offset.x 0 and Scale.x 40 the first group sits at
        ' x 90 and the second at 130. The slot advances even for a group whose point is invalid,
        ' which leaves a gap in the spacing.
        Dim groupNumber As Integer = 1
        Dim groups As List(Of GraphGroup) = grouped.GetGroupNames()
        For Each currentGroup As GraphGroup In groups
            Dim groupPoint As GroupedPoint = Nothing
            For Each item As GraphPoint In grouped.Items
                ' Matching uses Is, so a group with the same name but a different object finds
                ' nothing. Every listed group needs a matching point, because groupPoint is
                ' dereferenced just below.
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
                ' With a second point the line passes through Y2; otherwise it passes through Y1.
                If Not groupPoint.Point2 Is Nothing Then
                    screenX = Origin.x + Offset.x + groupNumber * Scale.x
                    screenY = (Origin.y - Offset.y) - groupPoint.Y2 * Scale.y
                Else
                    screenX = Origin.x + Offset.x + groupNumber * Scale.x
                    screenY = (Origin.y - Offset.y) - groupPoint.Y1 * Scale.y
                End If
                ' No segment is drawn before the first point has been stored, or when this point
                ' rounds to the same pixel column as the stored one. lastX and lastY hold the last
                ' stored point.
                If Not noPointYet And Not CInt(screenX) = CInt(lastX) Then
                    If previousValid And groupPoint.ValidPoint Then
                        gfx.DrawLine(validPen, CInt(screenX), CInt(screenY), CInt(lastX), CInt(lastY))
                    ElseIf Not previousValid And groupPoint.ValidPoint Then
                        gfx.DrawLine(invalidPen, CInt(screenX), CInt(screenY), CInt(lastX), CInt(lastY))
                    End If
                Else
                    If noPointYet And groupPoint.ValidPoint Then
                        noPointYet = False
                    End If
                End If

                If groupPoint.ValidPoint Then
                    gfx.FillEllipse(pointBrush, CInt(screenX - 2), CInt(screenY - 2), 4, 4)
                    ' lastX and lastY move only when the pixel column changes, so when several
                    ' points fall in one column, the first of them stays the anchor for the next
                    ' segment.
                    If CInt(screenX) <> CInt(lastX) Then
                        lastX = screenX
                        lastY = screenY
                    End If
                End If
                previousValid = groupPoint.ValidPoint
            End If
            groupNumber += 1
        Next
        pointBrush.Dispose()
        validPen.Dispose()
        invalidPen.Dispose()
    End Sub
End Class
End Namespace
