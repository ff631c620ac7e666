' Builds a diagram line that shadows a base BendLine. Its bends come from its own model bend list,
' but each bend is handed the base line's PositionVector for the matching model bend, so it
' follows the base line's geometry. The chain of OffsetLineBend and OffsetLineSegment nodes is
' built and walked as in BendLine: GraphicalLength and each bend's PositionAlongLine come from
' UpdateGraphicalLength in OnPreRaise, and fractional queries locate a segment by distance.
' Recalculation raises rebuilds along the chain and then updates each bend's position.
' GetPointsBetween sanitizes its range before walking.
Imports Framework.GenericClasses.Geometry
Imports App.Geometry
Imports BendContracts
Imports Core
Imports Positioning

Namespace DiagramNodes
''' <summary>
''' Follows BendLine, using OffsetLineBend and OffsetLineSegment; each bend's position comes from the matching bend of
''' a base BendLine.
''' </summary>
Public Class OffsetLine
    Inherits DiagramNode
    '-- Private Members ---------------------------------------------------------------------
    Private _diagramData As DiagramContext
    Private _parent As DiagramNode
    Private _bends As IBendList
    Private _startBend As OffsetLineBend = Nothing
    Private _endBend As OffsetLineBend = Nothing
    ''' <summary>
    ''' Stays 0 until the first OnPreRaise, because the constructor does not compute it.
    ''' </summary>
    Private _graphicalLength As Double = 0
    Private _offset As Double
    ''' <summary>
    ''' Grid Unit Perpendicular Offset from the Base Line
    ''' </summary>
    Public Property Offset() As Double
        Get
            Return _offset
        End Get
        Set(ByVal value As Double)
            _offset = value
        End Set
    End Property
    ' Based On BaseDiagramLine
    '-- Public Interface - Properties ---------------------------------------------------------
    Public Overrides ReadOnly Property DiagramData() As DiagramContext
        Get
            Return _diagramData
        End Get
    End Property
    Public Overrides ReadOnly Property Parent() As DiagramNode
        Get
            Return _parent
        End Get
    End Property
    Public Overrides ReadOnly Property XDataNodeItem() As IModelObject
        Get
            Return Me.XDataNodeItemBends
        End Get
    End Property
    Public ReadOnly Property XDataNodeItemBends() As IBendList
        Get
            Return _bends
        End Get
    End Property
    Public ReadOnly Property StartBend() As OffsetLineBend
        Get
            Return _startBend
        End Get
    End Property
    Public ReadOnly Property EndBend() As OffsetLineBend
        Get
            Return _endBend
        End Get
    End Property
    Public ReadOnly Property HasBendHandles() As Boolean
        Get
            ' Same test as in BendLine: true when at least one inner bend exists. The chain must
            ' have at least two bends.
            Return StartBend.EndSegment.EndBend.EndSegment IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property GraphicalLength() As Double
        Get
            Return _graphicalLength
        End Get
    End Property
    '-- Constructors and Destructors ----------------------------------------------------------
    Public Sub New(ByVal diagramDataIn As DiagramContext, ByVal parentIn As DiagramNode, ByVal xbendsIn As IBendList, ByVal baseDiagramLine As BendLine, ByVal snapperIn As GridSettings)
        MyBase.New()
        _diagramData = diagramDataIn
        _parent = parentIn
        _bends = xbendsIn
        ' Maps each model bend of the base line to that bend's PositionVector. Dictionary.Add
        ' throws if the base line holds the same model bend twice.
        Dim positions As New Dictionary(Of IIndexedBend, PositionVector)
        For Each bend As BendLineBend In baseDiagramLine.Bends
            positions.Add(bend.XDataNodeItemBend, bend.Position)
        Next

        '-- Bends
        _startBend = Nothing
        Dim PreviousBend As OffsetLineBend = Nothing
        Dim firstbend As Boolean = True
        ' Same four-way linking as BendLine, except that each bend also receives the position map
        ' built above.
        For Each Bend As IIndexedBend In Me.XDataNodeItemBends.Bend
            Dim b As New OffsetLineBend(diagramDataIn, Me, Bend, positions, snapperIn)

            If firstbend = False Then
                '-- Segment
                Dim s As New OffsetLineSegment(diagramDataIn, Me)
                PreviousBend.SetEndSegment(s)
                b.SetStartSegment(s)
                s.SetEndBend(b)
                s.SetStartBend(PreviousBend)
            Else
                _startBend = b
                firstbend = False
            End If
            PreviousBend = b
        Next
        ' The tail is the last bend built. With an empty bend list, head and tail both stay
        ' Nothing.
        _endBend = PreviousBend
    End Sub

    Protected Overrides Sub OnDisposing()
        Me._diagramData = Nothing
        Me._parent = Nothing
        If Me._startBend IsNot Nothing Then Me._startBend.Dispose()
        Me._startBend = Nothing
        If Me._endBend IsNot Nothing Then Me._endBend.Dispose()
        Me._endBend = Nothing
    End Sub
    '-- Private - Methods ---------------------------------------------------------------------
    Private Sub UpdateGraphicalLength()
        ' Same cumulative walk as BendLine.UpdateGraphicalLength. Here the distance is measured
        ' between the bends' Position vectors.
        Dim ch As OffsetLineBend = Me.StartBend
        Dim length As Double = 0
        While ch IsNot Nothing
            If ch.EndSegment IsNot Nothing Then
                ch.PositionAlongLine = length
                ' OffsetLineBend.Position is used directly as a vector, not through .Value.
                length += (ch.EndSegment.EndBend.Position - ch.Position).Length()
                ch = ch.EndSegment.EndBend
            Else
                ch.PositionAlongLine = length
                ch = Nothing
            End If
        End While

        ' A non-number total is turned into an exception here, so it cannot spread into every
        ' later fraction.
        If Double.IsNaN(length) Then
            Throw New Exception("Error With Graphical Length")
        End If

        _graphicalLength = length
    End Sub
    Public Function GetSegmentAt(ByVal position As Double) As OffsetLineSegment
        ' Finds the first segment whose closed distance range holds the fraction. A fraction
        ' outside 0 to 1, or a chain with fewer than two bends, gives Nothing.
        Dim positionxml As Double = position * GraphicalLength
        Dim ch As OffsetLineBend = Me.StartBend
        While ch IsNot Nothing
            If ch.EndSegment IsNot Nothing Then
                Dim start As Double = ch.PositionAlongLine
                Dim [end] As Double = ch.EndSegment.EndBend.PositionAlongLine
                If (positionxml >= start And positionxml <= [end]) Then
                    Return ch.EndSegment
                Else
                    ch = ch.EndSegment.EndBend
                End If
            Else
                ch = Nothing
            End If
        End While
        Return Nothing
    End Function
    Public Function GetPositionAt(ByVal position As Double) As LineFrame
        ' Clamping keeps GetSegmentAt from returning Nothing on a chain with two or more bends.
        position = Math.Min(1, Math.Max(0, position))
        If _useStraightLineSegments = True Then
            'Simply extract the two bracketing vertexes and run the appropriate vector3d functions.
            Dim pos0 As Vector3D = PolylineGeometry.GetPointAtFraction(LineVertexes, position - 0.01)
            Dim pos As Vector3D = PolylineGeometry.GetPointAtFraction(LineVertexes, position)
            Dim dir As Vector3D = (PolylineGeometry.GetPointAtFraction(LineVertexes, position + 0.01) - pos0).Normalized()
            Dim per As Vector3D = dir.Cross(New Vector3D(0, 0, 1))
            Return New LineFrame(pos, dir, per)
        Else
            ' Passes the whole-line fraction to OffsetLineSegment.GetPointAt.
            Return Me.GetSegmentAt(position).GetPointAt(position, PositionMode.ExtendBoth)
        End If
    End Function
    ''' <summary>
    ''' Get Graphical Coordinates for a given range
    ''' </summary>
    ''' <param name="fromPos">Value using Graphical Coordinates (from 0 to 1)</param>
    ''' <param name="toPos">Value using Graphical Coordinates (from 0 to 1)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPointsBetween(ByVal fromPos As Double, ByVal toPos As Double) As List(Of Vector3D)

        ' Values below 0, values above 1 and NaN are corrected here.
        If fromPos < 0 Then fromPos = 0
        If toPos < 0 Then toPos = 0
        If fromPos > 1 Then fromPos = 1
        If toPos > 1 Then toPos = 1

        If Double.IsNaN(fromPos) Then fromPos = 0
        If Double.IsNaN(toPos) Then toPos = 0

        ' Ordering the ends keeps the segment walk moving from head toward tail.
        If fromPos > toPos Then
            Dim temp As Double = toPos
            toPos = fromPos
            fromPos = temp
        End If

        If _useStraightLineSegments = True Then
            Return PolylineGeometry.GetSubPolyline(LineVertexes, fromPos, toPos)
        End If

        ' Collects the start point, each bend crossed, and the end point. The walk relies on
        ' toSegment lying at or after fromSegment.
        Dim fromSegment As OffsetLineSegment = GetSegmentAt(fromPos)
        Dim toSegment As OffsetLineSegment = GetSegmentAt(toPos)
        Dim seg As OffsetLineSegment = fromSegment
        Dim segfram As LineFrame = seg.GetPointAt(fromPos, PositionMode.ExtendBoth)
        Dim v As New List(Of Vector3D)
        v.Add(segfram.Position)
        While seg.Equals(toSegment) = False
            v.Add(seg.EndBend.Position)
            seg = seg.EndBend.EndSegment
        End While
        segfram = seg.GetPointAt(toPos, PositionMode.ExtendBoth)
        v.Add(segfram.Position)
        Return v
    End Function

    Protected Overrides Sub OnRebuilt()
    End Sub
    Protected Overrides Sub OnRecalculated()
        ' A single pass raises each bend and then its outgoing segment, alternating along the
        ' chain. This differs from BendLine, which raises all bends before any segment.
        Dim child As OffsetLineBend = Me._startBend
        While child IsNot Nothing
            child.RaiseRebuildEvent()
            If child.EndSegment IsNot Nothing Then
                child.EndSegment.RaiseRebuildEvent()
                child = child.EndSegment.EndBend
            Else
                child = Nothing
            End If
        End While
        ' A second pass, after all rebuild events, updates each bend's position.
        child = Me._startBend
        While child IsNot Nothing
            child.UpdatePosition()
            If child.EndSegment IsNot Nothing Then
                child = child.EndSegment.EndBend
            Else
                child = Nothing
            End If
        End While
    End Sub
    Protected Overrides Sub OnPreRaise()
        ' Recomputes distances before raising, so that fractional queries match the current bend
        ' positions.
        Call UpdateGraphicalLength()

        If _useStraightLineSegments = True Then
            'Find all the bendpoints along the line and create a list of vertexes
            Dim LineVerticies As New List(Of Vector3D)
            For Each bend As OffsetLineBend In Me.Bends
                LineVerticies.Add(bend.Position)
            Next
            Me._LineVerticies = CatmullRomSpline.CatmullRomCurve(LineVerticies)
        End If
    End Sub
    Public Sub RefreshBends()
        ' Calls SavePosition on every bend from head to tail, with the tail handled in the Else
        ' branch.
        Dim thing As OffsetLineBend = StartBend
        While thing IsNot Nothing
            If thing.EndSegment IsNot Nothing Then
                thing.SavePosition()
                thing = thing.EndSegment.EndBend
            Else
                thing.SavePosition()
                thing = Nothing
            End If
        End While
    End Sub
    Public ReadOnly Property Bends() As List(Of OffsetLineBend)
        Get
            Dim result As New List(Of OffsetLineBend)
            ' Builds a new list on each call by walking from the head.
            Dim ch As OffsetLineBend = Me._startBend
            While ch IsNot Nothing
                result.Add(ch)
                If ch.EndSegment IsNot Nothing Then
                    ch = ch.EndSegment.EndBend
                Else
                    ch = Nothing
                End If
            End While
            Return result
        End Get
    End Property
    Public ReadOnly Property Segments() As List(Of OffsetLineSegment)
        Get
            Dim result As New List(Of OffsetLineSegment)
            ' Each bend's start segment is taken, so the head contributes none and n bends give n
            ' − 1 segments.
            For Each bend As OffsetLineBend In Me.Bends
                If bend.StartSegment IsNot Nothing Then
                    result.Add(bend.StartSegment)
                End If
            Next
            Return result
        End Get
    End Property

    Private _LineVerticies As New List(Of Vector3D)
    Private _useStraightLineSegments As Boolean = False
    Private ReadOnly Property LineVertexes As List(Of Vector3D)
        Get
            Return Me._LineVerticies
        End Get
    End Property

End Class
End Namespace
