' Draws a draggable disc handle for one corner node of a background overlay, keeps a circular hit
' shape on that node and turns a drag into a move of the node's position. ComputeLayout sizes the
' disc from the distance between the overlay's two corner handles. UpdateCollisionBounds then
' centres the hit circle on the node. GetDragItems reports a move only while the handle is
' hit-selected or the move is forced.
Imports App.Interaction
Imports App.FileLoading
Imports ArrowStyling
Imports App.Utilities
Imports Flythrough
Imports Framework.GenericClasses.Geometry
Imports Framework.DataFileNS.EventLogging
Imports DiagramNodes
Imports AuditTrail


Namespace DiagramRendering
Public Class BackgroundControlPoint
    Inherits DiagramElement

    Private _parentBackground As BackgroundOverlay
    Private _netconData As NetconDataBase
    ''' <summary>
    ''' The only collision shape, registered once in the constructor and re-centred on the corner
    ''' node whenever bounds are recomputed.
    ''' </summary>
    Private _hitCircle As New BoundingCircle
    ''' <summary>
    ''' Drawn radius in world units; ComputeLayout replaces it and never lets it go below 3.
    ''' </summary>
    Private _radius As Double = 3

    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return _parentBackground
        End Get
    End Property

    Public ReadOnly Property Parentbackground As BackgroundOverlay
        Get
            Return _parentBackground
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconData
        End Get
    End Property

    Public ReadOnly Property BackgroundNode As BackgroundCornerNode
        Get
            Return _diagramObject
        End Get
    End Property

    Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal parentIn As BackgroundOverlay, ByVal backgroundNodeIn As BackgroundCornerNode)
        MyBase.New(netconDataIn, backgroundNodeIn)

        _parentBackground = parentIn
        _netconData = netconDataIn

        CollisionObject.AddShape(_hitCircle)

    End Sub

    Protected Overrides Sub ClearReferences()

        _parentBackground = Nothing
        _netconData = Nothing

    End Sub

    Public Overrides Sub LogMove(ByVal pickInput As PickInput)

        EventLogHelper.LogEvent(NetconData.DataFile, Localisation.Translator.Translate("Netcon - Background Control Point Move"), "", EnumEventType.None)

    End Sub

    Protected Overrides Sub UpdateCollisionBounds()

        _hitCircle.Radius = Math.Max(3, _radius)
        _hitCircle.sphereCenter = BackgroundNode.Position.Value
        CollisionObject.RecalculateBounds()

    End Sub

    Public Overrides Function GetDragItems(ByVal forceMove As Boolean, ByVal startInput As PickInput, ByVal endInput As PickInput) As List(Of MoveRequest)
        Dim moves As New List(Of MoveRequest)

        ' One request moves the corner node by the pick delta: start (10,5,0) and end (14,2,0)
        ' give offset (4,-3,0).
        If HitSelected Or forceMove Then

            Dim offset As Vector3D = endInput.IntersectPoint - startInput.IntersectPoint
            moves.Add(New MoveRequest(BackgroundNode.Position, Me, offset, Grade.Medium))

        End If

        Return moves
    End Function

    Protected Overrides Sub ComputeLayout()
        ' The handle scales with the overlay: corners 1000 apart give radius 10, while corners 200
        ' apart give 2, which is clamped up to 3.
        Dim cornerDistance As Double = (Parentbackground.CornerNodeA.BackgroundNode.Position.Value - Parentbackground.CornerNodeB.BackgroundNode.Position.Value).Length()
        _radius = Math.Max(3, cornerDistance / 100)
    End Sub

    Protected Overrides Sub Draw()

        If HitSelected Then
            OpenGL.GL.GLColor3f(1, 0, 0)
        Else
            OpenGL.GL.GLColor3f(0, 0, 0)
        End If

        BendArrowRenderer.DrawDiscWithOutline(BackgroundNode.Position.Value, _radius, 10)

    End Sub


    Protected Overrides Sub Update()
    End Sub

End Class
End Namespace
