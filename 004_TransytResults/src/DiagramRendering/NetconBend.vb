' Models the pieces of a bent diagram line: corner bends with a circular hit area, and straight
' segments between them with a quad hit area. Each piece keeps its owning BendingLine and hands
' almost all work to it. Drawing, overlay rendering, collision-shape sizing, drag, mouse-up and
' double-click handling each become a Raise or Query call on that line, with the piece passed as
' the first argument. The constructors do not link bends and segments to each other; SetSegments,
' SetStartBend and SetEndBend must be called before ComputeCornerPoint can run. Clearing
' references disposes whatever neighbours are linked at that moment.
Imports App.Interaction
Imports DiagramNodes
Imports ArrowStyling
Imports Framework.GenericClasses.Geometry

Namespace DiagramRendering

    ''' <summary>
    ''' A corner of a BendingLine. It wraps the BendLineBend handed to the base constructor and
    ''' records the segments on either side of it.
    ''' </summary>
    Public Class NetconBend
        Inherits DiagramElement

        Private _parentLine As BendingLine
        Private _netconData As NetconDataBase = Nothing
        Private _startSegment As NetconLineSegment = Nothing
        Private _endSegment As NetconLineSegment = Nothing
        ''' <summary>
        ''' The constructor registers this circle with the collision object once. The parent line
        ''' fills it in during UpdateCollisionBounds, and SetOffset changes only its radius.
        ''' </summary>
        Private _boundingCircle As New BoundingCircle

        ''' <summary>
        ''' This only stores the radius and does not call RecalculateBounds, so the collision bounds
        ''' reflect the new value only after UpdateCollisionBounds runs.
        ''' </summary>
        Public Sub SetOffset(ByVal offset As Double)
            Me._boundingCircle.Radius = offset
        End Sub

        Public Overrides ReadOnly Property Parent As DiagramElement
            Get
                Return Me._parentLine
            End Get
        End Property

        Public ReadOnly Property ParentLine As BendingLine
            Get
                Return Me._parentLine
            End Get
        End Property

        Protected Overrides ReadOnly Property NetconData As NetconDataBase
            Get
                Return Me._netconData
            End Get
        End Property

        ''' <summary>
        ''' Returns the object passed to the base constructor as bendIn.
        ''' </summary>
        Public ReadOnly Property Bend As BendLineBend
            Get
                Return Me._diagramObject
            End Get
        End Property

        Public ReadOnly Property StartSegment As NetconLineSegment
            Get
                Return Me._startSegment
            End Get
        End Property

        Public ReadOnly Property EndSegment As NetconLineSegment
            Get
                Return Me._endSegment
            End Get
        End Property

        ''' <summary>
        ''' Both links are replaced together, and the previous segments are not disposed here.
        ''' ClearReferences later disposes only the segments linked at that time.
        ''' </summary>
        Public Sub SetSegments(ByVal startSegmentIn As NetconLineSegment, ByVal endSegmentIn As NetconLineSegment)
            Me._startSegment = startSegmentIn
            Me._endSegment = endSegmentIn
        End Sub

        Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal parentIn As BendingLine, bendIn As BendLineBend)
            MyBase.New(netconDataIn, bendIn)
            Me._parentLine = parentIn
            ' Kept locally because the overridden NetconData property reads this field rather than
            ' the base class.
            Me._netconData = netconDataIn

            Me.CollisionObject.AddShape(Me._boundingCircle)
        End Sub

        ''' <summary>
        ''' Linked segments are disposed, not just dropped. A NetconLineSegment likewise disposes
        ''' its bends, so tearing down one piece also tears down its neighbours.
        ''' </summary>
        Protected Overrides Sub ClearReferences()
            Me._parentLine = Nothing
            Me._netconData = Nothing
            If Me._startSegment IsNot Nothing Then
                Me._startSegment.Dispose()
            End If
            Me._startSegment = Nothing

            If Me._endSegment IsNot Nothing Then
                Me._endSegment.Dispose()
            End If
            Me._endSegment = Nothing
        End Sub

        Protected Overrides Sub Draw()
            Me.ParentLine.RaiseBendRender2D(Me)
        End Sub

        ''' <summary>
        ''' MoveStart and MoveEnd only raise the parent line's 2D and 3D overlay render events;
        ''' neither moves anything itself.
        ''' </summary>
        Public Sub MoveStart()
            Me.ParentLine.RaiseBendRenderOverlay2D(Me)
        End Sub

        Public Sub MoveEnd()
            Me.ParentLine.RaiseBendRenderOverlay3D(Me)
        End Sub

        ''' <summary>
        ''' Update raises the 3D render event, while Draw raises the 2D one.
        ''' </summary>
        Protected Overrides Sub Update()
            Me.ParentLine.RaiseBendRender3D(Me)
        End Sub

        ''' <summary>
        ''' The parent line must size the circle first. RecalculateBounds then rebuilds the
        ''' collision bounds from the updated shape, so the order matters.
        ''' </summary>
        Protected Overrides Sub UpdateCollisionBounds()
            Me.ParentLine.RaiseBendRecalculateCollisionModel(Me, Me._boundingCircle)
            Me.CollisionObject.RecalculateBounds()
        End Sub

        ''' <summary>
        ''' Intentionally empty; placement is driven through the parent line's events.
        ''' </summary>
        Protected Overrides Sub ComputeLayout()
        End Sub

        Public Overrides Sub OnBeginChange(ByVal localArea As PickInput)
            Me.ParentLine.RaiseBendOnMouseDragStart(Me, localArea)
        End Sub

        Public Overrides Sub OnEndChange(ByVal localArea As PickInput)
            Me.ParentLine.RaiseBendOnMouseDragEnd(Me, localArea)
        End Sub

        Public Overrides Sub OnMouseUp(ByVal bottomLeft As PickInput, ByVal topRight As PickInput)
            Me.ParentLine.RaiseBendOnMouseUpInternal(Me, bottomLeft, topRight)
        End Sub

        ''' <summary>
        ''' Base handling runs before the parent line is notified.
        ''' </summary>
        Public Overrides Sub OnDoubleClick(endLines As PickInput, beginLines As PickInput)
            MyBase.OnDoubleClick(endLines, beginLines)
            Me.ParentLine.RaiseBendOnMouseDoubleClickInternal(Me, endLines, beginLines)
        End Sub

        ''' <summary>
        ''' invalidateArea is not passed on; the parent line alone decides which items move with
        ''' this bend.
        ''' </summary>
        Public Overrides Function GetDragItems(ByVal invalidateArea As Boolean, bottomLeft As PickInput, topRight As PickInput) As List(Of MoveRequest)
            Return Me.ParentLine.QueryBendItemsMoving(Me, bottomLeft, topRight)
        End Function

        ''' <summary>
        ''' Asks the line's own parent for the text and passes this bend, whereas a segment passes
        ''' Nothing.
        ''' </summary>
        Public Overrides Function GetDescription(Optional ByVal par As DiagramElement = Nothing) As String
            Return Me.Parent.Parent.GetDescription(Me)
        End Function
    End Class

    ''' <summary>
    ''' A straight piece of a BendingLine between a start bend and an end bend. Its geometry comes
    ''' from the wrapped Segment, and a quad serves as its hit area.
    ''' </summary>
    Public Class NetconLineSegment
        Inherits DiagramElement

        Private _parentLine As BendingLine
        Private _netconData As NetconDataBase = Nothing
        Private _boundingQuad As New BoundingQuad
        Private _startBend As NetconBend = Nothing
        Private _endBend As NetconBend = Nothing

        Public Overrides ReadOnly Property Parent As DiagramElement
            Get
                Return Me._parentLine
            End Get
        End Property

        Public ReadOnly Property ParentLine As BendingLine
            Get
                Return Me._parentLine
            End Get
        End Property

        Protected Overrides ReadOnly Property NetconData As NetconDataBase
            Get
                Return Me._netconData
            End Get
        End Property

        Public ReadOnly Property LineSegment As Segment
            Get
                Return Me._diagramObject
            End Get
        End Property

        Public ReadOnly Property StartBend As NetconBend
            Get
                Return Me._startBend
            End Get
        End Property

        Public ReadOnly Property EndBend As NetconBend
            Get
                Return Me._endBend
            End Get
        End Property

        Public Sub SetStartBend(ByVal bendIn As NetconBend)
            Me._startBend = bendIn
        End Sub

        Public Sub SetEndBend(ByVal bendIn As NetconBend)
            Me._endBend = bendIn
        End Sub

        Public ReadOnly Property VertexStart As Vector3D
            Get
                Return Me.LineSegment.VertexStart
            End Get
        End Property

        Public ReadOnly Property VertexEnd As Vector3D
            Get
                Return Me.LineSegment.VertexEnd
            End Get
        End Property

        Public ReadOnly Property VectorDirection As Vector3D
            Get
                Return Me.LineSegment.VectorDirection
            End Get
        End Property

        Public ReadOnly Property VectorPerpendicular As Vector3D
            Get
                Return Me.LineSegment.VectorPerpendicular
            End Get
        End Property

        ''' <summary>
        ''' The angle is measured against the Y axis. When the camera faces the segment direction, a
        ''' half turn (π) is added so the label is rotated to the other side.
        ''' </summary>
        Public ReadOnly Property TextAngle As Double
            Get
                If Me.NetconData.Camera.IsFacing(Me.VectorDirection) Then
                    Return Me.VectorDirection.SignedAngleX(New Vector3D(0, 1, 0)) + Math.PI
                End If
                Return Me.VectorDirection.SignedAngleX(New Vector3D(0, 1, 0))
            End Get
        End Property

        ''' <summary>
        ''' Uses the same IsFacing test as TextAngle and returns -1 exactly when that angle gets the
        ''' extra π, so the two values stay consistent.
        ''' </summary>
        Public ReadOnly Property TextFlip As Integer
            Get
                If Me.NetconData.Camera.IsFacing(Me.VectorDirection) Then
                    Return -1
                End If
                Return 1
            End Get
        End Property

        Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal parentIn As BendingLine, ByVal segmentIn As Segment)
            MyBase.New(netconDataIn, segmentIn)

            Me._parentLine = parentIn
            Me._netconData = netconDataIn

            Me.CollisionObject.AddShape(Me._boundingQuad)
        End Sub

        ''' <summary>
        ''' Mirrors the bend's cleanup: linked bends are disposed, then the fields are cleared.
        ''' </summary>
        Protected Overrides Sub ClearReferences()
            Me._parentLine = Nothing
            Me._netconData = Nothing

            If Me._startBend IsNot Nothing Then
                Me._startBend.Dispose()
            End If
            Me._startBend = Nothing

            If Me._endBend IsNot Nothing Then
                Me._endBend.Dispose()
            End If
            Me._endBend = Nothing
        End Sub

        Protected Overrides Sub Draw()
            Me.ParentLine.RaiseSegmentRender2D(Me)
        End Sub

        Protected Overrides Sub Update()
            Me.ParentLine.RaiseSegmentRender3D(Me)
        End Sub

        Public Sub MoveStart()
            Me.ParentLine.RaiseSegmentRenderOverlay2D(Me)
        End Sub

        Public Sub MoveEnd()
            Me.ParentLine.RaiseSegmentRenderOverlay3D(Me)
        End Sub

        ''' <summary>
        ''' The parent line shapes the quad before the bounds are recalculated, the same order as in
        ''' NetconBend.
        ''' </summary>
        Protected Overrides Sub UpdateCollisionBounds()
            Me.ParentLine.RaiseSegmentRecalculateCollisionModel(Me, Me._boundingQuad)
            Me.CollisionObject.RecalculateBounds()
        End Sub

        Protected Overrides Sub ComputeLayout()
        End Sub

        Public Overrides Sub OnBeginChange(ByVal localArea As PickInput)
            Me.ParentLine.RaiseSegmentOnMouseDragStart(Me, localArea)
        End Sub

        Public Overrides Sub OnEndChange(ByVal localArea As PickInput)
            Me.ParentLine.RaiseSegmentOnMouseDragEnd(Me, localArea)
        End Sub

        Public Overrides Sub OnDoubleClick(ByVal endLines As PickInput, ByVal beginLines As PickInput)
            MyBase.OnDoubleClick(endLines, beginLines)
            Me.ParentLine.RaiseSegmentOnMouseDoubleClickInternal(Me, endLines, beginLines)
        End Sub

        Public Overrides Sub OnMouseUp(ByVal bottomLeft As PickInput, ByVal topRight As PickInput)
            Me.ParentLine.RaiseSegmentOnMouseUpInternal(Me, bottomLeft, topRight)
        End Sub

        Public Overrides Function GetDragItems(ByVal invalidateArea As Boolean, ByVal bottomLeft As PickInput, ByVal topRight As PickInput) As List(Of MoveRequest)
            Return Me.ParentLine.QuerySegmentItemsMoving(Me, bottomLeft, topRight)
        End Function

        ''' <summary>
        ''' Thin pass-through to the Segment; the meaning of offset depends on mode.
        ''' </summary>
        Public Function GetPointAtOffset(ByVal offset As Double, ByVal mode As PositionMode) As LineFrame
            Return Me.LineSegment.GetPositionAt(offset, mode)
        End Function

        ''' <summary>
        ''' Same as GetPointAtOffset, but also shifts the result sideways by sideOffset.
        ''' </summary>
        Public Function GetOffsetPoint(ByVal offset As Double, ByVal mode As PositionMode, ByVal sideOffset As Double) As LineFrame
            Return Me.LineSegment.GetOffsetPosition(offset, mode, sideOffset)
        End Function

        ''' <summary>
        ''' Passes Nothing, so the grandparent describes the line as a whole rather than this
        ''' segment.
        ''' </summary>
        Public Overrides Function GetDescription(Optional ByVal par As DiagramElement = Nothing) As String
            Return Me.Parent.Parent.GetDescription(Nothing)
        End Function

        ''' <summary>
        ''' Finds the corner of a path offset by pixelOffset near this segment's end bend. t is the
        ''' tangent of half the signed angle between this segment's start-to-end vector and
        ''' beginBendIn's end-to-start vector. The point is then moved back along VectorDirection by
        ''' pixelOffset/t and sideways along VectorPerpendicular by pixelOffset. Example: with an
        ''' angle of π/2, t = tan(π/4) = 1, so for pixelOffset 5 the point is 5 direction units back
        ''' and 5 perpendicular units across. Both segments need both bends set.
        ''' </summary>
        Public Function ComputeCornerPoint(beginBendIn As NetconLineSegment, ByVal pixelOffset As Double) As Vector3D
            Dim t As Double = Math.Tan((Me.EndBend.Bend.Position.Value - Me.StartBend.Bend.Position.Value).SignedAngle(beginBendIn.StartBend.Bend.Position.Value - beginBendIn.EndBend.Bend.Position.Value) / 2)
            ' π/2 is used here directly as the tangent value, not as an angle. The back-off
            ' therefore becomes pixelOffset/(π/2), about 0.64 × pixelOffset.
            If Double.IsNaN(t) Then
                t = Math.PI / 2
            End If

            Return Me.EndBend.Bend.Position.Value - Me.VectorDirection * (pixelOffset / t) + Me.VectorPerpendicular * pixelOffset
        End Function
    End Class

End Namespace
