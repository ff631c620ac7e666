' Bend views wrap an OffsetLineBend model and own one BoundingCircle pick shape, and SetSegments
' links them to the segment views on each side. The parent line's event handlers set the circle's
' centre and radius and decide how the bend is drawn and dragged. ComputeLayout derives nothing,
' and descriptions come from two levels up the parent chain.
Option Strict On
Option Explicit On
Namespace DiagramRendering
''' <summary>
''' View of one OffsetLineBend inside a BendingLineView. Render, collision and mouse callbacks are passed to
''' the parent line as raised events, so the line's owner does the work.
''' </summary>
Public Class OffsetLineBendView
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
    Public ReadOnly Property Bend() As DiagramNodes.OffsetLineBend
        Get
            Return CType(Me._diagramObject, DiagramNodes.OffsetLineBend)
        End Get
    End Property
    'variables **** others 2
    Public ReadOnly Property StartSegment() As NetconSegment
        Get
            Return Me._startSegment
        End Get
    End Property
    Private _startSegment As NetconSegment
    Public ReadOnly Property EndSegment() As NetconSegment
        Get
            Return Me._endSegment
        End Get
    End Property
    Private _endSegment As NetconSegment
    'variables **** collision object
    Private _collisionCircle As ArrowStyling.BoundingCircle
    'methods **** collision object
    ''' <summary>
    ''' sets the segments to connect the bend.
    ''' </summary>
    ''' <param name="startSegment">start segment</param>
    ''' <param name="endSegment">end segment</param>
    Public Sub SetSegments(ByVal startSegment As NetconSegment, ByVal endSegment As NetconSegment)
        ' Either argument may be Nothing; ClearReferences checks each one before disposing it.
        Me._startSegment = startSegment
        Me._endSegment = endSegment
    End Sub
    'methods **** constructors
    Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal parentIn As BendingLineView, ByVal bendIn As DiagramNodes.OffsetLineBend)
        MyBase.New(netconDataIn, bendIn)

        Me._parentLine = parentIn
        Me._netconData = netconDataIn
        Me._collisionCircle = New ArrowStyling.BoundingCircle()
        ' The circle's centre and radius are left to the handler of
        ' RaiseBendRecalculateCollisionModel.
        Me.CollisionObject.AddShape(Me._collisionCircle)
    End Sub
    'methods **** destructor
    Protected Overrides Sub ClearReferences()
        Me._parentLine = Nothing
        Me._netconData = Nothing

        ' Disposing a bend also disposes the segment views it links to.
        If Me._startSegment Is Nothing = False Then Me._startSegment.Dispose()
        Me._startSegment = Nothing
        If Me._endSegment Is Nothing = False Then Me._endSegment.Dispose()
        Me._endSegment = Nothing
    End Sub
    'methods **** diagram object
    Protected Overrides Sub Draw()
        Me.ParentLine.RaiseBendRender2D(Me)
    End Sub
    Public Sub Arm()
        Me.ParentLine.RaiseBendRenderOverlay2D(Me)
    End Sub
    Public Sub Disarm()
        Me.ParentLine.RaiseBendRenderOverlay3D(Me)
    End Sub
    'methods **** collision model
    Protected Overrides Sub UpdateCollisionBounds()
        ' Raised before RecalculateBounds so that the handler has already set the centre and
        ' radius.
        Me.ParentLine.RaiseBendRecalculateCollisionModel(Me, Me._collisionCircle)
        Me.CollisionObject.RecalculateBounds()
    End Sub
    ''' <summary>
    ''' No layout is derived for a bend.
    ''' </summary>
    Protected Overrides Sub ComputeLayout()

    End Sub
    'methods *** mouse
    Public Overrides Sub OnBeginChange(ByVal pickInput As ArrowStyling.PickInput)

        Me.ParentLine.RaiseBendOnMouseDragStart(Me, pickInput)
    End Sub
    Public Overrides Sub OnEndChange(ByVal pickInput As ArrowStyling.PickInput)

        Me.ParentLine.RaiseBendOnMouseDragEnd(Me, pickInput)
    End Sub
    Public Overrides Sub OnMouseUp(ByVal pickStart As ArrowStyling.PickInput, ByVal pickEnd As ArrowStyling.PickInput)

        Me.ParentLine.RaiseBendOnMouseUpInternal(Me, pickStart, pickEnd)
    End Sub
    'methods **** get data
    Public Overrides Function GetDescription(Optional ByVal element As DiagramElement = Nothing) As String

        ' Parent is the line view, so this asks the line's own parent for its description.
        Return Me.Parent.Parent.GetDescription()
    End Function
End Class
End Namespace
