' Keeps pickable objects in an octree so they can be found by point, ray or box, and so the extent
' of the stored contents can be measured. A SpatialTree owns the root cell. Each SpatialNode wraps
' one IPickable, collects bounding volumes, and places itself in the tree through SetBounds, which
' first removes it from every cell listed in its _children and then reinserts it. Queries go to
' the root and come back as lists, empty rather than Nothing when nothing is found. A SpatialNode
' needs its tree set before any bounds call.
Namespace Spatial
Public Class SpatialTree
    ''' <summary>
    ''' The root cell spans from the origin to 100000 on each axis; Clear rebuilds it with the same
    ''' extents.
    ''' </summary>
    Private _root As New OctreeNode(New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0), New Framework.GenericClasses.Geometry.Vector3D(100000, 100000, 100000), 0)

    ''' <summary>
    ''' Kept by reference as passed to the constructor, not copied.
    ''' </summary>
    Private _orderList As List(Of Type)
    Public ReadOnly Property OrderList() As IList(Of Type)
        Get
            Return _orderList
        End Get
    End Property

    ''' <summary>
    ''' Each entry in node._children is treated as an OctreeNode that holds the node, and the node
    ''' is removed from it; an empty list removes nothing.
    ''' </summary>
    Public Sub RemoveNodeItems(ByVal node As SpatialNode)
        For Each octreeNode As OctreeNode In node._children
            octreeNode.RemoveItem(node)
        Next
    End Sub

    Public Sub InsertNode(ByVal node As SpatialNode)
        Me._root.Insert(node)
    End Sub

    Public Sub New(ByVal orderListIn As List(Of Type))
        _orderList = orderListIn
    End Sub

    ''' <summary>
    ''' All three queries turn a Nothing result from the root into a new empty list, so callers can
    ''' iterate without a null check.
    ''' </summary>
    Public Function QueryPoint(ByVal x As Double, ByVal y As Double, ByVal z As Double) As IList(Of SpatialNode)
        Dim found As IList(Of SpatialNode) = Me._root.QueryPoint(x, y, z)
        If found Is Nothing Then
            found = New List(Of SpatialNode)
        End If
        Return found
    End Function

    Public Function QueryRay(ByVal ray As App.Graphics.Ray) As IList(Of SpatialNode)
        Dim found As IList(Of SpatialNode) = Me._root.QueryRay(ray)
        If found Is Nothing Then
            found = New List(Of SpatialNode)
        End If
        Return found
    End Function

    Public Function QueryShape(ByVal box As ArrowStyling.BoundingBox) As IList(Of SpatialNode)
        Dim found As IList(Of SpatialNode) = Me._root.QueryBounds(box)
        If found Is Nothing Then
            found = New List(Of SpatialNode)
        End If
        Return found
    End Function

    ''' <summary>
    ''' The root's FindExtreme picks the node lying furthest toward the requested side, and its Min
    ''' or Max on the matching axis is returned. The result is 0 when the tree holds nothing or when
    ''' the kind matches none of the four handled cases.
    ''' </summary>
    Public Function GetBound(ByVal boundKind As ViewBoundKind) As Double
        Dim result As Double
        Dim wasHit As SpatialNode = Nothing
        wasHit = Me._root.FindExtreme(boundKind, wasHit)
        If wasHit Is Nothing Then
            result = 0
        Else
            Select Case boundKind
                Case ViewBoundKind.MinX
                    result = wasHit.Min.x
                    Exit Select
                Case ViewBoundKind.MaxX
                    result = wasHit.Max.x
                    Exit Select
                Case ViewBoundKind.MinY
                    result = wasHit.Min.y
                    Exit Select
                Case ViewBoundKind.MaxY
                    result = wasHit.Max.y
                    Exit Select
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' Drops every stored node at once by replacing the root; SpatialNode objects are not told and
    ''' keep their own _children lists.
    ''' </summary>
    Public Sub Clear()
        Me._root = New OctreeNode(New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0), New Framework.GenericClasses.Geometry.Vector3D(100000, 100000, 100000), 0)
    End Sub
End Class

Public Class SpatialNode
    Private _min As New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
    Public ReadOnly Property Min() As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return _min
        End Get
    End Property

    Private _max As New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
    Public ReadOnly Property Max() As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return _max
        End Get
    End Property

    ''' <summary>
    ''' Octree cells this node is stored in; RemoveNodeItems walks this list to take the node out of
    ''' each cell.
    ''' </summary>
    Friend _children As New ArrayList()
    Private _tree As SpatialTree

    Private _subject As ArrowStyling.IPickable
    Public ReadOnly Property Subject() As ArrowStyling.IPickable
        Get
            Return _subject
        End Get
    End Property

    ''' <summary>
    ''' Bounding volumes used for ray and box tests; adding one does not move the node in the tree
    ''' until RecalculateBounds runs.
    ''' </summary>
    Private _shapes As New List(Of ArrowStyling.BoundingVolume)
    Public Sub AddShape(ByVal shape As ArrowStyling.BoundingVolume)
        Me._shapes.Add(shape)
    End Sub

    ''' <summary>
    ''' Throws when objIn is Nothing; treeIn is stored unchecked, yet every bounds change and every
    ''' Detach call goes through it.
    ''' </summary>
    Public Sub New(ByVal treeIn As SpatialTree, ByVal objIn As ArrowStyling.IPickable)
        Me._tree = treeIn
        If objIn Is Nothing Then
            Throw New Exception("Obj must be set!")
        End If
        Me._subject = objIn
    End Sub

    ''' <summary>
    ''' Throws on an empty list. For points (3, 1, 0) and (0, 4, 2) it finds lower (0, 1, 0) and
    ''' upper (3, 4, 2), but SetBounds then keeps only x and y.
    ''' </summary>
    Public Sub SetBoundsFromPoints(ByVal points As List(Of Framework.GenericClasses.Geometry.Vector3D))
        If points.Count = 0 Then
            Throw New Exception("No points!")
        End If
        Dim lower As New Framework.GenericClasses.Geometry.Vector3D(points(0).x, points(0).y, points(0).z)
        Dim upper As New Framework.GenericClasses.Geometry.Vector3D(points(0).x, points(0).y, points(0).z)
        For Each point As Framework.GenericClasses.Geometry.Vector3D In points
            If point.x < lower.x Then
                lower.x = point.x
            End If
            If point.y < lower.y Then
                lower.y = point.y
            End If
            If point.z < lower.z Then
                lower.z = point.z
            End If
            If point.x > upper.x Then
                upper.x = point.x
            End If
            If point.y > upper.y Then
                upper.y = point.y
            End If
            If point.z > upper.z Then
                upper.z = point.z
            End If
        Next
        Me.SetBounds(lower, upper)
    End Sub

    ''' <summary>
    ''' Order matters: the node leaves its old cells and forgets them before the bounds change, then
    ''' is reinserted under the new bounds. Corners are sorted per axis and z is set to 0, so (5, 2,
    ''' 7) and (1, 8, 3) give Min (1, 2, 0) and Max (5, 8, 0).
    ''' </summary>
    Public Sub SetBounds(ByVal corner1 As Framework.GenericClasses.Geometry.Vector3D, ByVal corner2 As Framework.GenericClasses.Geometry.Vector3D)
        Me._tree.RemoveNodeItems(Me)
        Me._children.Clear()
        Me._min = New Framework.GenericClasses.Geometry.Vector3D(Math.Min(corner1.x, corner2.x), Math.Min(corner1.y, corner2.y), 0)
        Me._max = New Framework.GenericClasses.Geometry.Vector3D(Math.Max(corner1.x, corner2.x), Math.Max(corner1.y, corner2.y), 0)
        Me._tree.InsertNode(Me)
    End Sub

    ''' <summary>
    ''' Takes the node out of its octree cells and drops its subject; its shapes stay.
    ''' </summary>
    Public Sub Detach()
        Me._tree.RemoveNodeItems(Me)
        Me._subject = Nothing
    End Sub

    ''' <summary>
    ''' When set, DistanceToRay returns -1 and Intersects returns False whatever the shapes are.
    ''' </summary>
    Public IsDisabled As Boolean = False

    ''' <summary>
    ''' Seeds the bounds from the first shape and widens them over all shapes; with no shapes, the
    ''' node is reinserted as a zero box at the origin.
    ''' </summary>
    Public Sub RecalculateBounds()
        Dim newMin As New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
        Dim newMax As New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
        If Me._shapes.Count > 0 Then
            newMin = Me._shapes.Item(0).Min
            newMax = Me._shapes.Item(0).Max
        End If
        For Each shape As ArrowStyling.BoundingVolume In Me._shapes
            Dim shapeMin As Framework.GenericClasses.Geometry.Vector3D = shape.Min
            Dim shapeMax As Framework.GenericClasses.Geometry.Vector3D = shape.Max
            newMin = New Framework.GenericClasses.Geometry.Vector3D(Math.Min(newMin.x, shapeMin.x), Math.Min(newMin.y, shapeMin.y), Math.Min(newMin.z, shapeMin.z))
            newMax = New Framework.GenericClasses.Geometry.Vector3D(Math.Max(newMax.x, shapeMax.x), Math.Max(newMax.y, shapeMax.y), Math.Max(newMax.z, shapeMax.z))
        Next
        Me.SetBounds(newMin, newMax)
    End Sub

    Public IsActive As Boolean = True

    ''' <summary>
    ''' While the nearest value is negative, each new distance replaces it; once it is non-negative,
    ''' only positive distances can lower it. Distances -1, 5, 3 give -1, then 5, then 3. No shapes,
    ''' or a disabled node, gives -1.
    ''' </summary>
    Public Function DistanceToRay(ByVal ray As App.Graphics.Ray) As Double
        Dim result As Double
        If Me.IsDisabled Then
            result = -1
        Else
            Dim nearestDistance As Double = -1
            For Each shape As ArrowStyling.BoundingVolume In Me._shapes
                Dim distance As Double = shape.GetRayDistance(ray)
                If nearestDistance < 0 Then
                    nearestDistance = distance
                End If
                If distance > 0 Then
                    nearestDistance = Math.Min(distance, nearestDistance)
                End If
            Next
            result = nearestDistance
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns True at the first shape whose OverlapsBox accepts the box; a node without shapes
    ''' never intersects.
    ''' </summary>
    Public Function Intersects(ByVal box As ArrowStyling.BoundingBox) As Boolean
        Dim result As Boolean
        If Me.IsDisabled Then
            result = False
        Else
            For Each shape As ArrowStyling.BoundingVolume In Me._shapes
                If shape.OverlapsBox(box) Then
                    Return True
                End If
            Next
            result = False
        End If
        Return result
    End Function
End Class
End Namespace
