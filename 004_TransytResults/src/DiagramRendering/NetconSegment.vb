' Segment views read their geometry from an OffsetLineSegment model, and their bend views are
' linked in after construction. Drawing, overlays, collision sizing, drag start and end, mouse-up
' and drag items all go through the parent BendingLineView, so whoever handles the line's events
' decides how the segment looks and moves. ComputeLayout keeps TextAngle and TextFlip in step with
' the camera. GetOffsetVertex finds where two offset lines meet at a bend.
Option Strict On
Option Explicit On
Imports Framework.GenericClasses.Geometry
Namespace DiagramRendering
''' <summary>
''' View of one OffsetLineSegment inside a BendingLineView. It passes callbacks to the parent line as raised
''' events, and it keeps the text angle and flip used to draw labels along it.
''' </summary>
Public Class NetconSegment
    Inherits DiagramElement
    'variables **** parents
    Private _parentLine As BendingLineView
    'variables **** others
    Public Overrides ReadOnly Property Parent() As DiagramElement
        Get
            Return Me._parentLine
        End Get
    End Property
    Public ReadOnly Property ParentLine() As BendingLineView
        Get
            Return Me._parentLine
        End Get
    End Property
    Protected Overrides ReadOnly Property NetconData() As NetconDataBase
        Get
            Return Me._netconData
        End Get
    End Property
    Private _netconData As NetconDataBase
    Public ReadOnly Property LineSegment() As DiagramNodes.OffsetLineSegment
        Get
            Return CType(Me._diagramObject, DiagramNodes.OffsetLineSegment)
        End Get
    End Property
    'variables *** collision object
    Private _collisionQuad As ArrowStyling.BoundingQuad
    'variables **** others 2
    Public ReadOnly Property StartBend() As OffsetLineBendView
        Get
            Return Me._startBend
        End Get
    End Property
    Private _startBend As OffsetLineBendView
    Public ReadOnly Property EndBend() As OffsetLineBendView
        Get
            Return Me._endBend
        End Get
    End Property
    Private _endBend As OffsetLineBendView
    'variables **** display lists
    Public TextAngle As Double
    Public TextFlip As Integer
    'methods **** collision object
    Public Sub SetStartBend(ByVal bend As OffsetLineBendView)
        Me._startBend = bend
    End Sub
    Public Sub SetEndBend(ByVal bend As OffsetLineBendView)
        Me._endBend = bend
    End Sub
    'methods **** constructors
    Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal parentIn As BendingLineView, ByVal segmentIn As DiagramNodes.OffsetLineSegment)
        MyBase.New(netconDataIn, segmentIn)

        Me._parentLine = parentIn
        Me._netconData = netconDataIn
        _collisionQuad = New ArrowStyling.BoundingQuad
        ' The quad's corners are not set here; they are filled by the handler of
        ' RaiseSegmentRecalculateCollisionModel.
        Me.CollisionObject.AddShape(_collisionQuad)
        Me._startBend = Nothing
        Me._endBend = Nothing
        ' These defaults, no rotation and a flip of 1, apply until ComputeLayout runs.
        Me.TextAngle = 0
        Me.TextFlip = 1

    End Sub
    'methods *** necessary
    Public ReadOnly Property VertexStart() As Vector3D
        Get
            ' Taken from the model's bends rather than the StartBend view, so it works before
            ' SetStartBend is called.
            Return Me.LineSegment.StartBend.Position
        End Get
    End Property
    Public ReadOnly Property VertexEnd() As Vector3D
        Get
            Return Me.LineSegment.EndBend.Position
        End Get
    End Property
    Public ReadOnly Property VectorDirection() As Vector3D
        Get
            Return Me.LineSegment.VectorDirection
        End Get
    End Property
    Public ReadOnly Property VectorPerpendicular() As Vector3D
        Get
            Return Me.LineSegment.VectorPerpendicular
        End Get
    End Property
    'methods **** destructor
    Protected Overrides Sub ClearReferences()
        Me._parentLine = Nothing
        Me._netconData = Nothing

        ' Disposing a segment also disposes both bend views linked to it.
        If Me._startBend Is Nothing = False Then Me._startBend.Dispose()
        Me._startBend = Nothing
        If Me._endBend Is Nothing = False Then Me._endBend.Dispose()
        Me._endBend = Nothing
    End Sub
    'methods **** diagram object
    Protected Overrides Sub Draw()
        Me.ParentLine.RaiseSegmentRender2D(Me)
    End Sub
    Public Sub Arm()
        Me.ParentLine.RaiseSegmentRenderOverlay2D(Me)
    End Sub
    Public Sub Disarm()
        Me.ParentLine.RaiseSegmentRenderOverlay3D(Me)
    End Sub
    Protected Overrides Sub Update()
        Me.ParentLine.RaiseSegmentRender3D(Me)
    End Sub
    'methods **** collision model
    Protected Overrides Sub UpdateCollisionBounds()
        ' The event is raised first so its handler fills the quad; bounds are then recalculated
        ' from those corners.
        Me.ParentLine.RaiseSegmentRecalculateCollisionModel(Me, Me._collisionQuad)
        Me.CollisionObject.RecalculateBounds()
    End Sub
    Protected Overrides Sub ComputeLayout()
        ' The angle is measured from +Y. When the camera's IsFacing reports the direction, the
        ' label turns by π and TextFlip becomes -1. For example, 0.5 rad becomes about 3.64 rad.
        Me.TextAngle = Me.VectorDirection.SignedAngleX(New Vector3D(0, 1, 0))
        If Me.NetconData.Camera.IsFacing(Me.VectorDirection) = True Then
            Me.TextFlip = -1
            Me.TextAngle += 3.141592653589793
        Else
            Me.TextFlip = 1
        End If
    End Sub


    'methods *** mouse
    Public Overrides Sub OnBeginChange(ByVal pickInput As ArrowStyling.PickInput)

        Me.ParentLine.RaiseSegmentOnMouseDragStart(Me, pickInput)
    End Sub
    Public Overrides Sub OnEndChange(ByVal pickInput As ArrowStyling.PickInput)

        Me.ParentLine.RaiseSegmentOnMouseDragEnd(Me, pickInput)
    End Sub
    Public Overrides Sub OnMouseUp(ByVal pickStart As ArrowStyling.PickInput, ByVal pickEnd As ArrowStyling.PickInput)

        Me.ParentLine.RaiseSegmentOnMouseUpInternal(Me, pickStart, pickEnd)
    End Sub
    Public Overrides Function GetDragItems(ByVal includeAll As Boolean, ByVal pickStart As ArrowStyling.PickInput, ByVal pickEnd As ArrowStyling.PickInput) As System.Collections.Generic.List(Of App.Interaction.MoveRequest)

        ' Move requests come from the parent line's handler, and includeAll is not used here.
        Return Me.ParentLine.GetSegmentItemsMoving(Me, pickStart, pickEnd)
    End Function
    Public Function PointAt(ByVal distance As Double, ByVal mode As DiagramNodes.PositionMode) As DiagramNodes.LineFrame
        Return Me.LineSegment.GetPointAt(distance, mode)
    End Function

    Public Function PointAtOffset(ByVal distance As Double, ByVal mode As DiagramNodes.PositionMode, ByVal offset As Double) As DiagramNodes.LineFrame
        Return Me.LineSegment.GetOffsetPointAt(distance, mode, offset)
    End Function
    'methods **** get data
    Public Overrides Function GetDescription(Optional ByVal element As DiagramElement = Nothing) As String
        ' The description comes from the parent line's own parent.
        Return Me.Parent.Parent.GetDescription()
    End Function

    Public Function GetOffsetVertex(ByVal otherSegment As NetconSegment, ByVal offset As Double) As Vector3D
        ' Steps back from the end bend along this segment by offset divided by the tangent of half
        ' the signed angle to the other segment, then moves offset along the perpendicular. At a
        ' right angle tan(π/4) is 1, so an offset of 2 gives 2 back and 2 across. Both segments
        ' need their bend views set. Collinear segments make the tangent 0 and the step infinite.
        Dim AMP As Vector3D = Me.EndBend.Bend.Position - Me.VectorDirection * (offset / Math.Tan((Me.EndBend.Bend.Position - Me.StartBend.Bend.Position).SignedAngle(otherSegment.StartBend.Bend.Position - otherSegment.EndBend.Bend.Position) / 2))
        Return AMP + Me.VectorPerpendicular * offset
    End Function
End Class
End Namespace
