' Builds a diagram line from a model bend list as a doubly linked chain: BendLineBend nodes joined
' by Segment nodes, created in list order. Each bend stores its cumulative distance from the first
' bend, and the line keeps the total. All position queries take a fraction from 0 to 1 of that
' total. They find the segment whose distance range holds the fraction and let that segment
' interpolate. UpdateGraphicalLength must run after bends move, which OnPreRaise does, so that the
' stored distances and fractions match the current bend positions.
Imports Framework.GenericClasses.Geometry
Imports App.Geometry
Imports BendContracts
Imports Core
Imports Positioning
Imports Utilities

Namespace DiagramNodes
''' <summary>
''' Holds a line as a chain of BendLineBend nodes joined by Segment nodes, linked both ways and built from
''' the model bend list in list order.
''' </summary>
Public Class BendLine
    Inherits DiagramNode
    '-- Private Members ---------------------------------------------------------------------
    Private _diagramData As DiagramContext
    Private _parent As DiagramNode
    Private _bends As IBendList
    ''' <summary>
    ''' Head and tail of the chain. Every walk starts at _startBend and follows EndSegment.EndBend
    ''' until it reaches a bend with no end segment.
    ''' </summary>
    Protected _startBend As BendLineBend = Nothing
    Protected _endBend As BendLineBend = Nothing
    ''' <summary>
    ''' Passed to each BendLineBend so that its PositionVector snaps to this grid.
    ''' </summary>
    Private _snapper As GridSettings
    ''' <summary>
    ''' Sum of the straight distances between consecutive bends, written by UpdateGraphicalLength.
    ''' Every fractional position in BendLine and Segment is divided by or multiplied by this value.
    ''' </summary>
    Private _graphicalLength As Double = 0
    '-- Public Interface - Properties ---------------------------------------------------------
    Public Overrides ReadOnly Property DiagramData As DiagramContext
        Get
            Return _diagramData
        End Get
    End Property
    Public Overrides ReadOnly Property Parent As DiagramNode
        Get
            Return _parent
        End Get
    End Property
    Public Overrides ReadOnly Property XDataNodeItem As IModelObject
        Get
            Return Me.XDataNodeItemBends
        End Get
    End Property
    Public ReadOnly Property XDataNodeItemBends As IBendList
        Get
            Return _bends
        End Get
    End Property
    Public ReadOnly Property StartBend As BendLineBend
        Get
            Return _startBend
        End Get
    End Property
    Public ReadOnly Property EndBend As BendLineBend
        Get
            Return _endBend
        End Get
    End Property
    Public ReadOnly Property HasBendHandles As Boolean
        Get
            ' True when a bend exists beyond the end of the first segment, meaning the line has at
            ' least one inner bend. It reads StartBend.EndSegment.EndBend, so the chain must hold
            ' at least two bends.
            Return StartBend.EndSegment.EndBend.EndSegment IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property GraphicalLength As Double
        Get
            Return _graphicalLength
        End Get
    End Property
    '-- Constructors and Destructors ----------------------------------------------------------
    Public Sub New( _
                  ByVal diagramDataIn As DiagramContext _
                , ByVal parentIn As DiagramNode _
                , ByVal xbendsIn As IBendList _
                , ByVal snapper As GridSettings _
                , Optional alwaysStraight As Boolean = False _
                )
        MyBase.New()
        _diagramData = diagramDataIn
        _parent = parentIn
        _bends = xbendsIn
        _snapper = snapper
        '-- Bends
        _startBend = Nothing
        Dim PreviousBend As BendLineBend = Nothing
        Dim firstbend As Boolean = True
        ' Model list order sets chain order. Each bend after the first gets a new Segment wired
        ' four ways: previous bend to segment, segment to previous bend, new bend to segment, and
        ' segment to new bend.
        For Each Bend As IIndexedBend In Me.XDataNodeItemBends.Bend
            Dim b As New BendLineBend(diagramDataIn, Me, Bend, _snapper)
            If firstbend = False Then
                '-- Segment
                Dim s As New Segment(diagramDataIn, Me)
                PreviousBend.SetEndSegment(s)
                b.SetStartSegment(s)
                s.SetEndBend(b)
                s.SetStartBend(PreviousBend)
            Else
                ' The first bend becomes the head and has no start segment.
                _startBend = b
                firstbend = False
            End If
            PreviousBend = b
        Next
        ' The last bend built is the tail. With one bend, head and tail are the same object. With
        ' an empty list, both stay Nothing.
        _endBend = PreviousBend

        ' Re-points the first segment straight at the tail, and the tail back at that segment.
        ' Walks from the head then go directly from first bend to last bend, inner bends are no
        ' longer reached, and the length computed next is the straight start-to-end distance.
        If alwaysStraight = True Then
            StartBend.EndSegment.SetEndBend(EndBend)
            EndBend.SetStartSegment(StartBend.EndSegment)
        End If

        ' Computed here so that fractions and PositionAlongLine are usable before the first
        ' OnPreRaise.
        Call UpdateGraphicalLength()
    End Sub
    ''' <summary>
    ''' Builds the same chain as the first constructor, without the straight-line option.
    ''' </summary>
    Public Sub New( _
               ByVal diagramDataIn As DiagramContext _
             , ByVal parentIn As DiagramNode _
             , ByVal xbendsIn As IBendList _
             , ByVal snapperIn As GridSettings _
             , ByVal ParamArray bends() As PositionVector _
             )
        MyBase.New()
        _diagramData = diagramDataIn
        _parent = parentIn
        _bends = xbendsIn
        _snapper = snapperIn
        '-- Bends
        _startBend = Nothing
        Dim PreviousBend As BendLineBend = Nothing
        Dim firstbend As Boolean = True
        For Each Bend As IIndexedBend In Me.XDataNodeItemBends.Bend
            Dim b As New BendLineBend(diagramDataIn, Me, Bend, _snapper)
            If firstbend = False Then
                '-- Segment
                Dim s As New Segment(diagramDataIn, Me)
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
        _endBend = PreviousBend
        Call UpdateGraphicalLength()
    End Sub

    ''' <summary>
    ''' Only the head and tail are disposed here. Each bend's OnDisposing disposes its segments, and
    ''' each segment's OnDisposing disposes its bends, so disposal can spread along the chain from
    ''' both ends.
    ''' </summary>
    Protected Overrides Sub OnDisposing()
        Me._diagramData = Nothing
        Me._parent = Nothing
        Me._bends = Nothing
        If Me._startBend IsNot Nothing Then Me._startBend.Dispose()
        Me._startBend = Nothing
        If Me._endBend IsNot Nothing Then Me._endBend.Dispose()
        Me._endBend = Nothing
    End Sub
    '-- Public Interface - Methods ------------------------------------------------------------
    Private Sub UpdateGraphicalLength()
        ' Walks the chain, storing the running distance on each bend before adding its segment
        ' length. For example, bends at (0,0), (3,0) and (3,4) get PositionAlongLine values 0, 3
        ' and 7, and the total is 7. The tail gets the full length and ends the walk.
        Dim ch As BendLineBend = Me.StartBend
        Dim length As Double = 0
        While ch IsNot Nothing
            If ch.EndSegment IsNot Nothing Then
                ch.PositionAlongLine = length
                length += (ch.EndSegment.EndBend.Position.Value - ch.Position.Value).Length()
                ch = ch.EndSegment.EndBend
            Else
                ch.PositionAlongLine = length
                ch = Nothing
            End If
        End While
        _graphicalLength = length
    End Sub
    ''' <summary>
    ''' Return a segment that contains the location in xml coorinates, Nothing returned if none found (invalid position?)
    ''' </summary>
    ''' <param name="position">Param in range 0-1</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSegmentAt(ByVal position As Double) As Segment
        ' Converts the fraction to a distance and returns the first segment whose closed range
        ' [start bend distance, end bend distance] contains it. With the example above, 0.5 gives
        ' 3.5, which falls in the second segment (3 to 7). A fraction of exactly 3/7 returns the
        ' first segment, because ranges share endpoints and are checked from the head.
        Dim positionxml As Double = position * GraphicalLength
        Dim ch As BendLineBend = Me.StartBend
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
        ' Reached for an empty or single-bend chain, or for a fraction below 0 or above 1, since
        ' this method does not clamp its input.
        Return Nothing
    End Function
    Public Function GetSegmentPosition(ByVal seg As Segment, ByVal position As Double, ByVal anchor As PositionMode) As LineFrame
        ' The position is a whole-line fraction, not a fraction of the segment.
        Return seg.GetPositionAt(position, anchor)
    End Function
    Public Function GetSegmentPositionWithOffset(ByVal seg As Segment, ByVal position As Double, ByVal anchor As PositionMode, ByVal cornerRadius As Double) As LineFrame
        Return seg.GetOffsetPosition(position, anchor, cornerRadius)
    End Function
    Public Function GetPointAt(ByVal position As Double) As LineFrame

        ' Clamping guarantees that GetSegmentAt finds a segment whenever the chain has two or more
        ' bends.
        position = Math.Min(1, Math.Max(0, position))

        If _useStraightLineSegments = True Then
            'Simply extract the two bracketing vertexes and run the appropriate vector3d functions.
            Dim pos0 As Vector3D = PolylineGeometry.GetPointAtFraction(LineVertexes, position - 0.01)
            Dim pos As Vector3D = PolylineGeometry.GetPointAtFraction(LineVertexes, position)
            Dim dir As Vector3D = (PolylineGeometry.GetPointAtFraction(LineVertexes, position + 0.01) - pos0).Normalized()
            Dim per As Vector3D = dir.Cross(New Vector3D(0, 0, 1))
            Return New LineFrame(pos, dir, per)
        Else
            ' The segment receives the same whole-line fraction and compares it with its own start
            ' and end fractions. ExtendBoth makes a fraction sitting exactly on a bend resolve to
            ' that segment's vertex.
            Return Me.GetSegmentAt(position).GetPositionAt(position, PositionMode.ExtendBoth)
        End If
    End Function

    Public Function GetPointsBetween(ByVal fromPos As Double, ByVal toPos As Double) As List(Of Vector3D)
        ' Both ends are clamped and then ordered, so the walk below always moves from head toward
        ' tail.
        fromPos = Math.Min(1, Math.Max(0, fromPos))
        toPos = Math.Min(1, Math.Max(0, toPos))
        If fromPos > toPos Then
            Dim temp As Double = toPos
            toPos = fromPos
            fromPos = temp
        End If

        If _useStraightLineSegments = True Then
            Return PolylineGeometry.GetSubPolyline(LineVertexes, fromPos, toPos)
        End If

        ' Returns the starting point, every bend position crossed, and the end point. With bends
        ' (0,0), (3,0), (3,4), the range 0.2 to 0.8 spans distances 1.4 to 5.6 and gives (1.4,0),
        ' (3,0), (3,2.6).
        Dim fromSegment As Segment = GetSegmentAt(fromPos)
        Dim toSegment As Segment = GetSegmentAt(toPos)
        Dim seg As Segment = fromSegment
        Dim segfram As LineFrame = seg.GetPositionAt(fromPos, PositionMode.ExtendBoth)
        Dim v As New List(Of Vector3D)
        v.Add(segfram.Position)
        ' The walk relies on toSegment lying at or after fromSegment, which the earlier ordering
        ' of fromPos and toPos provides.
        While seg.Equals(toSegment) = False
            v.Add(seg.EndBend.Position.Value)
            seg = seg.EndBend.EndSegment
        End While
        segfram = seg.GetPositionAt(toPos, PositionMode.ExtendBoth)
        v.Add(segfram.Position)
        Return v
    End Function

    Protected Overrides Sub OnRebuilt()
    End Sub
    Protected Overrides Sub OnRecalculated()
        ' All bends are raised first, then all segments in a second pass. No segment is raised
        ' until every bend has been.
        Dim child As BendLineBend = Me._startBend
        While child IsNot Nothing
            child.RaiseRebuildEvent()
            If child.EndSegment IsNot Nothing Then
                child = child.EndSegment.EndBend
            Else
                child = Nothing
            End If
        End While
        child = Me._startBend
        While child IsNot Nothing
            If child.EndSegment IsNot Nothing Then
                child.EndSegment.RaiseRebuildEvent()
                child = child.EndSegment.EndBend
            Else
                child = Nothing
            End If
        End While
    End Sub
    Protected Overrides Sub OnPreRaise()
        ' Refreshes the distances before raising, so that later fractional queries use the bends'
        ' current positions.
        Call UpdateGraphicalLength()

        If _useStraightLineSegments = True Then
            'Find all the bendpoints along the line and create a list of vertexes
            Dim LineVerticies As New List(Of Vector3D)
            For Each bend As BendLineBend In Me.Bends
                LineVerticies.Add(bend.Position.Value)
            Next
            Me._LineVerticies = CatmullRomSpline.CatmullRomCurve(LineVerticies)
        End If

    End Sub

    Public Sub RefreshBendPositions()
        ' Commits each bend's PositionVector without snap rounding. The tail is handled in the
        ' Else branch, so every bend in the chain is committed once.
        Dim thing As BendLineBend = StartBend
        While thing IsNot Nothing
            If thing.EndSegment IsNot Nothing Then
                thing.RefreshPosition()
                thing = thing.EndSegment.EndBend
            Else
                thing.RefreshPosition()
                thing = Nothing
            End If
        End While
    End Sub

    Public Sub RemoveInnerBends()

        ' Removes the model node of every bend other than the head and tail. The diagram chain is
        ' then relinked so that the head's segment ends at the tail.
        For Each bend As BendLineBend In Me.Bends
            If bend.Equals(StartBend) = False And bend.Equals(EndBend) = False Then
                ' Now remove all innards
                DataModelUtilities.UtilDataModelGenericModification.RemoveNode(Me.DiagramData.DataFile, bend.XDataNodeItem, True)

            End If
        Next

        ' Make sure Bends all reconnected again
        StartBend.EndSegment.SetEndBend(EndBend)
        EndBend.SetStartSegment(StartBend.EndSegment)

    End Sub

    Public Sub InsertBendInSegment(ByVal segment As Segment)

        ' Rebuilds the full list of model positions with an extra midpoint inserted after the
        ' segment's start bend. The midpoint is computed from RawValue positions, while the other
        ' entries use Value.
        Dim verts As New List(Of Vector3D)
        For Each bend As IIndexedBend In Me.XDataNodeItemBends.Bend
            verts.Add(bend.Position.Value)

            ' Bends are matched by Index value, so each model bend needs a distinct index for the
            ' midpoint to be inserted once.
            If bend.Index.Value = segment.StartBend.XDataNodeItemBend.Index.Value Then
                verts.Add((segment.EndBend.Position.RawValue - segment.StartBend.Position.RawValue) / 2 + segment.StartBend.Position.RawValue)
            End If
        Next

        ' Appends one new model node, so the list count then equals the number of entries in
        ' verts.
        Dim n As IIndexedBend = DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(Me.DiagramData.DataFile, Me.XDataNodeItemBends, segment.StartBend.XDataNodeItem.Schema, True, False)
        Dim c As Integer = 0

        ' Writes the positions back in order, which shifts later bends down one slot. For example,
        ' with A(0,0), B(4,0), C(4,4) and segment B–C, the list becomes A, B, (4,2), C, and the
        ' new fourth node takes C's old position.
        For Each bend As IIndexedBend In Me.XDataNodeItemBends.Bend
            bend.Position.Value = verts(c)
            c += 1
        Next

    End Sub

    Public ReadOnly Property Bends As List(Of BendLineBend)
        Get
            ' Builds a fresh list on each call by walking from the head, so it reflects any
            ' relinking done since the chain was built.
            Dim result As New List(Of BendLineBend)
            Dim ch As BendLineBend = Me._startBend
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
    Public ReadOnly Property Segments As List(Of Segment)
        Get
            ' Each bend's start segment is taken, so the head contributes none and n bends give n
            ' − 1 segments.
            Dim result As New List(Of Segment)
            For Each bend As BendLineBend In Me.Bends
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
