' Defines the shapes used for picking and box queries: circle, triangle and quad each give
' axis-aligned Min and Max bounds, a ray hit distance and a box-overlap test, all done in
' IntersectionTests. SpatialQueries first asks a SpatialTree for candidates by shape or by ray,
' then checks each candidate with its own test. For ray picking, a hit must lie in front of the
' ray start (distance above zero). The nearest hit wins, and near-equal distances are settled by
' the tree's OrderList through ComparePriority.
Imports Framework.GenericClasses.Geometry
Imports App.Geometry
Imports App.Graphics
Imports App.Utilities
Imports Spatial

Namespace ArrowStyling
    ''' <summary>
    ''' Each shape gives its axis-aligned bounds through Min and Max, plus its own ray-distance and
    ''' box-overlap tests.
    ''' </summary>
    Public MustInherit Class BoundingVolume
        Public MustOverride ReadOnly Property Min As Vector3D
        Public MustOverride ReadOnly Property Max As Vector3D
        Public MustOverride Function GetRayDistance(ByVal ray As Ray) As Double
        Public MustOverride Function OverlapsBox(ByVal box As BoundingBox) As Boolean
    End Class

    ''' <summary>
    ''' The bounds grow by Radius in x and y only, so Min and Max keep the centre's z; for example,
    ''' centre (5,5,2) with radius 1 gives Min (4,4,2) and Max (6,6,2).
    ''' </summary>
    Public Class BoundingCircle : Inherits BoundingVolume
        Public sphereCenter As Vector3D
        Public Radius As Double

        Public Overrides ReadOnly Property Min As Vector3D
            Get
                Return sphereCenter - New Vector3D(Radius, Radius, 0)
            End Get
        End Property

        Public Overrides ReadOnly Property Max As Vector3D
            Get
                Return sphereCenter + New Vector3D(Radius, Radius, 0)
            End Get
        End Property

        Public Overrides Function GetRayDistance(ByVal ray As Ray) As Double
            ' The ray test is made against the plane at the centre's z, using the centre and
            ' Radius.
            Return IntersectionTests.GetZPlaneHitDistance(sphereCenter, Radius, ray)
        End Function

        Public Overrides Function OverlapsBox(ByVal box As BoundingBox) As Boolean
            Return IntersectionTests.IsWithinDistanceOfBox(box, sphereCenter, Radius)
        End Function
    End Class

    Friend Class BoundingTriangle : Inherits BoundingVolume
        Public point0 As Vector3D
        Public point1 As Vector3D
        Public point2 As Vector3D

        ''' <summary>
        ''' For each axis, the bound is the smallest coordinate of the three corners, worked out
        ''' separately, so it can mix axes from different points.
        ''' </summary>
        Public Overrides ReadOnly Property Min As Vector3D
            Get
                Return New Vector3D(Math.Min(point0.x, Math.Min(point1.x, point2.x)),
                                    Math.Min(point0.y, Math.Min(point1.y, point2.y)),
                                    Math.Min(point0.z, Math.Min(point1.z, point2.z)))
            End Get
        End Property

        Public Overrides ReadOnly Property Max As Vector3D
            Get
                Return New Vector3D(Math.Max(point0.x, Math.Max(point1.x, point2.x)),
                                    Math.Max(point0.y, Math.Max(point1.y, point2.y)),
                                    Math.Max(point0.z, Math.Max(point1.z, point2.z)))
            End Get
        End Property


        Public Overrides Function GetRayDistance(ByVal ray As Ray) As Double
            Return IntersectionTests.GetTriangleHitDistance(point0, point1, point2, ray)
        End Function

        Public Overrides Function OverlapsBox(ByVal box As BoundingBox) As Boolean
            Return IntersectionTests.IntersectsBoxTriangle(box, point0, point1, point2)
        End Function
    End Class

    ''' <summary>
    ''' Bounds, ray hits and box overlap all use Vertex0 to Vertex3 only; Normal is the face normal used when drawing.
    ''' </summary>
    Public Class BoundingQuad : Inherits BoundingVolume
        Public Vertex0 As Vector3D
        Public Vertex1 As Vector3D
        Public Vertex2 As Vector3D
        Public Vertex3 As Vector3D
        Public Normal As Vector3D
        Public IsEnabled As Boolean = False
        Public IsSelectable As Boolean = False
        Public Source As Colour
        Public Label As String
        Public Weight As Double = 1

        ''' <summary>
        ''' Leaves all four vertices and the normal for the caller to assign before any bounds or
        ''' hit test is used.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal v0_in As Vector3D, ByVal v1_in As Vector3D, ByVal v2_in As Vector3D, ByVal v3_in As Vector3D)
            Vertex0 = v0_in
            Vertex1 = v1_in
            Vertex2 = v2_in
            Vertex3 = v3_in
        End Sub

        Public Overrides Function GetRayDistance(ByVal ray As Ray) As Double
            ' The ray test takes all four vertices, so a quad's hit distance depends on their
            ' order in the same way as OverlapsBox.
            Return IntersectionTests.GetMinimumHitDistance(Vertex0, Vertex1, Vertex2, Vertex3, ray)
        End Function

        Public Overrides ReadOnly Property Max As Vector3D
            Get
                ' Each axis takes the largest of the four vertex coordinates, compared in pairs;
                ' Min below does the same with the smallest.
                Return New Vector3D(Math.Max(Math.Max(Vertex0.x, Vertex1.x), Math.Max(Vertex2.x, Vertex3.x)),
                                    Math.Max(Math.Max(Vertex0.y, Vertex1.y), Math.Max(Vertex2.y, Vertex3.y)),
                                    Math.Max(Math.Max(Vertex0.z, Vertex1.z), Math.Max(Vertex2.z, Vertex3.z)))
            End Get
        End Property

        Public Overrides ReadOnly Property Min As Vector3D
            Get
                Return New Vector3D(Math.Min(Math.Min(Vertex0.x, Vertex1.x), Math.Min(Vertex2.x, Vertex3.x)),
                                    Math.Min(Math.Min(Vertex0.y, Vertex1.y), Math.Min(Vertex2.y, Vertex3.y)),
                                    Math.Min(Math.Min(Vertex0.z, Vertex1.z), Math.Min(Vertex2.z, Vertex3.z)))
            End Get
        End Property

        ''' <summary>
        ''' Both triangles share the Vertex0 to Vertex2 diagonal, so the four points must be in order around
        ''' the edge. A crossed order leaves part of the quad uncovered.
        ''' </summary>
        Public Overrides Function OverlapsBox(ByVal box As BoundingBox) As Boolean
            'A quad is tested as two triangles
            If IntersectionTests.IntersectsBoxTriangle(box, Vertex0, Vertex1, Vertex2) Then
                Return True
            End If
            ' This is reached only when the first triangle misses, so the second test runs only
            ' when needed.
            If IntersectionTests.IntersectsBoxTriangle(box, Vertex2, Vertex3, Vertex0) Then
                Return True
            End If
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Refines coarse SpatialTree queries with each item's exact test and picks between overlapping
    ''' hits.
    ''' </summary>
    Friend Class SpatialQueries
        ''' <summary>
        ''' QueryShape returns candidates whose tree bounds meet the box; only those whose own
        ''' Intersects check also passes are returned, as their Subject. An empty tree gives an
        ''' empty list.
        ''' </summary>
        Public Shared Function QueryBox(ByVal tree As SpatialTree, ByVal seg As BoundingBox) As ICollection(Of IPickable)
            Dim result As New List(Of IPickable)
            For Each item In tree.QueryShape(seg)
                If item.Intersects(seg) Then
                    result.Add(item.Subject)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Keeps the closest hit with a positive distance, but a closer item replaces the current
        ''' best only if ComparePriority does not rank the best first. For example, with best A at
        ''' 5.0 and candidate B at 3.0, where A's type comes earlier in OrderList, A stays and
        ''' minDist stays 5.0. The result is Nothing when no hit has a positive distance.
        ''' </summary>
        Public Shared Function FindNearestHit(tree As SpatialTree, ByVal sphere As PickInput) As IPickable
            Dim bestObj As IPickable = Nothing
            ' Sets the starting bound on distance; hits much farther than this are never chosen.
            Dim minDist As Double = 9999999
            For Each item In tree.QueryRay(sphere.Ray)
                Dim distance = item.Subject.GetRayDistance(sphere.Ray)
                'Only objects in front of the start position
                If distance > 0 Then
                    'Used some object distances are rounded to the same value - so have to check if the objects are the same - other wise get exceptions.
                    If distance - minDist < 0.0000000001 And minDist - distance < 0.0000000001 Then
                        'Same distance to two different objects - so not in same order still need to test
                        If Not ComparePriority(tree.OrderList, bestObj, item.Subject) Then
                            ' On a tie, the later item takes over unless the current best's type
                            ' ranks first; minDist is left as it is, because the two distances are
                            ' treated as equal.
                            bestObj = item.Subject
                        End If

                    ElseIf distance < minDist Then
                        If bestObj Is Nothing OrElse (ComparePriority(tree.OrderList, bestObj, item.Subject) = False) Then
                            minDist = distance
                            bestObj = item.Subject
                        End If
                    End If
                End If
            Next
            Return bestObj
        End Function

        ''' <summary>
        ''' Returns every candidate with a positive ray distance, unsorted, in the order the tree
        ''' gives them.
        ''' </summary>
        Public Shared Function FindAllHits(ByVal tree As SpatialTree, ByVal sphere As PickInput) As List(Of IPickable)
            Dim items As New List(Of IPickable)
            For Each item In tree.QueryRay(sphere.Ray)
                Dim distance = item.Subject.GetRayDistance(sphere.Ray)
                'Take objects in
                If distance > 0 Then
                    items.Add(item.Subject)
                End If
            Next
            Return items
        End Function

        'Check if listCheck includes type1 or typ2 and if so then check if is in correct order
        Public Shared Function ComparePriority(ilist As IList(Of Type), best As Object, candidate As Object) As Boolean
            ' Returns True only when the best's type name comes before the candidate's in ilist.
            ' Null objects, the same object twice, or no listed type all return False. Types are
            ' matched by short Type.Name only. For example, with the list {TypeA, TypeB}, a best
            ' of TypeB and a candidate of TypeA, the loop first matches the candidate and returns
            ' False.
            If best Is Nothing Or candidate Is Nothing Then
                Return False
            End If
            If best.Equals(candidate) Then
                Return False
            End If

            Dim bestTypeName = best.GetType().Name
            Dim candidateTypeName = candidate.GetType().Name

            ' When both objects share a type, the first match is the best's name, so the result is
            ' True.
            For Each item In ilist
                If bestTypeName = item.Name Then
                    Return True
                ElseIf candidateTypeName = item.Name Then
                    Return False
                End If
            Next
            Return False
        End Function
    End Class
End Namespace
