' Defines the parts of a diagram line: a bend node wrapping a model bend and its snapped
' PositionVector, a segment node joining two bends, and LineFrame, an immutable
' position/direction/perpendicular result. BendLine sets each bend's PositionAlongLine and
' GraphicalLength. Segment divides these to get its start and end fractions of the whole line, and
' interpolates within them. Segment caches its end vertices and direction vectors in OnPreRaise,
' so positions read from a segment reflect bend positions as of its last raise. A rebuild of
' either a bend or a segment is forwarded to the node that owns the line.
Imports Framework.GenericClasses.Geometry
Imports BendContracts
Imports Core
Imports Positioning

Namespace DiagramNodes
Public Class BendLineBend
    Inherits DiagramNode
    '-- Private Members ---------------------------------------------------------------------
    Private _diagramData As DiagramContext
    Private _parentLine As BendLine
    Private _bend As IIndexedBend
    ''' <summary>
    ''' Snapped position wrapper. BendLine reads its Value for geometry, and RefreshPosition commits
    ''' it.
    ''' </summary>
    Private _position As PositionVector
    ''' <summary>
    ''' Distance from the first bend along the chain. BendLine.UpdateGraphicalLength writes it, and
    ''' Segment reads it to derive fractions.
    ''' </summary>
    Private _positionAlongLine As Double = 0
    Private _startSegment As Segment = Nothing
    Private _endSegment As Segment = Nothing
    '-- Public Interface - Properties ---------------------------------------------------------
    Public Overrides ReadOnly Property DiagramData As DiagramContext
        Get
            Return _diagramData
        End Get
    End Property
    Public Overrides ReadOnly Property Parent As DiagramNode
        Get
            Return _parentLine
        End Get
    End Property
    Public ReadOnly Property ParentLine As BendLine
        Get
            Return _parentLine
        End Get
    End Property
    Public Overrides ReadOnly Property XDataNodeItem As IModelObject
        Get
            Return _bend
        End Get
    End Property
    Public ReadOnly Property XDataNodeItemBend As IIndexedBend
        Get
            Return _bend
        End Get
    End Property
    Public ReadOnly Property Position As PositionVector
        Get
            Return _position
        End Get
    End Property
    ''' <summary>
    ''' The position as measured from Start of the line (Linear)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PositionAlongLine As Double
        Get
            Return _positionAlongLine
        End Get
        Set(value As Double)
            _positionAlongLine = value
        End Set
    End Property
    Public ReadOnly Property StartSegment As Segment
        Get
            Return _startSegment
        End Get
    End Property
    Public ReadOnly Property EndSegment As Segment
        Get
            Return _endSegment
        End Get
    End Property
    Public Sub New _
                  ( _
                    ByVal diagramDataIn As DiagramContext _
                  , ByVal parentIn As BendLine _
                  , ByVal xbendIn As IIndexedBend _
                  , ByVal snapper As GridSettings _
                  )
        ' Wraps the model bend's Position in a PositionVector using the given grid settings, then
        ' chains to the main constructor.
        Me.New(diagramDataIn, parentIn, New PositionVector(xbendIn.Position, snapper), xbendIn, snapper)

    End Sub
    Public Sub SetStartSegment(segment As Segment)
        _startSegment = segment
    End Sub
    Public Sub SetEndSegment(segment As Segment)
        _endSegment = segment
    End Sub

    '-- Constructors and Destructors ----------------------------------------------------------
    Public Sub New _
                  ( _
                    ByVal diagramDataIn As DiagramContext _
                  , ByVal parentIn As BendLine _
                  , ByVal xVector As PositionVector _
                  , ByVal xbendIn As IIndexedBend _
                  , ByVal snapper As GridSettings _
                  )
        MyBase.New()
        _diagramData = diagramDataIn
        _parentLine = parentIn
        _bend = xbendIn
        _position = xVector
    End Sub

    Protected Overrides Sub OnDisposing()
        Me._diagramData = Nothing
        Me._parentLine = Nothing
        Me._bend = Nothing
        Me._position = Nothing
        ' Disposing a bend also disposes both of its segments, which in turn dispose their bends,
        ' so disposal can spread through the whole line.
        If Me._endSegment IsNot Nothing Then Me._endSegment.Dispose()
        Me._endSegment = Nothing
        If Me._startSegment IsNot Nothing Then Me._startSegment.Dispose()
        Me._startSegment = Nothing
    End Sub
    '-- Public Interface - Methods ------------------------------------------------------------
    Protected Overrides Sub OnRebuilt()
        ' Forwards the rebuild two levels up, to the node that owns the parent line, rather than
        ' to the line itself.
        ParentLine.Parent.Rebuild()
    End Sub
    Protected Overrides Sub OnRecalculated()
    End Sub
    Protected Overrides Sub OnPreRaise()
    End Sub

    Public Sub RefreshPosition()
        ' Commits without snap rounding, so the stored position keeps its exact value rather than
        ' a grid-rounded one.
        Me.Position.CommitWithoutSnapRounding()
    End Sub

End Class
Public Class Segment
    Inherits DiagramNode
    '-- Private Members ---------------------------------------------------------------------
    Private _diagramData As DiagramContext
    Private _parentLine As BendLine
    Private _startBend As BendLineBend
    Private _endBend As BendLineBend
    ''' <summary>
    ''' Cached copies of the end bend positions and derived vectors. They are refreshed only in
    ''' OnPreRaise and read by GetPositionAt.
    ''' </summary>
    Private _vertexStart As Vector3D
    Private _vertexEnd As Vector3D
    Private _vectorDirection As Vector3D
    Private _vectorPerpendicular As Vector3D
    '-- Public Interface - Properties ---------------------------------------------------------
    Public Overrides ReadOnly Property DiagramData() As DiagramContext
        Get
            Return _diagramData
        End Get
    End Property
    Public Overrides ReadOnly Property Parent() As DiagramNode
        Get
            Return _parentLine
        End Get
    End Property
    Public ReadOnly Property ParentLine() As BendLine
        Get
            Return _parentLine
        End Get
    End Property
    Public Overrides ReadOnly Property XDataNodeItem() As IModelObject
        Get
            ' A segment has no model object of its own, so callers must not ask for one.
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property StartBend() As BendLineBend
        Get
            Return _startBend
        End Get
    End Property
    Public ReadOnly Property EndBend() As BendLineBend
        Get
            Return _endBend
        End Get
    End Property

    Public Sub SetStartBend(bend As BendLineBend)
        _startBend = bend
    End Sub
    Public Sub SetEndBend(bend As BendLineBend)
        _endBend = bend
    End Sub

    Public ReadOnly Property VertexStart() As Vector3D
        Get
            Return _vertexStart
        End Get
    End Property
    Public ReadOnly Property VertexEnd() As Vector3D
        Get
            Return _vertexEnd
        End Get
    End Property
    Public ReadOnly Property VectorDirection() As Vector3D
        Get
            Return _vectorDirection
        End Get
    End Property
    Public ReadOnly Property VectorPerpendicular() As Vector3D
        Get
            Return _vectorPerpendicular
        End Get
    End Property
    '-- Constructors and Destructors ----------------------------------------------------------
    Public Sub New(ByVal diagramDataIn As DiagramContext, ByVal parentIn As BendLine)
        MyBase.New()
        _diagramData = diagramDataIn
        _parentLine = parentIn
    End Sub

    Protected Overrides Sub OnDisposing()
        Me._diagramData = Nothing
        Me._parentLine = Nothing
        If Me._startBend IsNot Nothing Then Me._startBend.Dispose()
        Me._startBend = Nothing
        If Me._endBend IsNot Nothing Then Me._endBend.Dispose()
        Me._endBend = Nothing
    End Sub
    '-- Public Interface - Methods ------------------------------------------------------------
    Protected Overrides Sub OnRebuilt()
        ' Like a bend, a segment asks the node that owns its line to rebuild.
        ParentLine.Parent.Rebuild()
    End Sub
    Protected Overrides Sub OnRecalculated()
    End Sub
    Protected Overrides Sub OnPreRaise()
        Me._vertexEnd = Me.EndBend.Position.Value
        Me._vertexStart = Me.StartBend.Position.Value
        ' Direction runs from start vertex to end vertex. The cross product with +Z turns (dx, dy,
        ' 0) into (dy, −dx, 0), so direction (1,0,0) gives perpendicular (0,−1,0).
        Me._vectorDirection = (VertexEnd - VertexStart).Normalized()
        Me._vectorPerpendicular = (VertexEnd - VertexStart).Cross(New Vector3D(0, 0, 1)).Normalized()
        ' For two bends at the same point, fixed unit vectors are used instead. Their
        ' perpendicular, (0,1,0), points the opposite way from what the cross product would give
        ' for direction (1,0,0).
        If _vectorDirection.Length() = 0 Then
            _vectorDirection = New Vector3D(1, 0, 0)
            _vectorPerpendicular = New Vector3D(0, 1, 0)
        End If
    End Sub
    Public Function OverlapsRange(ByVal start As Double, _
                          ByVal [end] As Double) As Boolean

        ' Arguments are whole-line fractions, and the test is a closed-interval overlap. For a
        ' segment spanning 3/7 to 1, the range 0.2 to 0.5 overlaps and 0.2 to 0.4 does not.
        Dim SegmentStart As Double = StartBend.PositionAlongLine / ParentLine.GraphicalLength
        Dim SegmentEnd As Double = EndBend.PositionAlongLine / ParentLine.GraphicalLength

        If [start] <= SegmentEnd And [end] >= SegmentStart Then
            Return True
        Else
            Return False
        End If

    End Function


    Public Function IsNearRange(ByVal start As Double, _
                          ByVal [end] As Double) As Boolean
        ' True when the range lies inside the segment's fraction span widened by 0.02 on each
        ' side. For a segment spanning 0.4 to 1.0, a range of 0.39 to 0.9 passes and a range
        ' starting at 0.37 fails.
        Dim SegmentStart As Double = StartBend.PositionAlongLine / ParentLine.GraphicalLength
        Dim SegmentEnd As Double = EndBend.PositionAlongLine / ParentLine.GraphicalLength

        If [end] - SegmentEnd > 0.02 Then
            Return False
        End If

        If [start] - SegmentStart < -0.02 Then
            Return False
        End If

        Return True
    End Function


    Public Function ContainsFraction(ByVal atPosition As Double) As Boolean

        Dim SegmentStart As Double = StartBend.PositionAlongLine / ParentLine.GraphicalLength
        Dim SegmentEnd As Double = EndBend.PositionAlongLine / ParentLine.GraphicalLength

        ' Both ends are inclusive, so a fraction exactly on a shared bend is contained by both
        ' adjacent segments.
        If atPosition >= SegmentStart And atPosition <= SegmentEnd Then
            Return True
        Else
            Return False
        End If

    End Function
    Public Function GetPositionAt(ByVal position As Double, ByVal anchor As PositionMode) As LineFrame

        ' With zero total length, every fraction maps to the start vertex, and the division below
        ' is avoided.
        If ParentLine.GraphicalLength = 0 Then
            ' All verticies are at the same point (messed up line!) - Just return first corner
            Return New LineFrame(Me.StartBend.Position.Value, Me.VectorDirection, Me.VectorPerpendicular)
        End If

        Dim positionxml As Double = StartBend.PositionAlongLine / ParentLine.GraphicalLength
        Dim positionend As Double = EndBend.PositionAlongLine / ParentLine.GraphicalLength

        ' A strictly interior fraction is interpolated linearly. For a segment from (3,0) to (3,4)
        ' spanning 3/7 to 1, fraction 0.8 gives factor 0.65 and point (3,2.6).
        If positionxml < position And positionend > position Then
            Dim factor As Double = (position - positionxml) / (positionend - positionxml)
            Return New LineFrame((Me.VertexEnd - Me.VertexStart) * factor + Me.VertexStart, Me.VectorDirection, Me.VectorPerpendicular)
        Else
            ' Outside the span, or exactly on a bend, the anchor decides the result. Extending the
            ' start clamps to VertexStart and extending the end clamps to VertexEnd. The line's
            ' own ends, fraction 0 and 1, always resolve. Any other case returns Nothing, for
            ' example an exact inner-bend fraction when that side is not extended.
            If (anchor = PositionMode.ExtendStart Or anchor = PositionMode.ExtendBoth) AndAlso positionxml >= position Then
                Return New LineFrame(Me.VertexStart, Me.VectorDirection, Me.VectorPerpendicular)
            ElseIf (anchor = PositionMode.ExtendEnd Or anchor = PositionMode.ExtendBoth) AndAlso positionend <= position Then
                Return New LineFrame(Me.VertexEnd, Me.VectorDirection, Me.VectorPerpendicular)
            ElseIf position = 1 And positionend = 1 Then
                Return New LineFrame(Me.VertexEnd, Me.VectorDirection, Me.VectorPerpendicular)
            ElseIf position = 0 And positionxml = 0 Then
                Return New LineFrame(Me.VertexStart, Me.VectorDirection, Me.VectorPerpendicular)
            Else
                Return Nothing
            End If
        End If

    End Function

    Public Function GetOffsetPosition(ByVal position As Double, ByVal anchor As PositionMode, ByVal cornerRadius As Double) As LineFrame
        Dim f As LineFrame = Me.GetPositionAt(position, anchor)
        If f Is Nothing Then Return Nothing
        Dim startPerpendicular As Vector3D = f.PerpendicularVector
        ' Moves the point sideways along the segment's perpendicular by cornerRadius. A negative
        ' radius moves it to the other side.
        Dim offsetPosition As Vector3D = f.Position + startPerpendicular * cornerRadius
        Return New LineFrame(offsetPosition, f.DirectionVector, f.PerpendicularVector)
    End Function


    Public Function GetPointAlong(ByVal position As Double) As LineFrame
        ' Here position is a fraction of this segment, not of the line. It is mapped onto the
        ' line's fraction range and resolved by the parent. For example, 0.5 on a segment spanning
        ' 3/7 to 1 gives about 0.714 of the line, which is distance 5, or (3,2) in the earlier
        ' example.
        position = Math.Min(1, Math.Max(0, position))
        Dim positionStart As Double = StartBend.PositionAlongLine / ParentLine.GraphicalLength
        ' With zero line length, the division yields a non-number, so both ends are forced to 0.
        If ParentLine.GraphicalLength = 0 Then positionStart = 0
        Dim positionEnd As Double = EndBend.PositionAlongLine / ParentLine.GraphicalLength
        If ParentLine.GraphicalLength = 0 Then positionEnd = 0

        Return ParentLine.GetPointAt(positionStart + (positionEnd - positionStart) * position)

    End Function

End Class

Public Class LineFrame
    'Inclusive elements are NOT disposable!

    Public ReadOnly Position As Vector3D
    Public ReadOnly DirectionVector As Vector3D
    Public ReadOnly PerpendicularVector As Vector3D
    Public Sub New(ByVal PositionIn As Vector3D, ByVal DirectionIn As Vector3D, ByVal PerpendicularIn As Vector3D)
        Position = PositionIn
        DirectionVector = DirectionIn
        PerpendicularVector = PerpendicularIn
    End Sub

End Class
End Namespace
