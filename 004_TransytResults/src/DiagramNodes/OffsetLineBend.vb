' Represents one corner of an offset line, joining the segment before it to the segment after it.
' It turns the stored bend position into the drawn position, pushed sideways by the line's offset.
' The stored position is a PositionVector looked up per bend item, while Position holds the result
' written by UpdatePosition. Segments and bends are linked to each other through their SetStart
' and SetEnd methods, and disposal follows those links.
Namespace DiagramNodes
Public Class OffsetLineBend
    Inherits DiagramNode
    Private _diagramData As DiagramContext
    Private _parentLine As OffsetLine
    Private _bendItem As BendContracts.IIndexedBend
    Private _positionInternal As Positioning.PositionVector
    ''' <summary>
    ''' Drawn position; it stays at the origin until UpdatePosition runs.
    ''' </summary>
    Private _position As New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
    ''' <summary>
    ''' Distance of this bend along the parent line; OffsetLineSegment divides it by the line's
    ''' GraphicalLength to get a fraction from 0 to 1.
    ''' </summary>
    Private _positionAlongLine As Double = 0
    Private _startSegment As OffsetLineSegment = Nothing
    Private _endSegment As OffsetLineSegment = Nothing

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

    Public ReadOnly Property ParentLine As OffsetLine
        Get
            Return _parentLine
        End Get
    End Property

    Public Overrides ReadOnly Property XDataNodeItem As Core.IModelObject
        Get
            Return _bendItem
        End Get
    End Property

    Public ReadOnly Property XDataNodeItemBend As BendContracts.IIndexedBend
        Get
            Return _bendItem
        End Get
    End Property

    Public ReadOnly Property PositionInternal As Positioning.PositionVector
        Get
            Return _positionInternal
        End Get
    End Property

    Public ReadOnly Property Position As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return _position
        End Get
    End Property

    Public Property PositionAlongLine As Double
        Get
            Return _positionAlongLine
        End Get
        Set(value As Double)
            Me._positionAlongLine = value
        End Set
    End Property

    Public ReadOnly Property StartSegment As OffsetLineSegment
        Get
            Return _startSegment
        End Get
    End Property

    Public Sub SetStartSegment(segment As OffsetLineSegment)
        _startSegment = segment
    End Sub

    Public ReadOnly Property EndSegment As OffsetLineSegment
        Get
            Return _endSegment
        End Get
    End Property

    Public Sub SetEndSegment(segment As OffsetLineSegment)
        _endSegment = segment
    End Sub

    ''' <summary>
    ''' The bend item must be a key in the dictionary, otherwise the indexer throws
    ''' KeyNotFoundException.
    ''' </summary>
    Public Sub New(diagramDataIn As DiagramContext, parentIn As OffsetLine, xbendIn As BendContracts.IIndexedBend, bendVectorXmls As System.Collections.Generic.Dictionary(Of BendContracts.IIndexedBend, Positioning.PositionVector), snapper As GridSettings)
        MyBase.New()
        _diagramData = diagramDataIn
        _parentLine = parentIn
        _bendItem = xbendIn
        _positionInternal = bendVectorXmls(xbendIn)
    End Sub

    ''' <summary>
    ''' Disposing a bend disposes both neighbouring segments, and OffsetLineSegment.OnDisposing disposes
    ''' their bends in turn, so disposal travels along the line.
    ''' </summary>
    Protected Overrides Sub OnDisposing()
        _diagramData = Nothing
        _parentLine = Nothing
        _bendItem = Nothing
        _positionInternal = Nothing
        If _endSegment IsNot Nothing Then
            _endSegment.Dispose()
        End If
        _endSegment = Nothing
        If _startSegment IsNot Nothing Then
            _startSegment.Dispose()
        End If
        _startSegment = Nothing
    End Sub

    ''' <summary>
    ''' A change to a bend rebuilds the node that holds the whole line, not just the line.
    ''' </summary>
    Protected Overrides Sub OnRebuilt()
        ParentLine.Parent.Rebuild()
    End Sub

    Protected Overrides Sub OnRecalculated()

    End Sub

    Protected Overrides Sub OnPreRaise()

    End Sub

    ''' <summary>
    ''' Reads the neighbouring segments' VectorPerpendicular, which OffsetLineSegment.OnPreRaise
    ''' computes, so the segments must be raised first. A bend with two segments takes the corner
    ''' point of both segments at the offset. A bend with one segment moves its stored point along
    ''' that segment's unit perpendicular. Example: a bend at (0,0,0) whose segment runs along +x
    ''' has perpendicular (0,-1,0), so an offset of 2 puts it at (0,-2,0).
    ''' </summary>
    Public Sub UpdatePosition()
        If StartSegment IsNot Nothing And EndSegment IsNot Nothing Then
            _position = Rendering.GeometryRenderer.InterpolateInternalPosition(StartSegment, EndSegment, ParentLine.Offset)
        ElseIf StartSegment Is Nothing Then
            _position = _positionInternal.Value + EndSegment.VectorPerpendicular.Normalized() * ParentLine.Offset
        ElseIf EndSegment Is Nothing Then
            _position = _positionInternal.Value + StartSegment.VectorPerpendicular.Normalized() * ParentLine.Offset
        End If
    End Sub

    ''' <summary>
    ''' Snaps the stored position to the grid with rounding turned off and stores it; the drawn
    ''' Position is not changed.
    ''' </summary>
    Public Sub SavePosition()
        _positionInternal.CommitWithoutSnapRounding()
    End Sub

End Class
End Namespace
