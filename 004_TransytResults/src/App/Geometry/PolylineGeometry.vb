' Static 2D polyline helpers: offsetting, projection onto lines, arc-length measuring and
' sampling, clipping between boundary polylines, segment intersection, and a tolerance test for
' whether two segments run alongside each other. A polyline is a list of Vector3D whose
' consecutive pairs are its segments, and most methods loop over those pairs. The length-based
' methods build on GetPolylineLength, and the clipping and crossing searches build on
' GetSegmentIntersection, which wraps GetLineIntersection. Intersections are computed from x and y
' alone and come back with z = 0.
Namespace App.Geometry
Friend Class PolylineGeometry
    Public Shared Function OffsetPolyline(ByVal points As List(Of Framework.GenericClasses.Geometry.Vector3D), ByVal offset As Double) As List(Of Framework.GenericClasses.Geometry.Vector3D)
        Dim list As New List(Of Framework.GenericClasses.Geometry.Vector3D)
        Dim lastIndex As Integer = (points.Count - 1)
        Dim i As Integer = 0
        Do While (i <= lastIndex)
            Dim direction As Framework.GenericClasses.Geometry.Vector3D = Nothing
            ' The direction is the forward difference at the first point, the backward difference
            ' at the last, and next minus previous in between, so interior points follow the
            ' combined heading of both neighbours.
            If (i = 0) Then
                direction = (points.Item((i + 1)) - points.Item(i)).Normalized()
            ElseIf (i = (points.Count - 1)) Then
                direction = (points.Item(i) - points.Item((i - 1))).Normalized()
            Else
                direction = (points.Item((i + 1)) - points.Item((i - 1))).Normalized()
            End If
            ' Crossing the direction with the z axis gives a perpendicular in the xy plane; the
            ' point is moved against it by offset, so the sign of offset picks the side.
            Dim normal As Framework.GenericClasses.Geometry.Vector3D = direction.Cross(New Framework.GenericClasses.Geometry.Vector3D(0, 0, 1))
            Dim offsetPoint As Framework.GenericClasses.Geometry.Vector3D = points.Item(i) - normal * offset
            list.Add(offsetPoint)
            i += 1
        Loop
        Return list
    End Function

    Public Shared Function ProjectPointOntoLine(ByVal point As Framework.GenericClasses.Geometry.Vector3D, ByVal lineStart As Framework.GenericClasses.Geometry.Vector3D, ByVal lineEnd As Framework.GenericClasses.Geometry.Vector3D) As Framework.GenericClasses.Geometry.Vector3D
        Dim lineLength As Double = (lineEnd - lineStart).Length()
        ' The fraction is the dot product of (point - lineStart) with the line vector, divided by
        ' that vector's squared length: 0 is lineStart, 1 is lineEnd, and values outside 0..1 fall
        ' on the extension. Example: point (3,4) on (0,0)-(10,0) gives 0.3 and (3,0).
        Dim fraction As Double = (((((point.x - lineStart.x) * (lineEnd.x - lineStart.x)) + ((point.y - lineStart.y) * (lineEnd.y - lineStart.y))) + ((point.z - lineStart.z) * (lineEnd.z - lineStart.z))) / (lineLength * lineLength))
        Return lineStart + (lineEnd - lineStart) * fraction
    End Function

    Public Shared Function FindNearestPointOnPolyline(ByVal point As Framework.GenericClasses.Geometry.Vector3D, ByVal points As List(Of Framework.GenericClasses.Geometry.Vector3D)) As Framework.GenericClasses.Geometry.Vector3D
        Dim nearest As Framework.GenericClasses.Geometry.Vector3D = Nothing
        ' 99999 is the starting bound, so a projection whose excess is not below it is never
        ' chosen; with fewer than two points the result stays Nothing.
        Dim bestExcess As Double = 99999
        Dim lastIndex As Integer = (points.Count - 2)
        Dim i As Integer = 0
        Do While (i <= lastIndex)
            Dim projected As Framework.GenericClasses.Geometry.Vector3D = PolylineGeometry.ProjectPointOntoLine(point, points.Item(i), points.Item((i + 1)))
            If (Not projected Is Nothing) Then
                Dim segmentLength As Double = (points.Item((i + 1)) - points.Item(i)).Length()
                Dim distanceToEnd As Double = (points.Item((i + 1)) - projected).Length()
                Dim distanceToStart As Double = (points.Item(i) - projected).Length()
                ' Excess is how far the farther segment end lies beyond one segment length from
                ' the projection: it is at most 0 inside the segment and equals the overshoot past
                ' an end. Example: for length 10, a projection 3 from the start gives -3, and one
                ' 2 past the end gives 2.
                Dim excess As Double = Math.Max((distanceToEnd - segmentLength), (distanceToStart - segmentLength))
                If (excess < bestExcess) Then
                    bestExcess = excess
                    nearest = projected
                End If
            End If
            i += 1
        Loop
        Return nearest
    End Function

    Public Shared Function GetPolylineLengthInUnits(ByVal points As List(Of Framework.GenericClasses.Geometry.Vector3D), ByVal context As DiagramNodes.DiagramContext) As FrameworkModelUnits.UnitDistance
        Return PolylineGeometry.ToScaledDistance(PolylineGeometry.GetPolylineLength(points), context)
    End Function

    Public Shared Function ToScaledDistance(ByVal distance As Double, ByVal context As DiagramNodes.DiagramContext) As FrameworkModelUnits.UnitDistance
        ' A diagram distance is divided by the world scale and tagged as metres; for example, 50
        ' at scale 10 gives 5 metres.
        Return New FrameworkModelUnits.UnitDistance((distance / context.World.Scale.Scale), Cpdm.Units.Phase.Metre)
    End Function

    Public Shared Function GetPolylineLength(ByVal points As List(Of Framework.GenericClasses.Geometry.Vector3D)) As Double
        Dim total As Double = 0
        ' Each consecutive segment length is added; an empty or single-point list gives 0.
        Dim lastIndex As Integer = (points.Count - 2)
        Dim i As Integer = 0
        Do While (i <= lastIndex)
            total += (points.Item((i + 1)) - points.Item(i)).Length()
            i += 1
        Loop
        Return total
    End Function

    Public Shared Function GetPointAtFraction(ByVal points As List(Of Framework.GenericClasses.Geometry.Vector3D), ByVal fraction As Double) As Framework.GenericClasses.Geometry.Vector3D
        Dim result As Framework.GenericClasses.Geometry.Vector3D
        ' Segment lengths are accumulated until the segment holding the target arc distance, then
        ' the point is interpolated inside it. Example: (0,0),(4,0),(4,3) has length 7, fraction
        ' 0.5 targets 3.5, and the first segment's ratio 0.875 gives (3.5,0).
        Dim targetDistance As Double = (PolylineGeometry.GetPolylineLength(points) * fraction)
        Dim travelled As Double = 0
        Dim lastIndex As Integer = (points.Count - 2)
        Dim i As Integer = 0
        Do While (i <= lastIndex)
            Dim segmentLength As Double = (points.Item((i + 1)) - points.Item(i)).Length()
            ' Using <= skips a segment that ends exactly on the target, so the point is taken at
            ' ratio 0 of the next one; a zero-length segment is always skipped here and never
            ' divided by.
            If ((travelled + segmentLength) <= targetDistance) Then
                travelled += segmentLength
                i += 1
                Continue Do
            End If
            ' A negative fraction lands here on the first segment with a negative ratio, which
            ' gives a point before the first vertex on that segment's line.
            Dim segmentFraction As Double = ((targetDistance - travelled) / segmentLength)
            result = points.Item(i) + (points.Item((i + 1)) - points.Item(i)) * segmentFraction
            Return result
        Loop
        ' Fractions at or past the end return the last point; an empty list throws on this index.
        Return points.Item((points.Count - 1))
    End Function

    Public Shared Function GetSubPolyline(ByVal points As List(Of Framework.GenericClasses.Geometry.Vector3D), ByVal startFraction As Double, ByVal endFraction As Double) As List(Of Framework.GenericClasses.Geometry.Vector3D)
        ' The fractions are swapped so the start is never after the end.
        If (startFraction > endFraction) Then
            Dim temp As Double = startFraction
            startFraction = endFraction
            endFraction = temp
        End If
        If (points.Count = 0) Then
            Return New List(Of Framework.GenericClasses.Geometry.Vector3D)
        End If
        Dim totalLength As Double = PolylineGeometry.GetPolylineLength(points)
        Dim startDistance As Double = (totalLength * startFraction)
        Dim endDistance As Double = (totalLength * endFraction)
        Dim travelled As Double = 0
        Dim started As Boolean = False
        Dim list As New List(Of Framework.GenericClasses.Geometry.Vector3D)
        Dim lastIndex As Integer = (points.Count - 2)
        Dim i As Integer = 0
        Do While (i <= lastIndex)
            Dim segmentLength As Double = (points.Item((i + 1)) - points.Item(i)).Length()
            ' The start point goes on the first segment whose far end passes startDistance, and
            ' the clamp keeps it inside that segment. Example: (0,0),(10,0),(10,10) with 0.25 to
            ' 0.75 gives distances 5 and 15 and returns (5,0),(10,0),(10,5).
            If (Not started And ((travelled + segmentLength) > startDistance)) Then
                Dim startRatio As Double = ((startDistance - travelled) / segmentLength)
                startRatio = Math.Max(CDbl(0), Math.Min(CDbl(1), startRatio))
                Dim startPoint As Framework.GenericClasses.Geometry.Vector3D = points.Item(i) + (points.Item((i + 1)) - points.Item(i)) * startRatio
                list.Add(startPoint)
                started = True
            End If
            If started Then
                ' While a segment ends before endDistance its far vertex is kept; on the segment
                ' that reaches it, possibly the start segment itself, the end is interpolated and
                ' the list returned at once.
                If ((travelled + segmentLength) <= endDistance) Then
                    list.Add(points.Item((i + 1)))
                Else
                    Dim endRatio As Double = ((endDistance - travelled) / segmentLength)
                    endRatio = Math.Max(CDbl(0), Math.Min(CDbl(1), endRatio))
                    Dim endPoint As Framework.GenericClasses.Geometry.Vector3D = points.Item(i) + (points.Item((i + 1)) - points.Item(i)) * endRatio
                    list.Add(endPoint)
                    Return list
                End If
            End If
            travelled += segmentLength
            i += 1
        Loop
        ' This is reached when endDistance is at or past the total length, which ends the list
        ' with the last vertex, or when startDistance is never passed, which leaves it empty.
        Return list
    End Function

    Public Shared Function ClipPolylineByPolylines(ByVal points As List(Of Framework.GenericClasses.Geometry.Vector3D), ByVal startBoundary As List(Of Framework.GenericClasses.Geometry.Vector3D), ByVal endBoundary As List(Of Framework.GenericClasses.Geometry.Vector3D)) As List(Of Framework.GenericClasses.Geometry.Vector3D)
        Dim list As New List(Of Framework.GenericClasses.Geometry.Vector3D)
        Dim started As Boolean = False
        Dim lastIndex As Integer = (points.Count - 2)
        Dim i As Integer = 0
        Do While (i <= lastIndex)
            ' Each vertex is collected provisionally, and a crossing of the start boundary
            ' discards everything so far and restarts the list at that crossing; the last start
            ' crossing found in segment-then-boundary order wins.
            list.Add(points.Item(i))
            Dim lastStartIndex As Integer = (startBoundary.Count - 2)
            Dim j As Integer = 0
            Do While (j <= lastStartIndex)
                Dim startCrossing As Framework.GenericClasses.Geometry.Vector3D = PolylineGeometry.GetSegmentIntersection(points.Item(i), points.Item((i + 1)), startBoundary.Item(j), startBoundary.Item((j + 1)))
                If (Not startCrossing Is Nothing) Then
                    started = True
                    list.Clear()
                    list.Add(startCrossing)
                End If
                j += 1
            Loop
            ' Once started, the same segment is checked against the end boundary, so a segment
            ' crossing both boundaries yields just the two crossing points; the first end crossing
            ' found ends the result.
            If started Then
                Dim lastEndIndex As Integer = (endBoundary.Count - 2)
                Dim k As Integer = 0
                Do While (k <= lastEndIndex)
                    Dim endCrossing As Framework.GenericClasses.Geometry.Vector3D = PolylineGeometry.GetSegmentIntersection(points.Item(i), points.Item((i + 1)), endBoundary.Item(k), endBoundary.Item((k + 1)))
                    If Not endCrossing Is Nothing Then
                        list.Add(endCrossing)
                        Return list
                    End If
                    k += 1
                Loop
            End If
            i += 1
        Loop
        ' Nothing, not an empty list, comes back when there is no start crossing or no end
        ' crossing after it.
        Return Nothing
    End Function

    Public Shared Function FindNearestIntersection(ByVal points As List(Of Framework.GenericClasses.Geometry.Vector3D), ByVal other As List(Of Framework.GenericClasses.Geometry.Vector3D)) As Framework.GenericClasses.Geometry.Vector3D
        ' Segments of points are tried in order, and only the first one that crosses any segment
        ' of other counts; among its crossings, the one nearest that segment's start vertex is
        ' returned.
        Dim lastIndex As Integer = (points.Count - 2)
        Dim i As Integer = 0
        Do While (i <= lastIndex)
            Dim list As New List(Of Framework.GenericClasses.Geometry.Vector3D)
            Dim lastOtherIndex As Integer = (other.Count - 2)
            Dim j As Integer = 0
            Do While (j <= lastOtherIndex)
                Dim crossing As Framework.GenericClasses.Geometry.Vector3D = PolylineGeometry.GetSegmentIntersection(points.Item(i), points.Item((i + 1)), other.Item(j), other.Item((j + 1)))
                If Not crossing Is Nothing Then
                    list.Add(crossing)
                End If
                j += 1
            Loop
            If (list.Count > 0) Then
                Dim nearestDistance As Double = (list.Item(0) - points.Item(i)).Length()
                Dim nearest As Framework.GenericClasses.Geometry.Vector3D = list.Item(0)
                For Each candidate As Framework.GenericClasses.Geometry.Vector3D In list
                    Dim distance As Double = (candidate - points.Item(i)).Length()
                    If (distance < nearestDistance) Then
                        nearestDistance = distance
                        nearest = candidate
                    End If
                Next
                Return nearest
            End If
            i += 1
        Loop
        Return Nothing
    End Function

    Public Shared Function GetSegmentIntersection(ByVal start1 As Framework.GenericClasses.Geometry.Vector3D, ByVal end1 As Framework.GenericClasses.Geometry.Vector3D, ByVal start2 As Framework.GenericClasses.Geometry.Vector3D, ByVal end2 As Framework.GenericClasses.Geometry.Vector3D) As Framework.GenericClasses.Geometry.Vector3D
        Dim intersection As Framework.GenericClasses.Geometry.Vector3D = PolylineGeometry.GetLineIntersection(start1, end1, start2, end2)
        If (intersection Is Nothing) Then
            Return Nothing
        End If
        Dim length1 As Double = (end1 - start1).Length()
        Dim distanceToEnd1 As Double = (intersection - end1).Length()
        Dim distanceToStart1 As Double = (intersection - start1).Length()
        ' A point on the line lies within a segment exactly when its distance to each end is at
        ' most the segment length, so points past either end are rejected and endpoints are kept.
        ' Example: for (0,0)-(10,0), point (12,0) is 12 from the start and is rejected.
        If (distanceToEnd1 > length1) Or (distanceToStart1 > length1) Then
            Return Nothing
        End If
        Dim length2 As Double = (end2 - start2).Length()
        Dim distanceToEnd2 As Double = (intersection - end2).Length()
        Dim distanceToStart2 As Double = (intersection - start2).Length()
        If (distanceToEnd2 > length2) Or (distanceToStart2 > length2) Then
            Return Nothing
        End If
        Return intersection
    End Function

    Public Shared Function GetLineIntersection(ByVal start1 As Framework.GenericClasses.Geometry.Vector3D, ByVal end1 As Framework.GenericClasses.Geometry.Vector3D, ByVal start2 As Framework.GenericClasses.Geometry.Vector3D, ByVal end2 As Framework.GenericClasses.Geometry.Vector3D) As Framework.GenericClasses.Geometry.Vector3D
        Dim direction1 As Framework.GenericClasses.Geometry.Vector3D = end1 - start1
        Dim direction2 As Framework.GenericClasses.Geometry.Vector3D = end2 - start2
        ' Equal cross terms mean the directions are parallel or one has zero length, so no single
        ' crossing exists; the test is exact, with no tolerance.
        If (direction1.y * direction2.x) = (direction2.y * direction1.x) Then
            Return Nothing
        End If
        ' A vertical first line has no dy/dx slope, so y is solved from the second line at x =
        ' start1.x, which is what crossX reduces to because direction1.x is 0.
        If (direction1.x = 0) Then
            Dim crossY As Double = (((((start2.x - start1.x) * direction1.y) * direction2.y) + ((direction1.x * direction2.y) * start1.y) - ((direction2.x * direction1.y) * start2.y)) / ((direction1.x * direction2.y) - (direction2.x * direction1.y)))
            Dim crossX As Double = (start1.x + ((direction1.x / direction1.y) * (crossY - start1.y)))
            Return New Framework.GenericClasses.Geometry.Vector3D(crossX, crossY, 0)
        End If
        ' Both line equations are solved for x, and y comes from the first line's slope form.
        ' Example: (0,0)-(2,2) against (0,2)-(2,0) gives x = 8 / 8 = 1 and y = 1.
        Dim intersectX As Double = (((((start2.y - start1.y) * direction1.x) * direction2.x) + ((direction1.y * direction2.x) * start1.x) - ((direction2.y * direction1.x) * start2.x)) / ((direction1.y * direction2.x) - (direction2.y * direction1.x)))
        Dim intersectY As Double = (start1.y + ((direction1.y / direction1.x) * (intersectX - start1.x)))
        Return New Framework.GenericClasses.Geometry.Vector3D(intersectX, intersectY, 0)
    End Function

    Public Shared Function ResamplePolyline(ByVal count As Integer, ByVal points As List(Of Framework.GenericClasses.Geometry.Vector3D)) As List(Of Framework.GenericClasses.Geometry.Vector3D)
        Dim list As New List(Of Framework.GenericClasses.Geometry.Vector3D)
        Dim lastIndex As Integer = (count - 1)
        Dim i As Integer = 0
        Do While (i <= lastIndex)
            ' Points are spaced evenly by arc length at fractions i / (count - 1); count 3 gives
            ' 0, 0.5 and 1, count 1 gives only the first point, and count 0 or less gives an empty
            ' list. Each sample recomputes the total length.
            Dim fraction As Double = 0
            If (count > 1) Then
                fraction = (CDbl(i) / CDbl((count - 1)))
            End If
            list.Add(PolylineGeometry.GetPointAtFraction(points, fraction))
            i += 1
        Loop
        Return list
    End Function

    <Obsolete("Unsure why this method exists, advise using the other methods in this class instead !.")> _
    Public Shared Function GetRayLineIntersection(ByVal rayStart As Framework.GenericClasses.Geometry.Vector3D, ByVal rayEnd As Framework.GenericClasses.Geometry.Vector3D, ByVal lineStart As Framework.GenericClasses.Geometry.Vector3D, ByVal lineEnd As Framework.GenericClasses.Geometry.Vector3D) As Framework.GenericClasses.Geometry.Vector3D
        Dim rayDx As Double = (rayEnd.x - rayStart.x)
        Dim rayDy As Double = (rayEnd.y - rayStart.y)
        Dim lineDx As Double = (lineEnd.x - lineStart.x)
        Dim lineDy As Double = (lineEnd.y - lineStart.y)
        ' d is the position along the line segment (0 at lineStart, 1 at lineEnd) where it meets
        ' the infinite line through the ray points; the denominator is the cross product of both
        ' directions and is 0 when they are parallel.
        Dim numerator As Double = ((((rayStart.x * rayDy) + (lineStart.y * rayDx)) - (rayStart.y * rayDx)) - (lineStart.x * rayDy))
        Dim d As Double = (numerator / ((lineDx * rayDy) - (lineDy * rayDx)))
        ' Points at or before lineStart are rejected here, and so is the negative infinity that
        ' parallel lines can produce; NaN fails this comparison and is caught by the next check.
        If (d <= 0) Then
            Return Nothing
        End If
        If (Double.IsInfinity(d) Or Double.IsNaN(d)) Then
            Return Nothing
        End If
        Dim vector As Framework.GenericClasses.Geometry.Vector3D = lineStart + New Framework.GenericClasses.Geometry.Vector3D((d * lineDx), (d * lineDy), 0)
        ' A point farther from lineStart than the line's length (d > 1 for positive d) is
        ' rejected, and so is one within 0.00001 of lineStart; the ray's own direction is not
        ' checked.
        If ((lineStart - vector).Length() > (lineEnd - lineStart).Length()) Or ((lineStart - vector).Length() < 0.00001) Then
            Return Nothing
        End If
        Return vector
    End Function

    <Obsolete("Unsure why this method exists, advise using the other methods in this class instead !.")> _
    Public Shared Function GetRayLineIntersectionOrOrigin(ByVal rayStart As Framework.GenericClasses.Geometry.Vector3D, ByVal rayEnd As Framework.GenericClasses.Geometry.Vector3D, ByVal lineStart As Framework.GenericClasses.Geometry.Vector3D, ByVal lineEnd As Framework.GenericClasses.Geometry.Vector3D) As Framework.GenericClasses.Geometry.Vector3D
        Dim rayDx As Double = (rayEnd.x - rayStart.x)
        Dim rayDy As Double = (rayEnd.y - rayStart.y)
        Dim lineDx As Double = (lineEnd.x - lineStart.x)
        Dim lineDy As Double = (lineEnd.y - lineStart.y)
        ' This uses the same parameter without bounds: rayStart comes back when it is within
        ' 0.0001 of lineStart or the lines are parallel, and otherwise the crossing on the line
        ' through lineStart and lineEnd, even outside that segment.
        If ((rayStart - lineStart).Length() < 0.0001) Then
            Return rayStart
        End If
        Dim factor As Double = (((((rayStart.x * rayDy) + (lineStart.y * rayDx)) - (rayStart.y * rayDx)) - (lineStart.x * rayDy)) / ((lineDx * rayDy) - (lineDy * rayDx)))
        If (Double.IsInfinity(factor) Or Double.IsNaN(factor)) Then
            Return rayStart
        End If
        Return lineStart + New Framework.GenericClasses.Geometry.Vector3D((factor * lineDx), (factor * lineDy), 0)
    End Function

    ''' <summary>
    ''' Tests whether segment 3-4 runs alongside segment 1-2 within tolerance, after moving and
    ''' rotating so that 1-2 lies along the positive x axis from the origin.
    ''' </summary>
    Public Shared Function IsTriangleClear(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByVal x4 As Double, ByVal y4 As Double, ByVal tolerance As Long) As Boolean
        ' Ordering each segment by x makes x2 >= 0 after translation and keeps x3 <= x4.
        If (x1 > x2) Then
            Dim tempX As Double = x2
            Dim tempY As Double = y2
            x2 = x1
            y2 = y1
            x1 = tempX
            y1 = tempY
        End If
        If (x3 > x4) Then
            Dim tempX As Double = x4
            Dim tempY As Double = y4
            x4 = x3
            y4 = y3
            x3 = tempX
            y3 = tempY
        End If
        ' From here on, a run-time error skips its statement and execution continues with the
        ' values already held.
        On Error Resume Next
        ' The translation puts point 1 at the origin.
        x2 = (x2 - x1)
        y2 = (y2 - y1)
        x3 = (x3 - x1)
        y3 = (y3 - y1)
        x4 = (x4 - x1)
        y4 = (y4 - y1)
        x1 = 0
        y1 = 0
        Dim flag As Boolean = True
        Dim angle As Double
        If (x2 = 0) Then
            ' -2*Atan(1) is -pi/2, used for a vertical first segment where y2/x2 has no finite
            ' value; when point 2 is below point 1 the turn is +pi/2 instead, so x2 stays
            ' positive. CSng rounds the angle to single precision.
            If (y2 < 0) Then
                angle = CSng((2 * Math.Atan(1)))
            Else
                angle = CSng((-2 * Math.Atan(1)))
            End If
        Else
            angle = CSng(-(Math.Atan((y2 / x2))))
        End If
        Dim startOverhang As Double = 0
        Dim endOverhang As Double = 0
        ' Rotating by angle lays 1-2 on the x axis, so x2 becomes its length and y3, y4 become the
        ' signed distances of points 3 and 4 from that line.
        PolylineGeometry.RotatePoint(x2, y2, angle)
        PolylineGeometry.RotatePoint(x3, y3, angle)
        PolylineGeometry.RotatePoint(x4, y4, angle)
        ' minLength is the shorter of the two segment lengths, and the overlap test below requires
        ' 75% of it.
        Dim minLength As Double = CSng(((((x3 - x4) ^ 2) + ((y3 - y4) ^ 2)) ^ 0.5))
        If (x2 < minLength) Then
            minLength = x2
        End If
        ' startOverhang is how far point 3 reaches left of point 1; endOverhang is set only when
        ' point 4 passes point 2, to the negative value x2 - x4, so stepping from x4 by it lands
        ' on x = x2.
        If (x3 < 0) Then
            startOverhang = -x3
        End If
        If ((x4 - x2) > 0) Then
            endOverhang = (x2 - x4)
        End If
        If ((((y3 * y4) > 0) And (Math.Abs(y3) > tolerance)) And (Math.Abs(y4) > tolerance)) Then
            flag = False
        Else
            ' The test fails when the overlap is short: x2 - x3 is how far 1-2 extends past point
            ' 3, and x4 is how far 3-4 extends past the origin.
            If ((x2 - x3) < (0.75 * minLength)) Or (x4 < (0.75 * minLength)) Then
                flag = False
            End If
            If (Math.Abs(CDbl((y3 + ((startOverhang * (y4 - y3)) / (x4 - x3))))) > tolerance) Or (Math.Abs(CDbl((y4 + ((endOverhang * (y3 - y4)) / (x3 - x4))))) > tolerance) Then
                flag = False
            End If
        End If
        Return flag
    End Function

    Private Shared Sub RotatePoint(ByRef x As Double, ByRef y As Double, ByVal angle As Double)
        Dim originalX As Double = x
        Dim originalY As Double = y
        ' The point is rotated counterclockwise about the origin, each coordinate is rounded to a
        ' whole number by CLng (halves to even), and the results are written back through ByRef.
        ' Example: (0,5) rotated by -pi/2 becomes (5,0).
        x = CLng(((originalX * Math.Cos(angle)) - (originalY * Math.Sin(angle))))
        y = CLng(((originalY * Math.Cos(angle)) + (originalX * Math.Sin(angle))))
    End Sub
End Class
End Namespace
