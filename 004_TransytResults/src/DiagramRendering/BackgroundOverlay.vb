' Draws a background picture as a tinted, optionally textured quad on the z = 0 plane, and keeps a
' matching pick quad in the octree. The Points property rebuilds the four corners from the two
' corner node positions each time it is read. As a result, the drawing, the pick quad and the
' selection outline always follow the current positions without holding copies. The texture is
' loaded on the first draw that has a picture and is kept until ClearReferences. The two corner
' control points are built in the constructor, are drawn only while the overlay is selected, and
' are disposed with it.
Imports Framework.GenericClasses.Geometry
Imports Framework.DataFileNS.EventLogging
Imports App.Interaction
Imports App.Utilities
Imports ArrowStyling
Imports AuditTrail
Imports DiagramNodes
Imports OpenGL

Namespace DiagramRendering
''' <summary>
''' View of one background image stretched over the rectangle between its two corner nodes, with
''' a control point at each corner. Dragging the image moves both corners; dragging a control point
''' moves that corner alone.
''' </summary>
Public Class BackgroundOverlay
    Inherits ViewObjectBase

    ''' <summary>
    ''' Returned as Parent, so HasState and GetStateLevel on this overlay go on to the world
    ''' overlay.
    ''' </summary>
    Private _parentWorld As WorldOverlay
    Private _netconData As NetconDataBase
    Private _cornerNodeA As BackgroundControlPoint
    Private _cornerNodeB As BackgroundControlPoint
    ''' <summary>
    ''' One quad object is added to the octree for the life of the overlay; UpdateCollisionBounds
    ''' rewrites its vertices in place instead of adding shapes.
    ''' </summary>
    Private ReadOnly _hitQuad As New BoundingQuad
    ''' <summary>
    ''' Stays Nothing while the background has no picture; the quad is then drawn in the tint colour
    ''' alone.
    ''' </summary>
    Private _texture As App.Textures.IImageItem

    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return _parentWorld
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconData
        End Get
    End Property

    Public ReadOnly Property Background As BackgroundNode
        Get
            Return DirectCast(_diagramObject, BackgroundNode)
        End Get
    End Property

    Public ReadOnly Property CornerNodeA As BackgroundControlPoint
        Get
            Return _cornerNodeA
        End Get
    End Property

    Public ReadOnly Property CornerNodeB As BackgroundControlPoint
        Get
            Return _cornerNodeB
        End Get
    End Property

    ''' <summary>
    ''' The four corners of the image, anticlockwise from corner A.
    ''' </summary>
    Public ReadOnly Property Points As List(Of Vector3D)
        Get
            ' Only x and y of the corners are used and z is forced to 0. For example, A = (0,0)
            ' and B = (10,5) give (0,0), (10,0), (10,5), (0,5).
            Dim a As Vector3D = Background.CornerNodeA.Position.Value
            Dim b As Vector3D = Background.CornerNodeB.Position.Value
            Return New List(Of Vector3D) From {New Vector3D(a.x, a.y, 0), New Vector3D(b.x, a.y, 0), New Vector3D(b.x, b.y, 0), New Vector3D(a.x, b.y, 0)}
        End Get
    End Property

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

    Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal parentIn As WorldOverlay, ByVal backgroundIn As BackgroundNode)
        MyBase.New(netconDataIn, backgroundIn)
        _parentWorld = parentIn
        _netconData = netconDataIn
        ' The control points wrap the background's own corner nodes, so moving one edits the same
        ' positions that Points reads.
        _cornerNodeA = New BackgroundControlPoint(netconDataIn, Me, backgroundIn.CornerNodeA)
        _cornerNodeB = New BackgroundControlPoint(netconDataIn, Me, backgroundIn.CornerNodeB)
        ' The quad's vertices are not set until UpdateCollisionBounds runs in Render, which comes
        ' after ComputeLayout and before _valid is set.
        CollisionObject.AddShape(_hitQuad)
    End Sub

    Protected Overrides Sub ClearReferences()
        ' The base runs first, then the two child control points are disposed, which takes their
        ' pick shapes out of the octree.
        MyBase.ClearReferences()
        _cornerNodeA.Dispose()
        _cornerNodeB.Dispose()
        _texture = Nothing
        _parentWorld = Nothing
        _netconData = Nothing
    End Sub

    Protected Overrides Sub UpdateCollisionBounds()
        ' Points is read once, so all four vertices come from the same pair of corner positions.
        Dim corners As List(Of Vector3D) = Points
        _hitQuad.Vertex0 = corners(0)
        _hitQuad.Vertex1 = corners(1)
        _hitQuad.Vertex2 = corners(2)
        _hitQuad.Vertex3 = corners(3)
        CollisionObject.RecalculateBounds()
    End Sub

    ''' <summary>
    ''' The picture is loaded into the view's texture cache the first time it is drawn.
    ''' </summary>
    Protected Overrides Sub DrawDisplayList2D()
        Dim corners As List(Of Vector3D) = Points
        ' If Picture is Nothing, loading is tried again on later draws, so a picture that is set
        ' afterwards still gets loaded.
        If _texture Is Nothing AndAlso Background.Picture IsNot Nothing Then
            _texture = NetconData.OpenGLView.OpenGLSurface.TextureManager.LoadTexture(Background.XDataNodeItemBackground.Image.Value, Background.Picture)
        End If
        ' The colour is set before GLBegin. With a texture bound, it tints the image; without one,
        ' it is the quad's whole colour.
        Dim tint As Colour = Background.XDataNodeItemBackground.BackgroundColour.Value
        GL.GLColor4d(tint.RedOpenGL, tint.GreenOpenGL, tint.BlueOpenGL, tint.AlphaOpenGL)
        If _texture IsNot Nothing Then
            GL.GLEnable(GL.gl_TEXTURE_2D)
            GL.GLBindTexture(GL.gl_TEXTURE_2D, _texture.Id)
        End If
        GL.GLBegin(GL.gl_QUADS)
        ' s runs from 0 at A's x to 1 at B's x, and t is 1 on A's row and 0 on B's row. Swapping
        ' which corner is higher therefore flips the image.
        GL.GLTexCoord2d(0, 1) : GL.GLVertex3d(corners(0).x, corners(0).y, 0)
        GL.GLTexCoord2d(1, 1) : GL.GLVertex3d(corners(1).x, corners(1).y, 0)
        GL.GLTexCoord2d(1, 0) : GL.GLVertex3d(corners(2).x, corners(2).y, 0)
        GL.GLTexCoord2d(0, 0) : GL.GLVertex3d(corners(3).x, corners(3).y, 0)
        GL.GLEnd()
        ' Texturing is switched off again so that later flat drawing is not textured with this
        ' image.
        If _texture IsNot Nothing Then
            GL.GLDisable(GL.gl_TEXTURE_2D)
        End If
    End Sub

    Protected Overrides Sub DrawOverlay()
        ' HasState also looks at the parents, so a state 0 held by the world overlay shows this
        ' outline too.
        If HasState(0, Nothing) Then
            BendArrowRenderer.DrawThickPolyline(Points, SelectionColour, 2, NetconData.Camera)
            _cornerNodeA.Render()
            _cornerNodeB.Render()
        End If
    End Sub

    Public Overrides Function GetDragItems(ByVal forceMove As Boolean, ByVal startInput As PickInput, ByVal endInput As PickInput) As List(Of MoveRequest)
        Dim moves As New List(Of MoveRequest)
        ' forceMove lets a move of several items carry this image even though it was not clicked
        ' itself.
        If HitSelected OrElse forceMove Then
            ' For example, a start at (2,3,0) and an end at (5,1,0) give (3,-2,0) for both
            ' corners, so the image keeps its size.
            Dim offset As Vector3D = endInput.IntersectPoint - startInput.IntersectPoint
            moves.Add(New MoveRequest(Background.CornerNodeA.Position, _cornerNodeA, offset, Grade.Medium))
            moves.Add(New MoveRequest(Background.CornerNodeB.Position, _cornerNodeB, offset, Grade.Medium))
        End If
        Return moves
    End Function

    Public Overrides Sub LogMove(ByVal pickInput As PickInput)
        ' Called once per finished drag, from DiagramElement.OnDrop.
        EventLogHelper.LogEvent(NetconData.DataFile, Localisation.Translator.Translate("Netcon - Background Move"), "", EnumEventType.None)
    End Sub

    Public Overrides Function GetDescription(Optional ByVal element As DiagramElement = Nothing) As String
        ' Only the format text is translated; the description is inserted afterwards as it stands.
        Return String.Format(Localisation.Translator.Translate("<b>Background {0}"), Background.XDataNodeItemBackground.Description.Value)
    End Function

End Class
End Namespace
