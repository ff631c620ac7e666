' Draws a four-armed compass star whose centre is the compass node and whose north tip is the
' compass top node. It owns the CompassControlPoint handle on that tip and mirrors the drawn
' triangles with eight hit triangles for picking. ComputeLayout has to run before
' UpdateCollisionBounds and DrawDisplayList2D, since both read the points it stores. Dragging the
' star moves both nodes together; dragging the handle moves only the tip, which changes the star's
' size and heading at the next layout. The compass graphics setting switches both drawing and
' picking off.
Imports App.Utilities
Imports Framework.GenericClasses.Geometry
Imports Framework.DataFileNS.EventLogging
Imports App.Interaction
Imports ArrowStyling
Imports DiagramNodes
Imports AuditTrail

Namespace DiagramRendering
Public Class NorthIndicator
    Inherits ViewObjectBase

    Private _parentWorld As WorldOverlay
    Private _netconData As NetconDataBase
    ''' <summary>
    ''' Handle on the north tip, created and owned here and disposed in ClearReferences.
    ''' </summary>
    Private _compassPoint As CompassControlPoint
    ''' <summary>
    ''' Half of the centre-to-north vector; it sets the length of the east, south and west arms.
    ''' </summary>
    Private _halfAxis As New Vector3D
    ''' <summary>
    ''' The half axis turned a quarter turn within the z = 0 plane, with the same length, pointing
    ''' east.
    ''' </summary>
    Private _crossAxis As New Vector3D
    Private _northPoint As New Vector3D
    Private _eastPoint As New Vector3D
    Private _southPoint As New Vector3D
    Private _westPoint As New Vector3D
    ''' <summary>
    ''' Inner star corners at one fifth of the half and cross axes, forming the narrow waist between
    ''' arms.
    ''' </summary>
    Private _innerNorthEast As New Vector3D
    Private _innerSouthEast As New Vector3D
    Private _innerSouthWest As New Vector3D
    Private _innerNorthWest As New Vector3D
    Private _centre As New Vector3D
    ''' <summary>
    ''' Each hit triangle matches one drawn triangle: one half of an arm, from its tip through an
    ''' inner corner to the centre.
    ''' </summary>
    Private _hitTriangle0 As New BoundingTriangle
    Private _hitTriangle1 As New BoundingTriangle
    Private _hitTriangle2 As New BoundingTriangle
    Private _hitTriangle3 As New BoundingTriangle
    Private _hitTriangle4 As New BoundingTriangle
    Private _hitTriangle5 As New BoundingTriangle
    Private _hitTriangle6 As New BoundingTriangle
    Private _hitTriangle7 As New BoundingTriangle

    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return _parentWorld
        End Get
    End Property

    Public ReadOnly Property ParentWorld As WorldOverlay
        Get
            Return _parentWorld
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconData
        End Get
    End Property

    Public ReadOnly Property DoCompass As DiagramNodes.CompassNode
        Get
            Return _diagramObject
        End Get
    End Property

    Public ReadOnly Property CompassNode As CompassControlPoint
        Get
            Return _compassPoint
        End Get
    End Property

    Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal parentIn As WorldOverlay, ByVal compassIn As DiagramNodes.CompassNode)
        MyBase.New(netconDataIn, compassIn)

        _parentWorld = parentIn
        _netconData = netconDataIn

        ' The handle gets this indicator as its parent and the compass's top node, from which
        ' ComputeLayout reads the north tip.
        _compassPoint = New CompassControlPoint(netconDataIn, Me, compassIn.CompassTopNode)

        CollisionObject.AddShape(_hitTriangle0)
        CollisionObject.AddShape(_hitTriangle1)
        CollisionObject.AddShape(_hitTriangle2)
        CollisionObject.AddShape(_hitTriangle3)
        CollisionObject.AddShape(_hitTriangle4)
        CollisionObject.AddShape(_hitTriangle5)
        CollisionObject.AddShape(_hitTriangle6)
        CollisionObject.AddShape(_hitTriangle7)
    End Sub

    Protected Overrides Sub ClearReferences()

        MyBase.ClearReferences()

        _parentWorld = Nothing
        _netconData = Nothing
        ' Disposes the owned handle before dropping the reference; the null check keeps a repeated
        ' clear harmless.
        If _compassPoint IsNot Nothing Then
            _compassPoint.Dispose()
        End If
        _compassPoint = Nothing
    End Sub

    Protected Overrides ReadOnly Property HasDisplayList2D As Boolean
        Get
            Return True
        End Get
    End Property
    Protected Overrides ReadOnly Property HasDisplayList3D As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Sub LogMove(ByVal pickInput As PickInput)

        EventLogHelper.LogEvent(NetconData.DataFile, Localisation.Translator.Translate("Netcon - North Indicator Move"), "", EnumEventType.None)

    End Sub

    Public Overrides Function GetDragItems(ByVal forceMove As Boolean, ByVal startInput As PickInput, ByVal endInput As PickInput) As List(Of MoveRequest)
        Dim moves As New List(Of MoveRequest)

        If HitSelected Or forceMove Then

            Dim offset As Vector3D = endInput.IntersectPoint - startInput.IntersectPoint
            ' The centre and the top node move by the same offset, so a drag translates the star
            ' without changing its size or heading; the second request names the handle as its
            ' element.
            moves.Add(New MoveRequest(DoCompass.Position, Me, offset, Grade.Medium))
            moves.Add(New MoveRequest(DoCompass.CompassTopNode.Position, CompassNode, offset, Grade.Medium))

        End If

        Return moves
    End Function

    Protected Overrides Sub UpdateCollisionBounds()

        ' The triangle order matches the two fill passes in DrawDisplayList2D: the first four take
        ' one half of each arm and the last four the other half.
        _hitTriangle0.point0 = _northPoint
        _hitTriangle0.point1 = _innerNorthWest
        _hitTriangle0.point2 = _centre

        _hitTriangle1.point0 = _eastPoint
        _hitTriangle1.point1 = _innerNorthEast
        _hitTriangle1.point2 = _centre

        _hitTriangle2.point0 = _southPoint
        _hitTriangle2.point1 = _innerSouthEast
        _hitTriangle2.point2 = _centre

        _hitTriangle3.point0 = _westPoint
        _hitTriangle3.point1 = _innerSouthWest
        _hitTriangle3.point2 = _centre

        _hitTriangle4.point0 = _northPoint
        _hitTriangle4.point1 = _innerNorthEast
        _hitTriangle4.point2 = _centre

        _hitTriangle5.point0 = _eastPoint
        _hitTriangle5.point1 = _innerSouthEast
        _hitTriangle5.point2 = _centre

        _hitTriangle6.point0 = _southPoint
        _hitTriangle6.point1 = _innerSouthWest
        _hitTriangle6.point2 = _centre

        _hitTriangle7.point0 = _westPoint
        _hitTriangle7.point1 = _innerNorthWest
        _hitTriangle7.point2 = _centre

        CollisionObject.RecalculateBounds()

        ' A hidden compass cannot be picked: the collision object is disabled and inactive
        ' together.
        CollisionObject.IsDisabled = Not NetconData.GraphicsOptions.CompassSetting.Value
        CollisionObject.IsActive = Not CollisionObject.IsDisabled

    End Sub

    Protected Overrides Sub ComputeLayout()

        Dim divisor As Double = 2
        _centre = DoCompass.Position.Value

        '' N Arrow 
        _northPoint = _compassPoint.DoCompassNode.Position.Value
        ' Example: centre (0,0,0) and tip (0,10,0) give halfAxis (0,5,0) and crossAxis (5,0,0).
        ' East is then (5,0,0), south (0,-5,0), west (-5,0,0) and the inner north-east corner
        ' (1,1,0), so the north arm is twice as long as the others.
        _halfAxis = (_northPoint - _centre) / divisor
        ' Crossing with +z turns the half axis clockwise seen from above, so the cross axis points
        ' east with the same length.
        _crossAxis = _halfAxis.Cross(New Vector3D(0, 0, 1))

        _eastPoint = _centre + _crossAxis
        _southPoint = _centre - _halfAxis
        _westPoint = _centre - _crossAxis

        _innerNorthEast = _centre + _halfAxis / 5 + _crossAxis / 5
        _innerSouthEast = _centre - _halfAxis / 5 + _crossAxis / 5
        _innerSouthWest = _centre - _halfAxis / 5 - _crossAxis / 5
        _innerNorthWest = _centre + _halfAxis / 5 - _crossAxis / 5

    End Sub

    Protected Overrides Sub DrawDisplayList2D()

        ' The handle is rendered first and checks the compass setting itself, so it disappears
        ' along with the star when the compass is off.
        _compassPoint.Render()

        If NetconData.GraphicsOptions.CompassSetting.Value = True Then

            OpenGL.GL.GLColor3f(0, 0, 0)

            ' Draw N bit

            OpenGL.GL.GLPushMatrix()

            OpenGL.GL.GLTranslated(_northPoint.x, _northPoint.y, _northPoint.z)
            Dim normalAxis As Vector3D = _halfAxis.Normalized()

            OpenGL.GL.GLTranslated(normalAxis.x, normalAxis.y, normalAxis.z)
            OpenGL.GL.GLPopMatrix()

            OpenGL.GL.GLBegin(OpenGL.GL.gl_TRIANGLES)
            ' White fills the half of each arm lying anticlockwise of its tip: the north arm's
            ' west half, the east arm's north half, and so on.
            OpenGL.GL.GLColor3f(1, 1, 1)

            OpenGL.GL.GLVertex3d(_northPoint.x, _northPoint.y, _northPoint.z)
            OpenGL.GL.GLVertex3d(_centre.x, _centre.y, _centre.z)
            OpenGL.GL.GLVertex3d(_innerNorthWest.x, _innerNorthWest.y, _innerNorthWest.z)

            OpenGL.GL.GLVertex3d(_eastPoint.x, _eastPoint.y, _eastPoint.z)
            OpenGL.GL.GLVertex3d(_centre.x, _centre.y, _centre.z)
            OpenGL.GL.GLVertex3d(_innerNorthEast.x, _innerNorthEast.y, _innerNorthEast.z)

            OpenGL.GL.GLVertex3d(_southPoint.x, _southPoint.y, _southPoint.z)
            OpenGL.GL.GLVertex3d(_centre.x, _centre.y, _centre.z)
            OpenGL.GL.GLVertex3d(_innerSouthEast.x, _innerSouthEast.y, _innerSouthEast.z)

            OpenGL.GL.GLVertex3d(_westPoint.x, _westPoint.y, _westPoint.z)
            OpenGL.GL.GLVertex3d(_centre.x, _centre.y, _centre.z)
            OpenGL.GL.GLVertex3d(_innerSouthWest.x, _innerSouthWest.y, _innerSouthWest.z)

            ' The remaining halves are red when HasState(0, Nothing) is true and black otherwise,
            ' which gives the two-tone star.
            If HasState(0, Nothing) = True Then
                OpenGL.GL.GLColor3f(1, 0, 0)
            Else
                OpenGL.GL.GLColor3f(0, 0, 0)
            End If
            OpenGL.GL.GLVertex3d(_northPoint.x, _northPoint.y, _northPoint.z)
            OpenGL.GL.GLVertex3d(_centre.x, _centre.y, _centre.z)
            OpenGL.GL.GLVertex3d(_innerNorthEast.x, _innerNorthEast.y, _innerNorthEast.z)

            OpenGL.GL.GLVertex3d(_eastPoint.x, _eastPoint.y, _eastPoint.z)
            OpenGL.GL.GLVertex3d(_centre.x, _centre.y, _centre.z)
            OpenGL.GL.GLVertex3d(_innerSouthEast.x, _innerSouthEast.y, _innerSouthEast.z)

            OpenGL.GL.GLVertex3d(_southPoint.x, _southPoint.y, _southPoint.z)
            OpenGL.GL.GLVertex3d(_centre.x, _centre.y, _centre.z)
            OpenGL.GL.GLVertex3d(_innerSouthWest.x, _innerSouthWest.y, _innerSouthWest.z)

            OpenGL.GL.GLVertex3d(_westPoint.x, _westPoint.y, _westPoint.z)
            OpenGL.GL.GLVertex3d(_centre.x, _centre.y, _centre.z)
            OpenGL.GL.GLVertex3d(_innerNorthWest.x, _innerNorthWest.y, _innerNorthWest.z)

            OpenGL.GL.GLEnd()
            ' Outline and axis lines use the foreground colour; the loop alternates tip and inner
            ' corner to trace the star's edge.
            NetconData.DiagramDataInternal.GraphicsOptionsFile.ForegroundColour.Value.ApplyGlColorWithAlpha(1)
            OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)

            OpenGL.GL.GLVertex3d(_northPoint.x, _northPoint.y, _northPoint.z)
            OpenGL.GL.GLVertex3d(_innerNorthEast.x, _innerNorthEast.y, _innerNorthEast.z)
            OpenGL.GL.GLVertex3d(_eastPoint.x, _eastPoint.y, _eastPoint.z)
            OpenGL.GL.GLVertex3d(_innerSouthEast.x, _innerSouthEast.y, _innerSouthEast.z)
            OpenGL.GL.GLVertex3d(_southPoint.x, _southPoint.y, _southPoint.z)
            OpenGL.GL.GLVertex3d(_innerSouthWest.x, _innerSouthWest.y, _innerSouthWest.z)
            OpenGL.GL.GLVertex3d(_westPoint.x, _westPoint.y, _westPoint.z)
            OpenGL.GL.GLVertex3d(_innerNorthWest.x, _innerNorthWest.y, _innerNorthWest.z)
            OpenGL.GL.GLEnd()

            ' Vertex pairs: the two axes split each arm into its halves, and the inner diagonals
            ' mark where neighbouring arms meet at the centre.
            OpenGL.GL.GLBegin(OpenGL.GL.gl_LINES)
            OpenGL.GL.GLVertex3d(_northPoint.x, _northPoint.y, _northPoint.z)
            OpenGL.GL.GLVertex3d(_southPoint.x, _southPoint.y, _southPoint.z)
            OpenGL.GL.GLVertex3d(_westPoint.x, _westPoint.y, _westPoint.z)
            OpenGL.GL.GLVertex3d(_eastPoint.x, _eastPoint.y, _eastPoint.z)
            OpenGL.GL.GLVertex3d(_innerNorthEast.x, _innerNorthEast.y, _innerNorthEast.z)
            OpenGL.GL.GLVertex3d(_innerSouthWest.x, _innerSouthWest.y, _innerSouthWest.z)
            OpenGL.GL.GLVertex3d(_innerNorthWest.x, _innerNorthWest.y, _innerNorthWest.z)
            OpenGL.GL.GLVertex3d(_innerSouthEast.x, _innerSouthEast.y, _innerSouthEast.z)

            OpenGL.GL.GLEnd()

        End If

    End Sub

    Protected Overrides Sub DrawOverlay()

    End Sub
    Protected Overrides Sub DrawDisplayList3D()


    End Sub

    Protected Overrides Sub DrawOverlay3D()
    End Sub


End Class
End Namespace
