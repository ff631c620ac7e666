' Offsets a polyline sideways, perpendicular to +z, with mitred corners. SmoothPath returns a
' single shifted line, and BuildRibbonSegments returns a ribbon of quads between two shifted
' lines. Both walk the points with the same neighbour choice and pass each corner to
' ComputeCornerPoint, which does the mitre maths and caps extreme results. The optional outside
' neighbours control how the two ends are cut; without them, each end is cut square to its end
' segment.
Imports Framework.GenericClasses.Geometry

Namespace App.Geometry
Friend Class PathBuilder
    Public Shared Function SmoothPath(ByVal points As List(Of Vector3D), ByVal offset As Double, Optional ByVal previousPoint As Vector3D = Nothing, Optional ByVal nextPoint As Vector3D = Nothing) As List(Of Vector3D)
        Dim result As List(Of Vector3D)
        ' Fewer than two points give no direction, so an empty list is returned.
        If points.Count >= 2 Then
            If previousPoint Is Nothing Then
                ' A missing neighbour is mirrored across the end point. Example: points (0,0) and
                ' (10,0) give previousPoint (-10,0) and nextPoint (20,0).
                previousPoint = points(0) - (points(1) - points(0))
            End If

            If nextPoint Is Nothing Then
                nextPoint = points(points.Count - 1) - (points(points.Count - 2) - points(points.Count - 1))
            End If

            Dim offsetPoints As List(Of Vector3D) = New List(Of Vector3D)()

            For i As Integer = 0 To points.Count - 1
                Dim before As Vector3D = Nothing
                Dim current As Vector3D = points(i)
                Dim after As Vector3D = Nothing
                If i = 0 Then
                    before = previousPoint
                Else
                    before = points(i - 1)
                End If

                If i = points.Count - 1 Then
                    after = nextPoint
                Else
                    after = points(i + 1)
                End If

                ' At the first point, the real next point is replaced by a unit step straight on
                ' from previousPoint, so that offset is square to the incoming direction; the last
                ' point likewise uses a unit step back from nextPoint.
                If i = 0 Then
                    after = current + (current - before).Normalized()
                End If

                If i = points.Count - 1 Then
                    before = current - (after - current).Normalized()
                End If

                offsetPoints.Add(ComputeCornerPoint(before, current, after, offset))
            Next

            result = offsetPoints
        Else
            result = New List(Of Vector3D)()
        End If

        Return result
    End Function

    Public Shared Function BuildRibbonSegments(ByVal points As List(Of Vector3D), ByVal width As Double, ByVal offset As Double, Optional ByVal previousPoint As Vector3D = Nothing, Optional ByVal nextPoint As Vector3D = Nothing) As List(Of RibbonSegment)
        Dim result As List(Of RibbonSegment)
        If points.Count >= 2 Then
            If previousPoint Is Nothing Then
                previousPoint = points(0) - (points(1) - points(0))
            End If

            If nextPoint Is Nothing Then
                nextPoint = points(points.Count - 1) - (points(points.Count - 2) - points(points.Count - 1))
            End If

            Dim outerPoints As List(Of Vector3D) = New List(Of Vector3D)()
            Dim innerPoints As List(Of Vector3D) = New List(Of Vector3D)()

            For i As Integer = 0 To points.Count - 1
                Dim before As Vector3D = Nothing
                Dim current As Vector3D = points(i)
                Dim after As Vector3D = Nothing
                If i = 0 Then
                    before = previousPoint
                Else
                    before = points(i - 1)
                End If

                If i = points.Count - 1 Then
                    after = nextPoint
                Else
                    after = points(i + 1)
                End If

                If i = 0 Then
                    after = current + (current - before).Normalized()
                End If

                If i = points.Count - 1 Then
                    before = current - (after - current).Normalized()
                End If

                ' The two edges lie half the width either side of the offset line. Example: width
                ' 4 and offset 1 give offsets 3 and -1.
                outerPoints.Add(ComputeCornerPoint(before, current, after, offset + width / 2.0))
                innerPoints.Add(ComputeCornerPoint(before, current, after, offset - width / 2.0))
            Next

            Dim segments As List(Of RibbonSegment) = New List(Of RibbonSegment)()

            For j As Integer = 0 To points.Count - 2
                ' Corners run outer j, outer j+1, inner j+1, inner j, which goes around the quad,
                ' so n points give n - 1 segments whose triangles ABC and CDA cover each quad.
                Dim cornerA As Vector3D = outerPoints(j)
                Dim cornerB As Vector3D = outerPoints(j + 1)
                Dim cornerC As Vector3D = innerPoints(j + 1)
                Dim cornerD As Vector3D = innerPoints(j)
                segments.Add(New RibbonSegment(cornerA, cornerB, cornerC, cornerD))
            Next

            result = segments
        Else
            result = New List(Of RibbonSegment)()
        End If

        Return result
    End Function

    Public Shared Function ComputeCornerPoint(ByVal previousPoint As Vector3D, ByVal cornerPoint As Vector3D, ByVal nextPoint As Vector3D, ByVal offset As Double) As Vector3D
        Dim direction As Vector3D = (cornerPoint - previousPoint).Normalized()
        Dim side As Vector3D = direction.Cross(New Vector3D(0.0, 0.0, 1.0))
        ' Shifts cornerPoint sideways by offset along the incoming direction crossed with +z, and
        ' back along the incoming direction by offset / tan(half the angle between the legs), so
        ' that the offset lines of both legs meet. On a straight run the angle is π and the
        ' pull-back all but vanishes; at a right-angle turn tan(π/4) = 1, so the pull-back equals
        ' offset.
        Dim corner As Vector3D = cornerPoint - direction * (offset / Math.Tan((cornerPoint - previousPoint).SignedAngle(cornerPoint - nextPoint) / 2.0)) + side * offset
        Dim result As Vector3D
        ' Sharp turns drive the tangent toward zero and the shift toward infinity, so the shift is
        ' capped at 200 units in the same direction. A NaN length fails this comparison, which is
        ' why the NaN check comes second and falls back to the unshifted point.
        If (corner - cornerPoint).Length() > 200.0 Then
            result = cornerPoint + (corner - cornerPoint).Normalized() * 200
        ElseIf Double.IsNaN(corner.x) Or Double.IsNaN(corner.y) Or Double.IsNaN(corner.z) Then
            result = cornerPoint
        Else
            result = corner
        End If

        Return result
    End Function
End Class
End Namespace
