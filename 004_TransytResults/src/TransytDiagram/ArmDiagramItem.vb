' Models one arm of the network diagram as a DiagramNode. It owns the arm's bend line and one
' TrafficstreamDiagramItem per model traffic stream, and it links the arm to the traffic nodes at
' its two ends. Nodes are resolved in two passes through ProcessUpdate: stage 0 takes the end node
' from the arm's model, and stage 1 derives the start node from the streams' resolved upstream
' connectors. Offset widths from TrafficstreamGeometry.ComputeOffsetWidth are cached here per
' model item, and the streams read them through GetCachedDistance.
Imports Core
Imports DiagramNodes
Imports Framework.GenericClasses.Geometry
Imports Rendering
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytDiagram
Public Class ArmDiagramItem
    Inherits DiagramNode

    Private _diagramData As TransytDiagramData
    Private _parentWorld As TransytNetwork
    Private _arm As Arm
    Private _line As BendLine
    ''' <summary>
    ''' Streams are keyed by their model unique ID, so a duplicate ID in the model makes the
    ''' constructor's Add throw.
    ''' </summary>
    Private _trafficStreams As Dictionary(Of String, TrafficstreamDiagramItem)
    Private _startTrafficNode As TrafficNodeDiagram
    Private _endTrafficNode As TrafficNodeDiagram
    ''' <summary>
    ''' Holds the same IDs as _trafficStreams in construction order, which a Dictionary does not
    ''' promise to keep, so IndexOfId can report a stream's position.
    ''' </summary>
    Private _trafficStreamIds As List(Of String)
    ''' <summary>
    ''' Offset width of the arm at fractional position 1, refreshed in OnPreRaise; each stream's
    ''' GetTurningRatio divides by it.
    ''' </summary>
    Private _frontageWidth As Double
    ''' <summary>
    ''' For each model object, maps a fractional position to the offset width computed for it.
    ''' GetCachedDistance fills it lazily so each pair is computed once.
    ''' </summary>
    Private _offsetCache As Dictionary(Of IModelObject, Dictionary(Of Double, Double))

    Public Overrides ReadOnly Property DiagramData() As DiagramContext
        Get
            Return Me._diagramData
        End Get
    End Property

    Public ReadOnly Property DiagramDataTransyt() As TransytDiagramData
        Get
            Return Me._diagramData
        End Get
    End Property

    Public Overrides ReadOnly Property Parent() As DiagramNode
        Get
            Return Me._parentWorld
        End Get
    End Property

    Public ReadOnly Property ParentWorld() As TransytNetwork
        Get
            Return Me._parentWorld
        End Get
    End Property

    ''' <summary>
    ''' The model item's unique ID; links, connectors and matrices refer to this node by it.
    ''' </summary>
    Public ReadOnly Property ID As String
        Get
            Return DirectCast(Me.xDataNodeItemArm, Core.IUniquelyIdentified).UniqueID.Value
        End Get
    End Property

    Public Overrides ReadOnly Property XDataNodeItem() As IModelObject
        Get
            Return Me._arm
        End Get
    End Property

    Public ReadOnly Property xDataNodeItemArm() As Arm
        Get
            Return Me._arm
        End Get
    End Property

    Public ReadOnly Property Line() As BendLine
        Get
            Return Me._line
        End Get
    End Property

    Public ReadOnly Property TrafficStreams() As ICollection(Of TrafficstreamDiagramItem)
        Get
            Return _trafficStreams.Values
        End Get
    End Property

    Public ReadOnly Property StartTrafficNode() As TrafficNodeDiagram
        Get
            Return Me._startTrafficNode
        End Get
    End Property

    Public ReadOnly Property EndTrafficNode() As TrafficNodeDiagram
        Get
            Return Me._endTrafficNode
        End Get
    End Property

    ''' <summary>
    ''' Builds the arm's bend line and one item per traffic stream, kept in the arm's stream order.
    ''' The end nodes are found later, in ProcessUpdate.
    ''' </summary>
    Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As TransytNetwork, ByVal xarmIn As Arm)
        Me._diagramData = diagramDataIn
        Me._parentWorld = parentIn
        Me._arm = xarmIn
        Me._offsetCache = New Dictionary(Of IModelObject, Dictionary(Of Double, Double))
        ' The line must exist before the loop below, because each stream's constructor builds its
        ' OffsetLine on this arm's Line.
        Me._line = New BendLine(diagramDataIn, Me, xarmIn.Netcon.Bends, parentIn.Grid, False)
        Me._trafficStreams = New Dictionary(Of String, TrafficstreamDiagramItem)
        Me._trafficStreamIds = New List(Of String)
        For Each xtrafficStream As TrafficStream In xarmIn.TrafficStreams.TrafficStreams
            Dim trafficstream As New TrafficstreamDiagramItem(diagramDataIn, Me, xtrafficStream)
            Me._trafficStreams.Add(trafficstream.ID, trafficstream)
            Me._trafficStreamIds.Add(trafficstream.ID)
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing for an ID that is not on this arm, instead of throwing as the dictionary
    ''' indexer would.
    ''' </summary>
    Public Function FindTrafficstream(ByVal id As String) As TrafficstreamDiagramItem
        If Not Me._trafficStreams.ContainsKey(id) Then
            Return Nothing
        Else
            Return Me._trafficStreams(id)
        End If

    End Function


    ''' <summary>
    ''' Zero-based position of a stream ID in the arm's model order, or -1 when the ID is not on
    ''' this arm.
    ''' </summary>
    Public Function IndexOfId(ByVal nodeID As String) As Integer
        Return Me._trafficStreamIds.IndexOf(nodeID)
    End Function


    Public ReadOnly Property FrontageWidth() As Double
        Get
            Return Me._frontageWidth
        End Get
    End Property

    ''' <summary>
    ''' Disposes the line and every stream before dropping the references, so later use of this item
    ''' finds Nothing collections.
    ''' </summary>
    Protected Overrides Sub OnDisposing()
        Me._diagramData = Nothing
        If Not Me._line Is Nothing Then
            Me._line.Dispose()
        End If
        For Each trafficstream_c As TrafficstreamDiagramItem In Me._trafficStreams.Values
            trafficstream_c.Dispose()
        Next
        Me._line = Nothing
        Me._trafficStreams = Nothing
        Me._trafficStreamIds = Nothing
    End Sub

    ''' <summary>
    ''' Stage 1 finds a start node only once the streams' UpdateTrafficNodes stage 1 has filled
    ''' their upstream connections. Any stage other than 0 or 1 does nothing.
    ''' </summary>
    Public Sub ProcessUpdate(ByVal stage As Integer)

        If stage = 0 Then

            Me.UpdateEndTrafficNode()

        ElseIf stage = 1 Then

            Me.RefreshTrafficNodes()

        End If

    End Sub

    Public Sub UpdateEndTrafficNode()
        ' The arm ends at the traffic node named in its model; the network's lookup decides what
        ' an unknown ID yields.
        Me._endTrafficNode = Me.ParentWorld.FindTrafficNode(Me.xDataNodeItemArm.TrafficNode.Value)
    End Sub


    Public Sub RefreshTrafficNodes()
        Me.UpdateStartTrafficNode()
    End Sub

    ''' <summary>
    ''' Returns the length of the arm's path shifted sideways by the arm's offset width at
    ''' fractionalPostion. Each segment's start and end points are moved off the centre line, and
    ''' the segment lengths are summed. A single straight segment of length 50 gives 50. A line
    ''' whose start bend has no end segment returns 0.
    ''' </summary>
    Public Function CalculateTurningAngle(ByVal fractionalPostion As Double) As Double


        Dim sideOffset As Double = Me.GetCachedDistance(Me.XDataNodeItem, fractionalPostion)

        Dim bend_c As BendLineBend = Me._line.StartBend

        Dim totLength As Double = 0

        Do While Not (bend_c.EndSegment Is Nothing)

            Dim vec1, vec2 As Vector3D
            ' When another segment follows, the corner point is interpolated between this segment
            ' and the next at the same sideways offset.
            If Not (bend_c.EndSegment.EndBend.EndSegment Is Nothing) Then
                vec2 = GeometryRenderer.InterpolateBendPosition(bend_c.EndSegment, bend_c.EndSegment.EndBend.EndSegment, sideOffset)
            Else
                ' On the last segment, the end bend is pushed straight out along this segment's
                ' perpendicular.
                vec2 = bend_c.EndSegment.EndBend.Position.Value + bend_c.EndSegment.VectorPerpendicular * sideOffset
            End If

            ' The first bend has no incoming segment, so it is offset along the outgoing segment's
            ' perpendicular. Later bends are interpolated from their incoming and outgoing
            ' segments.
            If Not (bend_c.StartSegment Is Nothing) Then
                vec1 = GeometryRenderer.InterpolateBendPosition(bend_c.StartSegment, bend_c.EndSegment, sideOffset)
            Else

                vec1 = bend_c.Position.Value + bend_c.EndSegment.VectorPerpendicular * sideOffset

            End If

            totLength = totLength + (vec2 - vec1).Length()

            bend_c = bend_c.EndSegment.EndBend

        Loop

        Return totLength

    End Function

    ''' <summary>
    ''' Memoises ComputeOffsetWidth per model item and fractional position. The key is the exact
    ''' Double, so only identical fractions share an entry. Both branches compute the same value;
    ''' they differ only in whether the inner dictionary must be created first.
    ''' </summary>
    Public Function GetCachedDistance(ByVal item As IModelObject, ByVal fractionalPosition As Double) As Double


        If _offsetCache.ContainsKey(item) Then

            If _offsetCache.Item(item).ContainsKey(fractionalPosition) Then

                Return _offsetCache.Item(item).Item(fractionalPosition)

            Else

                Dim num As Double = TRANSYTDataModel.Utilities.TrafficstreamGeometry.ComputeOffsetWidth(Me.DiagramDataTransyt.DataFileTransyt.TransytData, item, fractionalPosition)
                _offsetCache.Item(item).Add(fractionalPosition, num)
                Return num

            End If

        Else


            Dim num As Double = TRANSYTDataModel.Utilities.TrafficstreamGeometry.ComputeOffsetWidth(Me.DiagramDataTransyt.DataFileTransyt.TransytData, item, fractionalPosition)
            _offsetCache.Add(item, New Dictionary(Of Double, Double))
            _offsetCache.Item(item).Add(fractionalPosition, num)
            Return num

        End If
    End Function

    ''' <summary>
    ''' Width of a stream's lane boxes scaled by fractionalPostion. Each lane adds ArmWidth plus one
    ''' unit of spacing, and one spacing is removed at the end. With 3 lanes, ArmWidth 3 and
    ''' fraction 0.5, the result is (3 × 4 − 1) × 0.5 = 5.5. A stream with no lanes gives
    ''' −fractionalPostion.
    ''' </summary>
    Public Function CalculateLanesOffset(ByVal trafficstream As TrafficstreamDiagramItem, ByVal fractionalPostion As Double) As Double

        Dim totLaneWidth As Double = 0

        Dim spacingToColumnLeftSide As Double = DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmWidth.Value
        Dim spacingToColumnLaneBox As Double = 1

        For Each lane_c As LaneDiagramItem In trafficstream.lanes

            totLaneWidth = totLaneWidth + spacingToColumnLeftSide + spacingToColumnLaneBox

        Next

        Dim laneBoxColSpacing As Double = 1
        Dim totWidth As Double = (totLaneWidth - laneBoxColSpacing) * fractionalPostion

        Return totWidth

    End Function

    ''' <summary>
    ''' The frontage is the offset width at fraction 1; each stream's GetTurningRatio divides by it.
    ''' </summary>
    Protected Overrides Sub OnPreRaise()

        Me._frontageWidth = Me.GetCachedDistance(Me.XDataNodeItem, 1)

    End Sub

    ''' <summary>
    ''' After the streams rebuild, every priority junction, roundabout and crossroads in the network
    ''' is recalculated, not only those touching this arm.
    ''' </summary>
    Protected Overrides Sub OnRebuilt()

        For Each trafficstream_c In Me.TrafficStreams
            trafficstream_c.Rebuild()
        Next

        For Each junction_c As JunctionNodeBase In Me.ParentWorld.PriorityJunctions
            junction_c.Recalculate()
        Next

        For Each junction_c As JunctionNodeBase In Me.ParentWorld.PriorityRoundabouts
            junction_c.Recalculate()
        Next

        For Each junction_c As JunctionNodeBase In Me.ParentWorld.PriorityCrossroads
            junction_c.Recalculate()
        Next

    End Sub

    ''' <summary>
    ''' The line is recalculated before the streams, whose offset lines were built on it.
    ''' </summary>
    Protected Overrides Sub OnRecalculated()
        Me.Line.Recalculate()
        For Each trafficstream_c As TrafficstreamDiagramItem In Me._trafficStreams.Values
            trafficstream_c.Recalculate()
        Next

    End Sub

    ''' <summary>
    ''' Derives the start node from the upstream connectors of all streams. Each connector
    ''' contributes its upstream link's end node if present, otherwise its upstream stream's end
    ''' node.
    ''' </summary>
    Public Sub UpdateStartTrafficNode()

        Dim originatingTrafficNodes As New List(Of TrafficNodeDiagram)

        Dim originatingTrafficNode As TrafficNodeDiagram = Nothing
        Dim tmp_node As TrafficNodeDiagram = Nothing

        If Me._trafficStreams.Count > 0 Then
            For Each trafficstream_c In Me._trafficStreams.Values

                For Each connection_c As SourceConnector In trafficstream_c.UpstreamConnections

                    If TypeOf connection_c Is LinkSourceConnector Then

                        Dim control_con As LinkSourceConnector = CType(connection_c, LinkSourceConnector)

                        If Not control_con.UpstreamLink Is Nothing AndAlso Not control_con.UpstreamLink.EndTrafficNode Is Nothing Then
                            originatingTrafficNodes.Add(control_con.UpstreamLink.EndTrafficNode)
                        ElseIf Not control_con.UpstreamTrafficstream Is Nothing AndAlso Not control_con.UpstreamTrafficstream.EndTrafficNode Is Nothing Then
                            originatingTrafficNodes.Add(control_con.UpstreamTrafficstream.EndTrafficNode)
                        End If

                    ElseIf TypeOf connection_c Is TrafficStreamSourceConnector Then

                        Dim giveway_con As TrafficStreamSourceConnector = CType(connection_c, TrafficStreamSourceConnector)

                        If Not giveway_con.UpstreamLink Is Nothing AndAlso Not giveway_con.UpstreamLink.EndTrafficNode Is Nothing Then
                            originatingTrafficNodes.Add(giveway_con.UpstreamLink.EndTrafficNode)
                        ElseIf Not giveway_con.UpstreamTrafficstream Is Nothing AndAlso Not giveway_con.UpstreamTrafficstream.EndTrafficNode Is Nothing Then
                            originatingTrafficNodes.Add(giveway_con.UpstreamTrafficstream.EndTrafficNode)
                        End If

                    End If

                Next


            Next

        End If

        ' Keeps only the last entry, so with several origins the result follows enumeration order;
        ' tmp_node stays Nothing when no candidate was found.
        For Each node_c As TrafficNodeDiagram In originatingTrafficNodes
            tmp_node = node_c
        Next


        If originatingTrafficNode Is Nothing Then
            originatingTrafficNode = tmp_node
        End If


        ' The start node is assigned only while none is set, so later calls change nothing even if
        ' the origins differ.
        If Not originatingTrafficNode Is Nothing And Me._startTrafficNode Is Nothing Then


            Me._startTrafficNode = originatingTrafficNode

            ' Each stream is registered with the start node unless its own UpdateTrafficNodes
            ' stage 1 already added it there.
            For Each trafficstream_c As TrafficstreamDiagramItem In Me._trafficStreams.Values

                If Not Me.StartTrafficNode.DownstreamTrafficstreams.Contains(trafficstream_c) Then
                    Me.StartTrafficNode.AddDownstreamTrafficstream(trafficstream_c)
                End If

            Next


        End If


    End Sub


    ''' <summary>
    ''' Only the arm's bend positions are refreshed; the streams' lines are not touched here.
    ''' </summary>
    Public Sub RefreshGeometry()
        Me.Line.RefreshBendPositions()
    End Sub

End Class
End Namespace
