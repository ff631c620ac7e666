' Places a Collada model along the edge between two line corner positions, draws it only in the
' lit 3D pass, and picks it by the mesh's triangles. The constructor loads the mesh, aligns it,
' fills its collision triangles and adds them to the octree. Each later Render realigns and
' refills the same mesh in ComputeLayout and only recalculates bounds in UpdateCollisionBounds,
' without adding any shapes. ModelCornerPoint is the disc handle on each corner node; it is built
' and disposed by its ModelView. A drag of either gives move requests with one shared offset: both
' corners for the model, one corner for a handle.
Imports Framework.GenericClasses.Geometry
Imports Framework.DataFileNS.EventLogging
Imports App.Interaction
Imports ArrowStyling
Imports AuditTrail
Imports DiagramNodes

Namespace DiagramRendering
''' <summary>
''' View of one 3D model placed along the edge between its two corner nodes. The model is read
''' from its Collada file when the view is built (a file that cannot be read makes the constructor
''' throw), drawn lit in the 3D pass and picked by its own triangles.
''' </summary>
Public Class ModelView
    Inherits ViewObjectBase

    Private _parentWorld As WorldOverlay
    Private _netconData As NetconDataBase
    ''' <summary>
    ''' Built once in the constructor and reused for every later layout and draw.
    ''' </summary>
    Private ReadOnly _mesh As CollisionMesh
    Private _cornerNodeA As ModelCornerPoint
    Private _cornerNodeB As ModelCornerPoint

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

    Public ReadOnly Property Model As LineNode
        Get
            Return DirectCast(_diagramObject, LineNode)
        End Get
    End Property

    Public ReadOnly Property CornerNodeA As ModelCornerPoint
        Get
            Return _cornerNodeA
        End Get
    End Property

    Public ReadOnly Property CornerNodeB As ModelCornerPoint
        Get
            Return _cornerNodeB
        End Get
    End Property

    Protected Overrides ReadOnly Property HasDisplayList2D As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides ReadOnly Property HasDisplayList3D As Boolean
        Get
            Return True
        End Get
    End Property

    Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal parentIn As WorldOverlay, ByVal modelIn As LineNode)
        MyBase.New(netconDataIn, modelIn)
        _parentWorld = parentIn
        _netconData = netconDataIn
        _mesh = New CollisionMesh(New IO.FileInfo(modelIn.XDataNodeItemModel3D.Filename.Value))
        ' The mesh is aligned before its triangles are filled, and filled before they are
        ' registered, so picking starts at the edge's current position.
        _mesh.AlignToEdge(modelIn.CornerNodeA.Position.Value, modelIn.CornerNodeB.Position.Value)
        _mesh.FillCollisionTriangles()
        ' This is the only place shapes are added for the model.
        For Each triangle As BoundingTriangle In _mesh.CollisionTriangles
            CollisionObject.AddShape(triangle)
        Next
        ' The handles are built after the mesh, so a failed load throws before any handle exists.
        _cornerNodeA = New ModelCornerPoint(netconDataIn, Me, modelIn.CornerNodeA)
        _cornerNodeB = New ModelCornerPoint(netconDataIn, Me, modelIn.CornerNodeB)
    End Sub

    Protected Overrides Sub ClearReferences()
        ' The base runs first, then both handles are disposed, which removes their pick circles
        ' from the octree.
        MyBase.ClearReferences()
        _cornerNodeA.Dispose()
        _cornerNodeB.Dispose()
        _parentWorld = Nothing
        _netconData = Nothing
    End Sub

    Protected Overrides Sub ComputeLayout()
        ' This runs on every Render, so a moved corner realigns the model on the next frame.
        _mesh.AlignToEdge(Model.CornerNodeA.Position.Value, Model.CornerNodeB.Position.Value)
        _mesh.FillCollisionTriangles()
    End Sub

    Protected Overrides Sub UpdateCollisionBounds()
        ' Render calls ComputeLayout just before this, so the bounds are taken from freshly filled
        ' triangles.
        CollisionObject.RecalculateBounds()
    End Sub

    Protected Overrides Sub DrawOverlay()
        ' The selection outline is a thick segment of width 2 from corner A to corner B.
        If HasState(0, Nothing) Then
            BendArrowRenderer.DrawThickSegment(SelectionColour, Model.CornerNodeA.Position.Value, Model.CornerNodeB.Position.Value, 2, NetconData.Camera)
            _cornerNodeA.Render()
            _cornerNodeB.Render()
        End If
    End Sub

    ''' <summary>
    ''' Opaque triangles first, then the transparent ones over them.
    ''' </summary>
    Protected Overrides Sub DrawDisplayList3D()
        _mesh.Render(NetconData.OpenGLView.OpenGLSurface.TextureManager, False, False)
        _mesh.Render(NetconData.OpenGLView.OpenGLSurface.TextureManager, True, False)
    End Sub

    Public Overrides Function GetDragItems(ByVal forceMove As Boolean, ByVal startInput As PickInput, ByVal endInput As PickInput) As List(Of MoveRequest)
        Dim moves As New List(Of MoveRequest)
        ' forceMove moves the model even when it was not clicked itself.
        If HitSelected OrElse forceMove Then
            ' For example, a start at (1,1,0) and an end at (4,5,0) give (3,4,0) for both corners,
            ' so the edge keeps its length and direction.
            Dim offset As Vector3D = endInput.IntersectPoint - startInput.IntersectPoint
            moves.Add(New MoveRequest(Model.CornerNodeA.Position, _cornerNodeA, offset, Grade.Medium))
            moves.Add(New MoveRequest(Model.CornerNodeB.Position, _cornerNodeB, offset, Grade.Medium))
        End If
        Return moves
    End Function

    Public Overrides Sub LogMove(ByVal pickInput As PickInput)
        ' Called once per finished drag, from DiagramElement.OnDrop.
        EventLogHelper.LogEvent(NetconData.DataFile, Localisation.Translator.Translate("Netcon - 3D Model Move"), "", EnumEventType.None)
    End Sub

    Public Overrides Function GetDescription(Optional ByVal element As DiagramElement = Nothing) As String
        ' Only the format text is translated; the model's description is inserted as it stands.
        Return String.Format(Localisation.Translator.Translate("<b>3D Model {0}"), Model.XDataNodeItemModel3D.Description.Value)
    End Function

End Class

''' <summary>
''' Draggable handle at one end of a 3D model's edge.
''' </summary>
Public Class ModelCornerPoint
    Inherits DiagramElement

    ''' <summary>
    ''' Returned as Parent, so HasState on a handle also finds states held by its model.
    ''' </summary>
    Private _parentModel As ModelView
    Private _netconData As NetconDataBase
    ''' <summary>
    ''' Its radius of 3 matches the 3 passed to DrawDiscWithOutline, so the area that can be picked
    ''' matches the drawn disc.
    ''' </summary>
    Private ReadOnly _hitCircle As New BoundingCircle

    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return _parentModel
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconData
        End Get
    End Property

    Public ReadOnly Property Model3DNode As LineCornerNode
        Get
            Return DirectCast(_diagramObject, LineCornerNode)
        End Get
    End Property

    Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal parentIn As ModelView, ByVal cornerIn As LineCornerNode)
        MyBase.New(netconDataIn, cornerIn)
        _parentModel = parentIn
        _netconData = netconDataIn
        CollisionObject.AddShape(_hitCircle)
    End Sub

    Protected Overrides Sub ClearReferences()
        ' The handle owns no child items, so it only drops its references.
        _parentModel = Nothing
        _netconData = Nothing
    End Sub

    Protected Overrides Sub UpdateCollisionBounds()
        ' The centre is reset on each Render, so the circle follows the corner position after a
        ' move.
        _hitCircle.sphereCenter = Model3DNode.Position.Value
        _hitCircle.Radius = 3
        CollisionObject.RecalculateBounds()
    End Sub

    Protected Overrides Sub Draw()
        ' The handle uses fixed red or black, not SelectionColour, so SetSelectionColour has no
        ' effect on it.
        If HitSelected Then
            OpenGL.GL.GLColor3f(1, 0, 0)
        Else
            OpenGL.GL.GLColor3f(0, 0, 0)
        End If
        BendArrowRenderer.DrawDiscWithOutline(Model3DNode.Position.Value, 3, 10)
    End Sub

    Public Overrides Function GetDragItems(ByVal forceMove As Boolean, ByVal startInput As PickInput, ByVal endInput As PickInput) As List(Of MoveRequest)
        Dim moves As New List(Of MoveRequest)
        If HitSelected OrElse forceMove Then
            Dim offset As Vector3D = endInput.IntersectPoint - startInput.IntersectPoint
            ' Only this corner is moved; the model's next ComputeLayout realigns the mesh to the
            ' new edge.
            moves.Add(New MoveRequest(Model3DNode.Position, Me, offset, Grade.Medium))
        End If
        Return moves
    End Function

End Class
End Namespace
