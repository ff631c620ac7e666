' Builds and queries an axis-aligned octree over SpatialNode items, each node covering the box
' centred on its middle with the given size. Insert pushes an item down into every leaf whose box
' overlaps the item's Min/Max box and records that leaf in the item's _children list. A leaf that
' then holds more than 50 items below depth 10 splits into eight half-size children and re-inserts
' its items. Split nodes hold no items and have all eight children set, which the recursive walks
' visit in turn. QueryPoint instead follows the single child chosen by LocateChild, whose
' numbering matches the offsets used when splitting.
Namespace Spatial
Friend Class OctreeNode

  ''' <summary>
  ''' The corners are kept as the per-axis min and max of middle ± size/2, so later comparisons can
  ''' assume lower ≤ upper on every axis.
  ''' </summary>
  Private _size, _middle, _lowerCorner, _upperCorner As Framework.GenericClasses.Geometry.Vector3D
  ''' <summary>
  ''' Starts True and is set False only when Subdivide splits the node; from then on the eight Child
  ''' fields are filled and Items is Nothing.
  ''' </summary>
  Private _isLeaf As Boolean = True ' Is Quad Leaf.
  ''' <summary>
  ''' Holds every item overlapping this leaf's box, so an item crossing a boundary sits in several
  ''' leaves' lists.
  ''' </summary>
  Public Items As New List(Of SpatialNode)
  Public Depth As Integer
  ''' <summary>
  ''' Child index is 1 for the upper x half, plus 2 for the upper y half, plus 4 for the upper z
  ''' half, as LocateChild and Subdivide both assume.
  ''' </summary>
  Public Child0 As OctreeNode = Nothing ' Top Left
  Public Child1 As OctreeNode = Nothing ' Top Right
  Public Child2 As OctreeNode = Nothing ' Bottom Left
  Public Child3 As OctreeNode = Nothing ' Bottom Right
  Public Child4 As OctreeNode = Nothing ' Top Left On Top
  Public Child5 As OctreeNode = Nothing ' Top Right On Top
  Public Child6 As OctreeNode = Nothing ' Bottom Left On Top
  Public Child7 As OctreeNode = Nothing ' Bottom Right On Top

  Public Sub Draw()
    ' Only leaves draw; a split node just recurses into all eight children.
    If Not _isLeaf Then
      Child0.Draw()
      Child1.Draw()
      Child2.Draw()
      Child3.Draw()

      Child4.Draw()
      Child5.Draw()
      Child6.Draw()
      Child7.Draw()
      Return
    End If

    OpenGL.GL.GLColor4f(1, 0, 0, 0.1F)
    ' Only leaves with a corner exactly on z = 0 get an outline, drawn flat at z = 0 as the four
    ' edges of the x-y rectangle.
    If _lowerCorner.z = 0 Or _upperCorner.z = 0 Then
      OpenGL.GL.GLBegin(OpenGL.GL.gl_LINES)
      OpenGL.GL.GLVertex3d(_lowerCorner.x, _lowerCorner.y, 0)
      OpenGL.GL.GLVertex3d(_lowerCorner.x, _upperCorner.y, 0)

      OpenGL.GL.GLVertex3d(_lowerCorner.x, _upperCorner.y, 0)
      OpenGL.GL.GLVertex3d(_upperCorner.x, _upperCorner.y, 0)

      OpenGL.GL.GLVertex3d(_upperCorner.x, _upperCorner.y, 0)
      OpenGL.GL.GLVertex3d(_upperCorner.x, _lowerCorner.y, 0)

      OpenGL.GL.GLVertex3d(_upperCorner.x, _lowerCorner.y, 0)
      OpenGL.GL.GLVertex3d(_lowerCorner.x, _lowerCorner.y, 0)

      OpenGL.GL.GLEnd()
    End If
    ' Colour is reset to mid grey after every leaf, whether or not an outline was drawn.
    OpenGL.GL.GLColor3f(0.5F, 0.5F, 0.5F)
  End Sub

  Public Sub New(ByVal midIn As Framework.GenericClasses.Geometry.Vector3D, ByVal sizeIn As Framework.GenericClasses.Geometry.Vector3D, ByVal depthIn As Integer)
    Me._size = sizeIn
    Me._middle = midIn
    Me.Depth = depthIn

    ' Taking min and max per axis keeps the corners ordered even if a size component is negative;
    ' e.g. middle (0,0,0) and size (8,-4,2) give lower (-4,-2,-1) and upper (4,2,1).
    Dim p1 As Framework.GenericClasses.Geometry.Vector3D = _middle - _size / 2
    Dim p2 As Framework.GenericClasses.Geometry.Vector3D = _middle + _size / 2
    Me._lowerCorner = New Framework.GenericClasses.Geometry.Vector3D(Math.Min(p1.x, p2.x), Math.Min(p1.y, p2.y), Math.Min(p1.z, p2.z))
    Me._upperCorner = New Framework.GenericClasses.Geometry.Vector3D(Math.Max(p1.x, p2.x), Math.Max(p1.y, p2.y), Math.Max(p1.z, p2.z))
  End Sub

  Private Function RayCircleIntersect(ByVal rayOrigin As Framework.GenericClasses.Geometry.Vector3D, ByVal rayDirection As Framework.GenericClasses.Geometry.Vector3D, ByVal circleCenter As Framework.GenericClasses.Geometry.Vector3D, ByVal radius As Double) As Boolean
    rayDirection.Normalized()
    Dim d As Framework.GenericClasses.Geometry.Vector3D = rayOrigin - circleCenter
    Dim qa As Double = rayDirection.Dot(rayDirection)
    Dim qb As Double = 2 * rayDirection.Dot(d)
    Dim qc As Double = d.Dot(d) - radius

    ' To solve the quadratic equation, using the solution to a quadratic equation.
    ' We first need to know the discriminant.
    ' positive - 2 solutions
    ' negative - imaginary solutions (no real solutions)
    ' zero     - 1 real solution.
    Dim discriminant As Double = qb * qb - 4 * qa * qc

    ' One benefit of testing a negative discriminant is
    ' 1. A sqrt (expensive) operation is avoided.
    If discriminant < 0 Then
      Return False
    End If
    ' A zero or positive discriminant returns True without computing the roots, so a tangent
    ' counts as a hit and the side of the origin on which the hit lies is not considered.
    Return True
  End Function

  ''' <summary>
  ''' Edges are inclusive, so a point exactly on any side counts as inside, e.g. x = 2 with Rx1 = 2.
  ''' It expects Rx1 ≤ Rx2 and Ry1 ≤ Ry2, which callers meet by passing the lower corner first.
  ''' </summary>
  Public Function ContainsPoint2D(x As Double, y As Double, Rx1 As Double, Ry1 As Double, Rx2 As Double, Ry2 As Double) As Boolean
    ' Checking whether the point is inside the rectangle or not.
    If (x < Rx1 Or x > Rx2 Or y < Ry1 Or y > Ry2) Then
      ' Point is outside of the quadrilateral.
      Return False
    Else
      ' Point is inside of the quadrilateral.
      Return True
    End If

  End Function

  ''' <summary>
  ''' For each of the six face planes this solves rayLine.Origin + t·rayLine.Direction on that plane, then
  ''' checks that the point lies within the face. The sign of t is not checked. For start (0,0,0),
  ''' rayLine.Direction (1,0,0) and a box spanning x 2 to 4, t is 4 and the point (4,0,0) is tested against
  ''' the y-z face.
  ''' </summary>
  Private Function CoinQuadRay(ByVal rayLine As App.Graphics.Ray) As Boolean
    ' The two x faces are tested against the box's y-z extent, the y faces against x-z and the z
    ' faces against x-y; the first face that contains its crossing point ends the search.
    Dim t As Double = (Me._upperCorner.x - rayLine.Origin.x) / (rayLine.Direction.x)
    Dim intersectLength As Framework.GenericClasses.Geometry.Vector3D = rayLine.Origin + rayLine.Direction * t
    ' All we want to note at this point is if we hit or not.
    If ContainsPoint2D(intersectLength.y, intersectLength.z, Me._lowerCorner.y, Me._lowerCorner.z, Me._upperCorner.y, Me._upperCorner.z) Then
      Return True
    End If
    t = (Me._lowerCorner.x - rayLine.Origin.x) / (rayLine.Direction.x)
    intersectLength = rayLine.Origin + rayLine.Direction * t
    If ContainsPoint2D(intersectLength.y, intersectLength.z, Me._lowerCorner.y, Me._lowerCorner.z, Me._upperCorner.y, Me._upperCorner.z) Then
      Return True
    End If
    t = (Me._upperCorner.y - rayLine.Origin.y) / (rayLine.Direction.y)
    intersectLength = rayLine.Origin + rayLine.Direction * t
    If ContainsPoint2D(intersectLength.x, intersectLength.z, Me._lowerCorner.x, Me._lowerCorner.z, Me._upperCorner.x, Me._upperCorner.z) Then
      Return True
    End If
    t = (Me._lowerCorner.y - rayLine.Origin.y) / (rayLine.Direction.y)
    intersectLength = rayLine.Origin + rayLine.Direction * t
    If ContainsPoint2D(intersectLength.x, intersectLength.z, Me._lowerCorner.x, Me._lowerCorner.z, Me._upperCorner.x, Me._upperCorner.z) Then
      Return True
    End If
    t = (Me._upperCorner.z - rayLine.Origin.z) / (rayLine.Direction.z)
    intersectLength = rayLine.Origin + rayLine.Direction * t
    If ContainsPoint2D(intersectLength.x, intersectLength.y, Me._lowerCorner.x, Me._lowerCorner.y, Me._upperCorner.x, Me._upperCorner.y) Then
      Return True
    End If
    t = (Me._lowerCorner.z - rayLine.Origin.z) / (rayLine.Direction.z)
    intersectLength = rayLine.Origin + rayLine.Direction * t
    If ContainsPoint2D(intersectLength.x, intersectLength.y, Me._lowerCorner.x, Me._lowerCorner.y, Me._upperCorner.x, Me._upperCorner.y) Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Returns Nothing when the ray misses this node's box, and otherwise a new list, possibly empty,
  ''' of the items in every hit leaf below it.
  ''' </summary>
  Public Function QueryRay(ByVal rayLine As App.Graphics.Ray) As IList(Of SpatialNode)

    Dim toReturn As New List(Of SpatialNode)
    If CoinQuadRay(rayLine) Then
      If Me._isLeaf Then

        ' Items are appended without removing repeats, so an item stored in several hit leaves
        ' appears once per leaf.
        toReturn.AddRange(Me.Items)
      Else
        Dim listNE As IList(Of SpatialNode) = Me.Child0.QueryRay(rayLine)
        ' A child whose box the ray misses returns Nothing and is skipped.
        If listNE IsNot Nothing Then
          toReturn.AddRange(listNE)
        End If
        listNE = Me.Child1.QueryRay(rayLine)
        If listNE IsNot Nothing Then
          toReturn.AddRange(listNE)
        End If
        listNE = Me.Child2.QueryRay(rayLine)
        If listNE IsNot Nothing Then
          toReturn.AddRange(listNE)
        End If
        listNE = Me.Child3.QueryRay(rayLine)
        If listNE IsNot Nothing Then
          toReturn.AddRange(listNE)
        End If
        listNE = Me.Child4.QueryRay(rayLine)
        If listNE IsNot Nothing Then
          toReturn.AddRange(listNE)
        End If
        listNE = Me.Child5.QueryRay(rayLine)
        If listNE IsNot Nothing Then
          toReturn.AddRange(listNE)
        End If
        listNE = Me.Child6.QueryRay(rayLine)
        If listNE IsNot Nothing Then
          toReturn.AddRange(listNE)
        End If
        listNE = Me.Child7.QueryRay(rayLine)
        If listNE IsNot Nothing Then
          toReturn.AddRange(listNE)
        End If
      End If
      Return toReturn
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Boxes count as disjoint only when separated on some axis by a strict inequality, so boxes that
  ''' merely touch intersect; e.g. node x 0..10 and bound x 10..20 pass the x test.
  ''' </summary>
  Private Function BoundingBoxBoxIntersection(ByVal bound As ArrowStyling.BoundingBox) As Boolean
    ' Test for the x axis.
    If Me._lowerCorner.x > bound.Max.x Then
      Return False
    End If
    If Me._upperCorner.x < bound.Min.x Then
      Return False
    End If
    ' test for the y axis.
    If Me._lowerCorner.y > bound.Max.y Then
      Return False
    End If
    If Me._upperCorner.y < bound.Min.y Then
      Return False
    End If
    ' test for the z axis.
    If Me._lowerCorner.z > bound.Max.z Then
      Return False
    End If
    If Me._upperCorner.z < bound.Min.z Then
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Same shape as QueryRay: Nothing when the bound misses this node, otherwise a new list of the
  ''' items from every overlapping leaf.
  ''' </summary>
  Public Function QueryBounds(ByVal bound As ArrowStyling.BoundingBox) As IList(Of SpatialNode)
    Dim toReturn As New List(Of SpatialNode)
    If BoundingBoxBoxIntersection(bound) Then
      If Me._isLeaf Then
        For Each RoadRenderable As SpatialNode In Items
          ' Contains only removes repeats within this leaf's list; the same item reached through
          ' several leaves is still added once per leaf by the parent's AddRange calls.
          If Not toReturn.Contains(RoadRenderable) Then
            toReturn.Add(RoadRenderable)
          End If
        Next
      Else

        Dim list As IList(Of SpatialNode) = Me.Child0.QueryBounds(bound)
        If list IsNot Nothing Then
          toReturn.AddRange(list)
        End If
        list = Me.Child1.QueryBounds(bound)
        If list IsNot Nothing Then
          toReturn.AddRange(list)
        End If
        list = Me.Child2.QueryBounds(bound)
        If list IsNot Nothing Then
          toReturn.AddRange(list)
        End If
        list = Me.Child3.QueryBounds(bound)
        If list IsNot Nothing Then
          toReturn.AddRange(list)
        End If
        list = Me.Child4.QueryBounds(bound)
        If list IsNot Nothing Then
          toReturn.AddRange(list)
        End If
        list = Me.Child5.QueryBounds(bound)
        If list IsNot Nothing Then
          toReturn.AddRange(list)
        End If
        list = Me.Child6.QueryBounds(bound)
        If list IsNot Nothing Then
          toReturn.AddRange(list)
        End If
        list = Me.Child7.QueryBounds(bound)
        If list IsNot Nothing Then
          toReturn.AddRange(list)
        End If
      End If
      Return toReturn
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Follows one child per level via LocateChild, with no check that the point lies inside this
  ''' node's box, and returns the leaf's own Items list rather than a new one, so changing the
  ''' result changes the tree.
  ''' </summary>
  Public Function QueryPoint(ByVal x As Double, ByVal y As Double, ByVal z As Double) As IList(Of SpatialNode)
    ' Find the lowest leaf of the tree.
    If Me._isLeaf Then
      Return Me.Items
    Else
      ' Find where to put it.
      Return Me.LocateChild(x, y, z).QueryPoint(x, y, z)
    End If
  End Function

  Private Function LocateChild(ByVal x As Double, ByVal y As Double, ByVal z As Double) As OctreeNode
    ' Each axis sends values equal to the middle to the upper half; e.g. with middle (0,0,0) the
    ' point (0,-1,5) goes to the upper x, lower y, upper z child, Child5.
    If z < Me._middle.z Then
      If x < Me._middle.x Then
        ' Bot Left
        If y < Me._middle.y Then
          Return Child0
        Else
          Return Child2
        End If
      Else
        ' Bot right.
        If y < Me._middle.y Then
          Return Child1
        Else
          Return Child3
        End If
      End If
    Else
      If x < Me._middle.x Then
        ' Top Left
        If y < Me._middle.y Then
          Return Child4
        Else
          Return Child6
        End If
      Else
        ' Top right
        If y < Me._middle.y Then
          Return Child5
        Else
          Return Child7
        End If
      End If
    End If
  End Function

  ''' <summary>
  ''' Rejects items whose Min/Max box is disjoint from this node by the same touching-counts rule as
  ''' BoundingBoxBoxIntersection, so an item on a shared face goes into both neighbours.
  ''' </summary>
  Public Sub Insert(ByVal RoadRenderable As SpatialNode)
    Dim min As Framework.GenericClasses.Geometry.Vector3D = RoadRenderable.Min
    Dim max As Framework.GenericClasses.Geometry.Vector3D = RoadRenderable.Max
    If min.x > _upperCorner.x Then Return
    If max.x < _lowerCorner.x Then Return
    If min.y > _upperCorner.y Then Return
    If max.y < _lowerCorner.y Then Return
    If min.z > _upperCorner.z Then Return
    If max.z < _lowerCorner.z Then Return


    ' A split node offers the item to all eight children and lets each reject it, so the item ends
    ' up in every overlapping leaf.
    If Not Me._isLeaf Then
      Me.Child0.Insert(RoadRenderable)
      Me.Child1.Insert(RoadRenderable)
      Me.Child2.Insert(RoadRenderable)
      Me.Child3.Insert(RoadRenderable)
      Me.Child4.Insert(RoadRenderable)
      Me.Child5.Insert(RoadRenderable)
      Me.Child6.Insert(RoadRenderable)
      Me.Child7.Insert(RoadRenderable)
    Else
      Me.Items.Add(RoadRenderable)
      ' The item keeps a back-reference to each leaf holding it; Subdivide removes this entry
      ' before moving the item into child leaves.
      RoadRenderable._children.Add(Me)
      ' Splitting is checked after every add, so the leaf splits as soon as it reaches 51 items
      ' while below depth 10.
      Me.Subdivide()
    End If
  End Sub

  ''' <summary>
  ''' Returns True if this node or any node below it split during this call; a split node only
  ''' recurses, since it holds no items.
  ''' </summary>
  Friend Function Subdivide() As Boolean
    If Not Me._isLeaf Then
      Dim test1 As Boolean = Me.Child0.Subdivide
      Dim test2 As Boolean = Me.Child1.Subdivide
      Dim test3 As Boolean = Me.Child2.Subdivide
      Dim test4 As Boolean = Me.Child3.Subdivide
      Dim test5 As Boolean = Me.Child4.Subdivide
      Dim test6 As Boolean = Me.Child5.Subdivide
      Dim test7 As Boolean = Me.Child6.Subdivide
      Dim test8 As Boolean = Me.Child7.Subdivide
      Return test1 Or test2 Or test3 Or test4 Or test5 Or test6 Or test7 Or test8
    Else
      ' Check if we are above item count.
      If Me.Items.Count > 50 And Me.Depth < 10 Then
        ' Cleared before the reinsertion below, so Insert on this node routes each item to the new
        ' children instead of adding it back to Items, which the loop is enumerating.
        Me._isLeaf = False
        ' This is the node's lower corner when size is positive; each child centre is that corner
        ' plus a quarter of the size plus a half-size step on each upper axis. E.g. middle
        ' (0,0,0), size (8,8,8): corner (-4,-4,-4), child size (4,4,4), Child0 centred at
        ' (-2,-2,-2) and Child7 at (2,2,2).
        Dim newMiddle As Framework.GenericClasses.Geometry.Vector3D = Me._middle - Me._size / 2


        Dim newSize As Framework.GenericClasses.Geometry.Vector3D = Me._size / 2

        Dim newCenter1 As Framework.GenericClasses.Geometry.Vector3D = newMiddle + newSize / 2 + New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
        ' The offset vector picks the child: +x for Child1, +y for Child2, +z for Child4 and their
        ' sums for the rest, matching LocateChild.
        Dim newCenter2 As Framework.GenericClasses.Geometry.Vector3D = newMiddle + newSize / 2 + New Framework.GenericClasses.Geometry.Vector3D(newSize.x, 0, 0)
        Dim newCenter3 As Framework.GenericClasses.Geometry.Vector3D = newMiddle + newSize / 2 + New Framework.GenericClasses.Geometry.Vector3D(0, newSize.y, 0)
        Dim newCenter4 As Framework.GenericClasses.Geometry.Vector3D = newMiddle + newSize / 2 + New Framework.GenericClasses.Geometry.Vector3D(newSize.x, newSize.y, 0)
        Dim newCenter5 As Framework.GenericClasses.Geometry.Vector3D = newMiddle + newSize / 2 + New Framework.GenericClasses.Geometry.Vector3D(0, 0, newSize.z)
        Dim newCenter6 As Framework.GenericClasses.Geometry.Vector3D = newMiddle + newSize / 2 + New Framework.GenericClasses.Geometry.Vector3D(newSize.x, 0, newSize.z)
        Dim newCenter7 As Framework.GenericClasses.Geometry.Vector3D = newMiddle + newSize / 2 + New Framework.GenericClasses.Geometry.Vector3D(0, newSize.y, newSize.z)
        Dim newCenter8 As Framework.GenericClasses.Geometry.Vector3D = newMiddle + newSize / 2 + New Framework.GenericClasses.Geometry.Vector3D(newSize.x, newSize.y, newSize.z)
        Me.Child0 = New OctreeNode(newCenter1, newSize, Me.Depth + 1)
        Me.Child1 = New OctreeNode(newCenter2, newSize, Me.Depth + 1)
        Me.Child2 = New OctreeNode(newCenter3, newSize, Me.Depth + 1)
        Me.Child3 = New OctreeNode(newCenter4, newSize, Me.Depth + 1)
        Me.Child4 = New OctreeNode(newCenter5, newSize, Me.Depth + 1)
        Me.Child5 = New OctreeNode(newCenter6, newSize, Me.Depth + 1)
        Me.Child6 = New OctreeNode(newCenter7, newSize, Me.Depth + 1)
        Me.Child7 = New OctreeNode(newCenter8, newSize, Me.Depth + 1)
        'Reinsert all of your items.
        For Each RoadRenderable As SpatialNode In Me.Items
          RoadRenderable._children.Remove(Me)
          ' Each item can land in several children, and any child reached by more than 50 items
          ' may split again during this same call.
          Insert(RoadRenderable)
        Next
        ' From here Items is Nothing, so code that reads Items, such as RemoveItem, the leaf
        ' branch of CountItems or the leaf loop of FindExtreme, must only reach leaves.
        Me.Items = Nothing
        Return True
      Else
        Return False
      End If
    End If
  End Function

  ''' <summary>
  ''' Expects a leaf, since a split node's Items is Nothing; it changes neither the item's _children
  ''' list nor any other leaf holding the item.
  ''' </summary>
  Friend Sub RemoveItem(ByVal renderable As SpatialNode)
    Me.Items.Remove(renderable)
  End Sub

  ''' <summary>
  ''' Threads the best item so far through the walk: pass Nothing to start, and the first active
  ''' item seen becomes the candidate, later ones replacing it only when strictly more extreme.
  ''' </summary>
  Public Function FindExtreme(ByVal compare As ViewBoundKind, ByVal currentExtentRoadRenderable As SpatialNode) As SpatialNode
    If _isLeaf Then
      For Each RoadRenderable In Me.Items
        ' Inactive items are skipped entirely, so with none active the passed-in candidate comes
        ' back unchanged.
        If RoadRenderable.IsActive Then
          If currentExtentRoadRenderable Is Nothing Then
            currentExtentRoadRenderable = RoadRenderable
          Else
            ' With a compare value other than the four handled here, the first active item found
            ' stays the candidate.
            Select Case compare
              Case ViewBoundKind.MinX
                If RoadRenderable.Min.x < currentExtentRoadRenderable.Min.x Then
                  currentExtentRoadRenderable = RoadRenderable
                End If
              Case ViewBoundKind.MaxX
                If RoadRenderable.Max.x > currentExtentRoadRenderable.Max.x Then
                  currentExtentRoadRenderable = RoadRenderable
                End If
              Case ViewBoundKind.MinY
                If RoadRenderable.Min.y < currentExtentRoadRenderable.Min.y Then
                  currentExtentRoadRenderable = RoadRenderable
                End If
              Case ViewBoundKind.MaxY
                If RoadRenderable.Max.y > currentExtentRoadRenderable.Max.y Then
                  currentExtentRoadRenderable = RoadRenderable
                End If
            End Select
          End If
        End If
      Next
      Return currentExtentRoadRenderable
    Else
      ' Every case visits all eight children, so the order only decides ties: with strict
      ' comparisons the first visited item among equals wins. Any other compare value matches no
      ' case, and the candidate is returned without visiting the children.
      Select Case compare
        Case ViewBoundKind.MinX
          currentExtentRoadRenderable = Me.Child1.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child3.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child5.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child7.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child0.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child2.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child4.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child6.FindExtreme(compare, currentExtentRoadRenderable)
        Case ViewBoundKind.MaxX
          currentExtentRoadRenderable = Me.Child1.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child3.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child5.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child7.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child0.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child2.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child4.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child6.FindExtreme(compare, currentExtentRoadRenderable)
        Case ViewBoundKind.MinY
          currentExtentRoadRenderable = Me.Child0.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child1.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child4.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child5.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child2.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child3.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child6.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child7.FindExtreme(compare, currentExtentRoadRenderable)
        Case ViewBoundKind.MaxY
          currentExtentRoadRenderable = Me.Child2.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child3.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child6.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child7.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child0.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child1.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child4.FindExtreme(compare, currentExtentRoadRenderable)
          currentExtentRoadRenderable = Me.Child5.FindExtreme(compare, currentExtentRoadRenderable)
      End Select

      Return currentExtentRoadRenderable
    End If
  End Function

  ''' <summary>
  ''' Totals the leaf list sizes, so an item stored in several leaves is counted once per leaf and
  ''' the result can exceed the number of distinct items.
  ''' </summary>
  Public Function CountItems() As Integer
    If Me._isLeaf Then
      Return Me.Items.Count
    Else
      Return Me.Child0.CountItems +
      Me.Child1.CountItems +
      Me.Child2.CountItems +
      Me.Child3.CountItems +
      Me.Child4.CountItems +
      Me.Child5.CountItems +
      Me.Child6.CountItems +
      Me.Child7.CountItems
    End If
  End Function


End Class
End Namespace
