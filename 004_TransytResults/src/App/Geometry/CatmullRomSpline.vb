' Builds smooth 2D curves through a list of points by uniform Catmull-Rom interpolation.
' CatmullRomCurve takes each consecutive pair of points with its neighbours and passes it to
' SampleCatmullRomSegment. That method fills in a missing end neighbour through
' SplineTangents.ComputeControlPoint, then evaluates InterpolateCatmullRom at evenly spaced
' parameters. Only x and y are interpolated, and every computed point has z = 0.
Namespace App.Geometry
Friend Class CatmullRomSpline
    Public Shared Function InterpolateCatmullRom(ByVal point0 As Framework.GenericClasses.Geometry.Vector3D, ByVal point1 As Framework.GenericClasses.Geometry.Vector3D, ByVal point2 As Framework.GenericClasses.Geometry.Vector3D, ByVal point3 As Framework.GenericClasses.Geometry.Vector3D, ByVal t As Double) As Framework.GenericClasses.Geometry.Vector3D
        Dim vector As Framework.GenericClasses.Geometry.Vector3D
        ' At t = 0 and t = 1 the input points themselves are returned, so the curve passes exactly
        ' through point1 and point2.
        If (t = 0) Then
            vector = point1
        ElseIf (t = 1) Then
            vector = point2
        Else
            Dim tCubed As Double = ((t * t) * t)
            Dim tSquared As Double = (t * t)
            ' These are the uniform Catmull-Rom basis weights, and they sum to 1; at t = 0.5 they
            ' are -0.0625, 0.5625, 0.5625, -0.0625, so x values 0, 1, 2, 3 give 1.5.
            Dim weight0 As Double = ((-0.5 * tCubed) + tSquared) + (-0.5 * t)
            Dim weight1 As Double = (((1.5 * tCubed) - (2.5 * tSquared)) + 1)
            Dim weight2 As Double = (((-1.5 * tCubed) + (2 * tSquared)) + (0.5 * t))
            Dim weight3 As Double = ((0.5 * tCubed) - (0.5 * tSquared))
            Dim x As Double = ((((point0.x * weight0) + (point1.x * weight1)) + (point2.x * weight2)) + (point3.x * weight3))
            Dim y As Double = ((((point0.y * weight0) + (point1.y * weight1)) + (point2.y * weight2)) + (point3.y * weight3))
            vector = New Framework.GenericClasses.Geometry.Vector3D(x, y, 0)
        End If
        Return vector
    End Function

    Public Shared Function SampleCatmullRomSegment(ByVal point0 As Framework.GenericClasses.Geometry.Vector3D, ByVal point1 As Framework.GenericClasses.Geometry.Vector3D, ByVal point2 As Framework.GenericClasses.Geometry.Vector3D, ByVal point3 As Framework.GenericClasses.Geometry.Vector3D, ByVal startT As Double, ByVal endT As Double, ByVal steps As Integer) As List(Of Framework.GenericClasses.Geometry.Vector3D)
        If (point0 Is Nothing) Then
            ' A missing leading neighbour comes from running ComputeControlPoint backwards
            ' (point3, point2, point1), so it lies beyond point1; if point3 is also Nothing it
            ' becomes point1 plus one unit away from point2, and point3 is then built from that
            ' point0.
            point0 = SplineTangents.ComputeControlPoint(point3, point2, point1)
        End If
        If (point3 Is Nothing) Then
            point3 = SplineTangents.ComputeControlPoint(point0, point1, point2)
        End If
        Dim list As New List(Of Framework.GenericClasses.Geometry.Vector3D)
        Dim lastIndex As Integer = steps
        Dim i As Integer = 0
        Do While (i <= lastIndex)
            ' This gives steps + 1 samples with both startT and endT included; steps 20 over 0..1
            ' gives t = 0, 0.05, ... 1.
            Dim t As Double = (startT + (CDbl(((endT - startT) / CDbl(steps))) * i))
            list.Add(CatmullRomSpline.InterpolateCatmullRom(point0, point1, point2, point3, t))
            i += 1
        Loop
        Return list
    End Function

    Public Shared Function CatmullRomCurve(ByVal points As List(Of Framework.GenericClasses.Geometry.Vector3D)) As List(Of Framework.GenericClasses.Geometry.Vector3D)
        Dim list As New List(Of Framework.GenericClasses.Geometry.Vector3D)
        Dim lastIndex As Integer = (points.Count - 2)
        Dim i As Integer = 0
        Do While (i <= lastIndex)
            Dim previous As Framework.GenericClasses.Geometry.Vector3D = Nothing
            Dim following As Framework.GenericClasses.Geometry.Vector3D = Nothing
            If (i < (points.Count - 2)) Then
                following = points.Item((i + 2))
            End If
            If (i > 0) Then
                previous = points.Item((i - 1))
            End If
            ' The first segment gets no previous point and the last gets no following point, so
            ' SampleCatmullRomSegment extrapolates them.
            Dim segment As List(Of Framework.GenericClasses.Geometry.Vector3D) = CatmullRomSpline.SampleCatmullRomSegment(previous, points.Item(i), points.Item((i + 1)), following, 0, 1, 20)
            If (i > 0) Then
                ' The first sample repeats the previous segment's last point, so n input points
                ' yield 20 * (n - 1) + 1 points (41 for 3); fewer than 2 points yield an empty
                ' list.
                segment.RemoveAt(0)
            End If
            list.AddRange(segment)
            i += 1
        Loop
        Return list
    End Function
End Class
End Namespace
