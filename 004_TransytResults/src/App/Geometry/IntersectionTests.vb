' Provides the picking and overlap geometry used with the OpenGL view. GetPickRay turns a window
' point into a world-space ray by unprojecting it at the near and far depths. The hit tests
' measure where such a ray meets a disc lying on a z level, a triangle, or a quad split into two
' triangles; they report a miss as -1 and a hit as a distance in units of the ray's direction
' vector. The projection methods read the viewport and matrices from the current OpenGL context,
' so they agree with the drawn picture only while that context and its matrices are still in
' place. A separating-axis triangle-versus-box test and a point-to-box distance check answer box
' overlap queries.
Imports Framework.GenericClasses.Geometry
Imports App.Graphics
Imports ArrowStyling

Namespace App.Geometry
''' <summary>
''' Holds no state; every member is Shared.
''' </summary>
Friend Class IntersectionTests
    ''' <summary>
    ''' Finds the ray parameter t at which the ray reaches the horizontal plane through point, then
    ''' accepts it only if the hit lies strictly closer than radius to point, so the target behaves
    ''' as a flat disc. Example: origin z 10, direction z -2 and point z 0 give t = (0 - 10) / -2 =
    ''' 5. A negative t, meaning the plane is behind the origin, is returned as is when the hit is
    ''' within radius.
    ''' </summary>
    Public Shared Function GetZPlaneHitDistance(ByVal point As Vector3D, ByVal radius As Double, ByVal pickRay As Ray) As Double
        ' These are Double values, so a zero direction z yields an infinite or NaN distance rather
        ' than an exception.
        Dim distance As Double = (point.z - pickRay.Origin.z) / pickRay.Direction.z
        Dim result As Double
        If (pickRay.Origin + pickRay.Direction * distance - point).Length() < radius Then
            result = distance
        Else
            result = -1.0
        End If

        Return result
    End Function

    ''' <summary>
    ''' Treats ABCD as a quad ordered around its edge and tests it as triangles ABC and CDA, which
    ''' share the diagonal AC. A negative distance from one triangle is a miss, so the other
    ''' triangle's distance is returned; when both hit, the nearer one wins. Example: -1 and 4 give
    ''' 4, 3 and 5 give 3, and two misses give the second triangle's -1.
    ''' </summary>
    Public Shared Function GetMinimumHitDistance(ByVal cornerA As Vector3D, ByVal cornerB As Vector3D, ByVal cornerC As Vector3D, ByVal cornerD As Vector3D, ByVal pickRay As Ray) As Double
        Dim result As Double
        Dim firstDistance As Double = IntersectionTests.GetTriangleHitDistance(cornerA, cornerB, cornerC, pickRay)
        Dim secondDistance As Double = IntersectionTests.GetTriangleHitDistance(cornerC, cornerD, cornerA, pickRay)
        If firstDistance < 0.0 Then
            result = secondDistance
        ElseIf secondDistance < 0.0 Then
            result = firstDistance
        Else
            result = Math.Min(firstDistance, secondDistance)
        End If

        Return result
    End Function

    Public Shared Function GetTriangleHitDistance(ByVal vertex0 As Vector3D, ByVal vertex1 As Vector3D, ByVal vertex2 As Vector3D, ByVal pickRay As Ray) As Double
        Return IntersectionTests.GetRayTriangleDistance(pickRay.Origin, pickRay.Direction, vertex0, vertex1, vertex2)
    End Function

    ''' <summary>
    ''' Barycentric ray-triangle test: u and v locate where the ray crosses the triangle's plane,
    ''' measured from vertex0 along edge1 and edge2. The crossing is inside only when u &gt;= 0, v
    ''' &gt;= 0 and u + v &lt;= 1, and every rejection returns -1.
    ''' </summary>
    Private Shared Function GetRayTriangleDistance(ByVal origin As Vector3D, ByVal direction As Vector3D, ByVal vertex0 As Vector3D, ByVal vertex1 As Vector3D, ByVal vertex2 As Vector3D) As Double
        Dim edge1 As Vector3D = vertex1 - vertex0
        Dim edge2 As Vector3D = vertex2 - vertex0
        Dim pVector As Vector3D = direction.Cross(edge2)
        Dim determinant As Double = edge1.Dot(pVector)
        Dim result As Double
        ' A determinant within 0.00001 of zero means the ray runs parallel, or nearly so, to the
        ' triangle's plane. The threshold is absolute, so its effect depends on the lengths of the
        ' edges and of the direction vector.
        If determinant > -0.00001 And determinant < 0.00001 Then
            result = -1.0
        Else
            Dim inverseDeterminant As Double = 1.0 / determinant
            Dim tVector As Vector3D = origin - vertex0
            Dim u As Double = inverseDeterminant * tVector.Dot(pVector)
            ' Rejecting on u alone first avoids computing qVector and v for many misses.
            If u < 0.0 Or u > 1.0 Then
                result = -1.0
            Else
                Dim qVector As Vector3D = tVector.Cross(edge1)
                Dim v As Double = inverseDeterminant * direction.Dot(qVector)
                ' Points exactly on an edge, where u or v is 0 or u + v is 1, still count as hits.
                If v < 0.0 Or u + v > 1.0 Then
                    result = -1.0
                Else
                    ' The distance comes from the plane equation rather than from the barycentric
                    ' values: (origin + t·direction - vertex0)·normal = 0 is solved for t.
                    ' Flipping the normal flips both dot products, so t does not depend on the
                    ' normal's orientation. Example: triangle (0,0,0), (1,0,0), (0,1,0) with
                    ' origin (0.2,0.2,5) and direction (0,0,-1) gives u = v = 0.2 and t = 5.
                    Dim normal As Vector3D = (vertex2 - vertex0).Cross(vertex1 - vertex0)
                    result = -((origin - vertex0).Dot(normal) / direction.Dot(normal))
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Intersects the ray with the z = 0 plane by solving origin.z + t·direction.z = 0. Example:
    ''' origin z 10 and direction z -2 give t = 5 and a point with z 0. A ray parallel to the plane
    ''' keeps t at 0, so its origin is returned unchanged.
    ''' </summary>
    Public Shared Function ProjectToZPlane(ByVal pickRay As Ray) As Vector3D
        Dim distance As Double = 0.0
        If pickRay.Direction.z <> 0.0 Then
            distance = pickRay.Origin.z / -pickRay.Direction.z
        End If

        Return pickRay.Origin + pickRay.Direction * distance
    End Function

    ''' <summary>
    ''' Maps a world point to window coordinates using the current viewport, modelview and
    ''' projection; x and y follow OpenGL's convention with the origin at the viewport's lower left,
    ''' and z is the depth value.
    ''' </summary>
    Public Shared Function ProjectToWindow(ByVal point As Vector3D) As Vector3D
        ' VB array sizes are upper bounds, so these arrays hold 5 and 17 elements, which is room
        ' for the 4 and 16 values OpenGL writes.
        Dim viewport As Integer() = New Integer(4) {}
        Dim modelView As Double() = New Double(16) {}
        Dim projection As Double() = New Double(16) {}
        OpenGL.GL.GLGetIntegerv(OpenGL.GL.gl_VIEWPORT, viewport)
        OpenGL.GL.GLGetDoublev(OpenGL.GL.gl_MODELVIEW_MATRIX, modelView)
        OpenGL.GL.GLGetDoublev(OpenGL.GL.gl_PROJECTION_MATRIX, projection)
        ' GLU writes each output coordinate into element 0 of these arrays.
        Dim windowX As Double() = New Double(1) {}
        Dim windowY As Double() = New Double(1) {}
        Dim windowZ As Double() = New Double(1) {}
        OpenGL.GLU.GLUProject(point.x, point.y, point.z, modelView, projection, viewport, windowX, windowY, windowZ)
        Return New Vector3D(windowX(0), windowY(0), windowZ(0))
    End Function

    ''' <summary>
    ''' Inverse of ProjectToWindow: point.x and point.y are window coordinates, and point.z is a
    ''' depth where 0 is the near plane and 1 the far plane under the default depth range.
    ''' </summary>
    Public Shared Function UnprojectToWorld(ByVal point As Vector3D) As Vector3D
        Dim viewport As Integer() = New Integer(4) {}
        Dim modelView As Double() = New Double(16) {}
        Dim projection As Double() = New Double(16) {}
        OpenGL.GL.GLGetIntegerv(OpenGL.GL.gl_VIEWPORT, viewport)
        OpenGL.GL.GLGetDoublev(OpenGL.GL.gl_MODELVIEW_MATRIX, modelView)
        OpenGL.GL.GLGetDoublev(OpenGL.GL.gl_PROJECTION_MATRIX, projection)
        Dim worldX As Double() = New Double(1) {}
        Dim worldY As Double() = New Double(1) {}
        Dim worldZ As Double() = New Double(1) {}
        OpenGL.GLU.GLUUnProject(point.x, point.y, point.z, modelView, projection, viewport, worldX, worldY, worldZ)
        Return New Vector3D(worldX(0), worldY(0), worldZ(0))
    End Function

    ''' <summary>
    ''' Builds the line of sight under a window point by unprojecting it at depth 0 and depth 1 and
    ''' joining the two world positions, so the ray starts on the near plane. The window point must
    ''' use OpenGL's bottom-left origin, and the matrices must be those of the rendered frame.
    ''' </summary>
    Public Shared Function GetPickRay(ByVal point As Vector3D) As Ray
        Dim viewport As Integer() = New Integer(4) {}
        Dim modelView As Double() = New Double(16) {}
        Dim projection As Double() = New Double(16) {}
        OpenGL.GL.GLGetIntegerv(OpenGL.GL.gl_VIEWPORT, viewport)
        OpenGL.GL.GLGetDoublev(OpenGL.GL.gl_MODELVIEW_MATRIX, modelView)
        OpenGL.GL.GLGetDoublev(OpenGL.GL.gl_PROJECTION_MATRIX, projection)
        Dim nearX As Double() = New Double(1) {}
        Dim nearY As Double() = New Double(1) {}
        Dim nearZ As Double() = New Double(1) {}
        Dim farX As Double() = New Double(1) {}
        Dim farY As Double() = New Double(1) {}
        Dim farZ As Double() = New Double(1) {}
        OpenGL.GLU.GLUUnProject(point.x, point.y, 0.0, modelView, projection, viewport, nearX, nearY, nearZ)
        OpenGL.GLU.GLUUnProject(point.x, point.y, 1.0, modelView, projection, viewport, farX, farY, farZ)
        Return New Ray(New Vector3D(nearX(0), nearY(0), nearZ(0)), New Vector3D(farX(0), farY(0), farZ(0)), Ray.RayType.FromEndpoints)
    End Function

    Private Shared Function Min3(ByVal value0 As Double, ByVal value1 As Double, ByVal value2 As Double) As Double
        Return Math.Min(value0, Math.Min(value1, value2))
    End Function

    Private Shared Function Max3(ByVal value0 As Double, ByVal value1 As Double, ByVal value2 As Double) As Double
        Return Math.Max(value0, Math.Max(value1, value2))
    End Function

    ''' <summary>
    ''' Tests whether the plane through vertex with the given normal touches the box of size
    ''' halfSize centred on the origin. On each axis it picks the box corner furthest against the
    ''' normal (minCorner) and the one furthest along it (maxCorner), both shifted by -vertex. The
    ''' plane overlaps the box unless both corners lie strictly on one side. Example: normal
    ''' (0,0,1), vertex z 2 and half size z 1 give corner z values -3 and -1, both below the plane,
    ''' so the result is False.
    ''' </summary>
    Private Shared Function PlaneBoxOverlap(ByVal normal As Vector3D, ByVal vertex As Vector3D, ByVal halfSize As Vector3D) As Boolean
        Dim result As Boolean
        Dim minCorner As Vector3D = New Vector3D(0.0, 0.0, 0.0)
        Dim maxCorner As Vector3D = New Vector3D(0.0, 0.0, 0.0)
        Dim coordinate As Double = vertex.x
        If normal.x > 0.0 Then
            minCorner.x = -halfSize.x - coordinate
            maxCorner.x = halfSize.x - coordinate
        Else
            minCorner.x = halfSize.x - coordinate
            maxCorner.x = -halfSize.x - coordinate
        End If

        coordinate = vertex.y
        If normal.y > 0.0 Then
            minCorner.y = -halfSize.y - coordinate
            maxCorner.y = halfSize.y - coordinate
        Else
            minCorner.y = halfSize.y - coordinate
            maxCorner.y = -halfSize.y - coordinate
        End If

        coordinate = vertex.z
        If normal.z > 0.0 Then
            minCorner.z = -halfSize.z - coordinate
            maxCorner.z = halfSize.z - coordinate
        Else
            minCorner.z = halfSize.z - coordinate
            maxCorner.z = -halfSize.z - coordinate
        End If

        If normal.Dot(minCorner) > 0.0 Then
            result = False
        Else
            result = If(normal.Dot(maxCorner) >= 0.0, True, False)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Separating-axis test of a triangle against an axis-aligned box. The triangle is first moved
    ''' into the box's frame, with the box centre at the origin, and is then projected onto 13 axes:
    ''' the 9 cross products of each triangle edge with x, y and z, the 3 box face normals, and the
    ''' triangle's normal. The first axis on which the triangle's interval misses the box interval
    ''' [-radius, radius] returns False, and passing all 13 returns True. The comparisons are
    ''' strict, so touching counts as intersecting.
    ''' </summary>
    Public Shared Function IntersectsBoxTriangle(ByVal box As BoundingBox, ByVal triVertex0 As Vector3D, ByVal triVertex1 As Vector3D, ByVal triVertex2 As Vector3D) As Boolean
        Dim boxCenter As Vector3D = box.BoxCenter
        Dim boxHalfSize As Vector3D = box.BoxHalfSize
        Dim v0 As Vector3D = triVertex0 - boxCenter
        Dim v1 As Vector3D = triVertex1 - boxCenter
        Dim v2 As Vector3D = triVertex2 - boxCenter
        Dim edge0 As Vector3D = v1 - v0
        Dim edge1 As Vector3D = v2 - v1
        Dim edge2 As Vector3D = v0 - v2
        Dim fex As Double = Math.Abs(edge0.x)
        Dim fey As Double = Math.Abs(edge0.y)
        Dim fez As Double = Math.Abs(edge0.z)
        Dim minValue As Double
        ' On the axis perpendicular to edge0 and x, both endpoints of edge0 project to the same
        ' value, so v0 and v2 are enough to span the triangle's interval. Every edge-axis test
        ' below uses the same shortcut: one endpoint of the edge plus the opposite vertex.
        Dim p0 As Double = edge0.z * v0.y - edge0.y * v0.z
        Dim p2 As Double = edge0.z * v2.y - edge0.y * v2.z
        Dim maxValue As Double
        Dim radius As Double
        If p0 < p2 Then
            minValue = p0
            maxValue = p2
        Else
            minValue = p2
            maxValue = p0
        End If

        ' This is the box's projection radius on the axis: the absolute edge components weight the
        ' half sizes of the two box axes that the cross product mixes. Example: edge0 (0,3,4) with
        ' half size (1,1,1) gives 4·1 + 3·1 = 7.
        radius = fez * boxHalfSize.y + fey * boxHalfSize.z
        Dim result As Boolean
        ' An interval wholly above radius or wholly below -radius means this axis separates the
        ' two shapes.
        If minValue > radius Or maxValue < -radius Then
            result = False
        Else
            p0 = -edge0.z * v0.x + edge0.x * v0.z
            p2 = -edge0.z * v2.x + edge0.x * v2.z
            If p0 < p2 Then
                minValue = p0
                maxValue = p2
            Else
                minValue = p2
                maxValue = p0
            End If

            radius = fez * boxHalfSize.x + fex * boxHalfSize.z
            If minValue > radius Or maxValue < -radius Then
                result = False
            Else
                Dim p1 As Double
                p1 = edge0.y * v1.x - edge0.x * v1.y
                p2 = edge0.y * v2.x - edge0.x * v2.y
                If p2 < p1 Then
                    minValue = p2
                    maxValue = p1
                Else
                    minValue = p1
                    maxValue = p2
                End If

                radius = fey * boxHalfSize.x + fex * boxHalfSize.y
                If minValue > radius Or maxValue < -radius Then
                    result = False
                Else
                    ' The same three axis tests, repeated for edge1.
                    fex = Math.Abs(edge1.x)
                    fey = Math.Abs(edge1.y)
                    fez = Math.Abs(edge1.z)
                    p0 = edge1.z * v0.y - edge1.y * v0.z
                    p2 = edge1.z * v2.y - edge1.y * v2.z
                    If p0 < p2 Then
                        minValue = p0
                        maxValue = p2
                    Else
                        minValue = p2
                        maxValue = p0
                    End If

                    radius = fez * boxHalfSize.y + fey * boxHalfSize.z
                    If minValue > radius Or maxValue < -radius Then
                        result = False
                    Else
                        p0 = -edge1.z * v0.x + edge1.x * v0.z
                        p2 = -edge1.z * v2.x + edge1.x * v2.z
                        If p0 < p2 Then
                            minValue = p0
                            maxValue = p2
                        Else
                            minValue = p2
                            maxValue = p0
                        End If

                        radius = fez * boxHalfSize.x + fex * boxHalfSize.z
                        If minValue > radius Or maxValue < -radius Then
                            result = False
                        Else
                            p0 = edge1.y * v0.x - edge1.x * v0.y
                            p1 = edge1.y * v1.x - edge1.x * v1.y
                            If p0 < p1 Then
                                minValue = p0
                                maxValue = p1
                            Else
                                minValue = p1
                                maxValue = p0
                            End If

                            radius = fey * boxHalfSize.x + fex * boxHalfSize.y
                            If minValue > radius Or maxValue < -radius Then
                                result = False
                            Else
                                ' The same three axis tests, repeated for edge2.
                                fex = Math.Abs(edge2.x)
                                fey = Math.Abs(edge2.y)
                                fez = Math.Abs(edge2.z)
                                p0 = edge2.z * v0.y - edge2.y * v0.z
                                p1 = edge2.z * v1.y - edge2.y * v1.z
                                If p0 < p1 Then
                                    minValue = p0
                                    maxValue = p1
                                Else
                                    minValue = p1
                                    maxValue = p0
                                End If

                                radius = fez * boxHalfSize.y + fey * boxHalfSize.z
                                If minValue > radius Or maxValue < -radius Then
                                    result = False
                                Else
                                    p0 = -edge2.z * v0.x + edge2.x * v0.z
                                    p1 = -edge2.z * v1.x + edge2.x * v1.z
                                    If p0 < p1 Then
                                        minValue = p0
                                        maxValue = p1
                                    Else
                                        minValue = p1
                                        maxValue = p0
                                    End If

                                    radius = fez * boxHalfSize.x + fex * boxHalfSize.z
                                    If minValue > radius Or maxValue < -radius Then
                                        result = False
                                    Else
                                        p1 = edge2.y * v1.x - edge2.x * v1.y
                                        p2 = edge2.y * v2.x - edge2.x * v2.y
                                        If p2 < p1 Then
                                            minValue = p2
                                            maxValue = p1
                                        Else
                                            minValue = p1
                                            maxValue = p2
                                        End If

                                        radius = fey * boxHalfSize.x + fex * boxHalfSize.y
                                        If minValue > radius Or maxValue < -radius Then
                                            result = False
                                        Else
                                            ' Box face normals: the triangle's extent on each
                                            ' world axis must reach into [-halfSize, halfSize].
                                            ' Example: half size x 1 and vertex x values 2, 3 and
                                            ' 4 give a minimum of 2 > 1, so the result is False.
                                            minValue = IntersectionTests.Min3(v0.x, v1.x, v2.x)
                                            maxValue = IntersectionTests.Max3(v0.x, v1.x, v2.x)
                                            If minValue > boxHalfSize.x Or maxValue < -boxHalfSize.x Then
                                                result = False
                                            Else
                                                minValue = IntersectionTests.Min3(v0.y, v1.y, v2.y)
                                                maxValue = IntersectionTests.Max3(v0.y, v1.y, v2.y)
                                                If minValue > boxHalfSize.y Or maxValue < -boxHalfSize.y Then
                                                    result = False
                                                Else
                                                    minValue = IntersectionTests.Min3(v0.z, v1.z, v2.z)
                                                    maxValue = IntersectionTests.Max3(v0.z, v1.z, v2.z)
                                                    If minValue > boxHalfSize.z Or maxValue < -boxHalfSize.z Then
                                                        result = False
                                                    Else
                                                        ' The last axis is the triangle's normal, checked as
                                                        ' a plane-versus-box test through v0. A degenerate
                                                        ' triangle has a zero normal, which makes both dot
                                                        ' products in PlaneBoxOverlap 0, so this test passes
                                                        ' and the earlier axes decide.
                                                        Dim normal As Vector3D = edge0.Cross(edge1)
                                                        result = If(Not IntersectionTests.PlaneBoxOverlap(normal, v0, boxHalfSize), False, True)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Squared gap between value and the interval [minimum, maximum] on one axis; when value lies
    ''' inside, result keeps VB's default of 0. Example: 0..10 and 13 give 9.
    ''' </summary>
    Private Shared Function AxisDistanceSquared(ByVal minimum As Double, ByVal maximum As Double, ByVal value As Double) As Double
        Dim result As Double
        If value < minimum Then
            result = (minimum - value) * (minimum - value)
        ElseIf value > maximum Then
            result = (value - maximum) * (value - maximum)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Adds the per-axis squared gaps to get the squared distance from point to the box, which
    ''' avoids a square root; a point inside the box scores 0. Example: a box spanning 0..10 on
    ''' every axis and point (13, 14, 5) give 9 + 16 + 0 = 25, so a distance of 5 passes because the
    ''' test is inclusive. A negative distance acts like its absolute value once squared.
    ''' </summary>
    Public Shared Function IsWithinDistanceOfBox(ByVal box As BoundingBox, ByVal point As Vector3D, ByVal distance As Double) As Boolean
        Dim squaredDistance As Double = 0.0
        squaredDistance += IntersectionTests.AxisDistanceSquared(box.Min.x, box.Max.x, point.x)
        squaredDistance += IntersectionTests.AxisDistanceSquared(box.Min.y, box.Max.y, point.y)
        squaredDistance += IntersectionTests.AxisDistanceSquared(box.Min.z, box.Max.z, point.z)
        Return squaredDistance <= distance * distance
    End Function
End Class
End Namespace
