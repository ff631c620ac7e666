' Exposes one traffic stream of an arm as a diagram node. It owns the stream's lanes, flares and
' source connectors, and an OffsetLine laid along the arm's line. UpdateTrafficNodes wires the
' stream into the network in two stages: stage 0 finds its signal controller and end node, and
' stage 1 resolves each source connector into an upstream link or stream, records it on both
' sides, and picks a start node. OnPreRaise then reads the arm's cached offset widths, rebuilds
' the phase list and label, chooses colours and sets the flow animation share. MoveLane reorders
' lanes in the model and notifies the diagram.
Imports Core
Imports DiagramNodes
Imports Framework.GenericClasses.Geometry
Imports App.Utilities
Imports App.SignalDefaults
Imports Rendering
Imports SimulationSettings
Imports TransytResults
Imports TDM = TRANSYTDataModel.TRANSYTData

Namespace TransytDiagram
Public Class TrafficstreamDiagramItem
    Inherits DiagramNode

    Private _diagramData As TransytDiagramData
    Private _parentArm As ArmDiagramItem
    Private _trafficStream As TDM.TrafficStream
    Private _line As OffsetLine
    Private _lanes As Dictionary(Of String, LaneDiagramItem)
    Private _quickFlares As Dictionary(Of String, TrafficStreamFlareNode)
    Private _startTrafficNode As TrafficNodeDiagram
    Private _endTrafficNode As TrafficNodeDiagram
    Private _controllerStream As SignalControllerNode
    ''' <summary>
    ''' Resolved connectors from this stream's own sources, keyed by IdUpstream. A later connector
    ''' with the same key is ignored.
    ''' </summary>
    Private _upstreamConnections As Dictionary(Of String, SourceConnector)
    ''' <summary>
    ''' Connectors registered through AddDownstreamConnection when a stream's stage 1 resolves a
    ''' source to this one, keyed by IdDownstream.
    ''' </summary>
    Private _downstreamConnections As Dictionary(Of String, SourceConnector)
    ''' <summary>
    ''' Source connectors that resolved to neither an upstream link nor an upstream stream. This
    ''' stream still recalculates and disposes them.
    ''' </summary>
    Private _brokenUpstreams As List(Of TrafficStreamSourceConnector)
    Private _overlayBoxColour As Colour
    Private _overlayBoxValue As Double
    Private _centreOffset As Double
    Private _phaseOrder As List(Of String)
    ''' <summary>
    ''' Each label starts as an N/A placeholder. UpdateTextLabels sets it to Nothing when neither
    ''' its Show nor its 3D option is on.
    ''' </summary>
    Private _textA As FlowLabelFactory.DisplayResult = New FlowLabelFactory.DisplayResult("N/A", "N/A", Nothing, 0)
    Private _textB As FlowLabelFactory.DisplayResult = New FlowLabelFactory.DisplayResult("N/A", "N/A", Nothing, 0)
    Private _textC As FlowLabelFactory.DisplayResult = New FlowLabelFactory.DisplayResult("N/A", "N/A", Nothing, 0)
    Private _textE As FlowLabelFactory.DisplayResult = New FlowLabelFactory.DisplayResult("N/A", "N/A", Nothing, 0)
    ''' <summary>
    ''' One connector per model source, created in the constructor and resolved in
    ''' UpdateTrafficNodes stage 1.
    ''' </summary>
    Private _sourceConnectors As ArrayList
    Private _colour As Colour
    Private _stoplineColour As Colour
    ''' <summary>
    ''' Cleared and refilled on every OnPreRaise; it is read by the controller queries and by
    ''' IndexOfPhase.
    ''' </summary>
    Private _phaseIds As List(Of String)
    Private _phaseDisplayString As String
    ''' <summary>
    ''' Share of the flow animation drawn on this stream's own line, set in OnPreRaise.
    ''' </summary>
    Private _flowAnimationProportion As Double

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
            Return Me._parentArm
        End Get
    End Property

    Public ReadOnly Property ParentArm() As ArmDiagramItem
        Get
            Return Me._parentArm
        End Get
    End Property

    ''' <summary>
    ''' The model item's unique ID; links, connectors and matrices refer to this node by it.
    ''' </summary>
    Public ReadOnly Property ID As String
        Get
            Return DirectCast(Me.xDataNodeItemTrafficstream, Core.IUniquelyIdentified).UniqueID.Value
        End Get
    End Property

    Public Overrides ReadOnly Property XDataNodeItem() As IModelObject
        Get
            Return Me._trafficStream
        End Get
    End Property

    Public ReadOnly Property xDataNodeItemTrafficstream() As TDM.TrafficStream
        Get
            Return Me._trafficStream
        End Get
    End Property

    Public ReadOnly Property Line() As OffsetLine
        Get
            Return Me._line
        End Get
    End Property

    Public ReadOnly Property lanes() As ICollection(Of LaneDiagramItem)
        Get
            Return Me._lanes.Values
        End Get
    End Property

    Public ReadOnly Property QuickFlares() As ICollection(Of TrafficStreamFlareNode)
        Get
            Return Me._quickFlares.Values
        End Get
    End Property

    Public ReadOnly Property BrokenUpstreams() As ICollection(Of TrafficStreamSourceConnector)
        Get
            Return Me._brokenUpstreams
        End Get
    End Property

    Public ReadOnly Property EndTrafficNode() As TrafficNodeDiagram
        Get
            Return Me._endTrafficNode
        End Get
    End Property

    Public ReadOnly Property ControllerStream() As SignalControllerNode
        Get
            Return Me._controllerStream
        End Get
    End Property

    Public ReadOnly Property OverlayBoxColour() As Colour
        Get
            Return Me._overlayBoxColour
        End Get
    End Property

    Public ReadOnly Property OverlayBoxValue() As Double
        Get
            Return Me._overlayBoxValue
        End Get
    End Property

    Public ReadOnly Property CentreOffset() As Double
        Get
            Return Me._centreOffset
        End Get
    End Property

    Public ReadOnly Property DisplayIDString() As String
        Get
            Return Me.xDataNodeItemTrafficstream.DisplayID.ToString
        End Get
    End Property

    Public ReadOnly Property TextA() As FlowLabelFactory.DisplayResult
        Get
            Return Me._textA
        End Get
    End Property

    Public ReadOnly Property TextB() As FlowLabelFactory.DisplayResult
        Get
            Return Me._textB
        End Get
    End Property

    Public ReadOnly Property TextC() As FlowLabelFactory.DisplayResult
        Get
            Return Me._textC
        End Get
    End Property

    Public ReadOnly Property TextE() As FlowLabelFactory.DisplayResult
        Get
            Return Me._textE
        End Get
    End Property

    ''' <summary>
    ''' Builds the stream's lanes, flares and source connectors, and its line, which follows the
    ''' arm's line at the stream's offset. Every source becomes a connector; they are resolved in
    ''' UpdateTrafficNodes stage 1.
    ''' </summary>
    Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As ArmDiagramItem, ByVal xtrafficStreamIn As TDM.TrafficStream)
        Me._diagramData = diagramDataIn
        Me._parentArm = parentIn
        Me._trafficStream = xtrafficStreamIn
        Me._lanes = New Dictionary(Of String, LaneDiagramItem)
        For Each xlane As TDM.TrafficStreamLanesLane In xtrafficStreamIn.Lanes.Lanes
            Dim lane As New LaneDiagramItem(diagramDataIn, Me, xlane)
            Me._lanes.Add(lane.ID, lane)
        Next
        Me._quickFlares = New Dictionary(Of String, TrafficStreamFlareNode)
        For Each xflare As TDM.TrafficStreamFlaresFlare In xtrafficStreamIn.Flares.Flares
            Dim flare As New TrafficStreamFlareNode(diagramDataIn, Me, xflare)
            Me._quickFlares.Add(flare.ID, flare)
        Next
        Me._upstreamConnections = New Dictionary(Of String, SourceConnector)
        Me._downstreamConnections = New Dictionary(Of String, SourceConnector)
        Me._brokenUpstreams = New List(Of TrafficStreamSourceConnector)
        Me._sourceConnectors = New ArrayList()
        For Each xsource As TDM.TrafficStreamSourcesSource In xtrafficStreamIn.Sources.Sources
            Me._sourceConnectors.Add(New TrafficStreamSourceConnector(diagramDataIn, Me, xsource))
        Next
        Me._phaseIds = New List(Of String)
        ' The phases are listed in the order OnPreRaise fills them: the first phase, then the
        ' second when enabled.
        Me._phaseOrder = Me._phaseIds
        ' OnPreRaise assigns this line's offset.
        Me._line = New OffsetLine(diagramDataIn, Me, parentIn.xDataNodeItemArm.Netcon.Bends, parentIn.Line, parentIn.ParentWorld.Grid)
    End Sub

    ''' <summary>
    ''' Because _phaseOrder is the same list as _phaseIds, the result follows the latest OnPreRaise:
    ''' 0 for the first phase, 1 for the enabled second phase, -1 otherwise.
    ''' </summary>
    Public Function IndexOfPhase(ByVal id As String) As Integer
        Return Me._phaseOrder.IndexOf(id)
    End Function

    Public ReadOnly Property Colour() As Colour
        Get
            Return Me._colour
        End Get
    End Property

    Public ReadOnly Property StoplineColour() As Colour
        Get
            Return Me._stoplineColour
        End Get
    End Property

    Public ReadOnly Property BusPermitted() As Boolean
        Get
            Return xDataNodeItemTrafficstream.TrafficType.BusPermitted
        End Get
    End Property

    Public ReadOnly Property NormalPermitted() As Boolean
        Get
            Return xDataNodeItemTrafficstream.TrafficType.NormalPermitted
        End Get
    End Property

    Public ReadOnly Property TramPermitted() As Boolean
        Get
            Return xDataNodeItemTrafficstream.TrafficType.TramPermitted
        End Get
    End Property

    Public ReadOnly Property DownstreamConnections() As ICollection(Of SourceConnector)
        Get

            Return Me._downstreamConnections.Values

        End Get
    End Property

    Public ReadOnly Property UpstreamConnections() As ICollection(Of SourceConnector)
        Get

            Return Me._upstreamConnections.Values

        End Get
    End Property

    ''' <summary>
    ''' Without a controller, both phase-state queries return Status.None. With one, the start uses
    ''' the dominant state and the end the restrictive state across every phase in PhaseIds.
    ''' </summary>
    Public Function GetStartPhaseState() As Status

        If Not Me.ControllerStream Is Nothing Then

            Return Me.ControllerStream.GetDominantSignalState(Me.PhaseIds)

        Else

            Return Status.None

        End If

    End Function

    Public Function GetEndPhaseState() As Status

        If Not Me.ControllerStream Is Nothing Then

            Return Me.ControllerStream.GetRestrictiveSignalState(Me.PhaseIds)

        Else

            Return Status.None

        End If

    End Function

    Public ReadOnly Property PhaseIds() As List(Of String)
        Get
            Return Me._phaseIds
        End Get
    End Property

    Public ReadOnly Property PhaseDisplayString() As String
        Get
            Return _phaseDisplayString
        End Get
    End Property

    Public ReadOnly Property ProportionOfFlowAnimationToShowOnTrafficstream() As Double
        Get
            Return _flowAnimationProportion
        End Get
    End Property

    ''' <summary>
    ''' Only connectors held in _upstreamConnections and _brokenUpstreams are disposed. The
    ''' downstream dictionary holds connectors registered by the streams whose sources resolved
    ''' here.
    ''' </summary>
    Protected Overrides Sub OnDisposing()
        Me._diagramData = Nothing
        Me._parentArm = Nothing
        Me._trafficStream = Nothing
        If Not Me._line Is Nothing Then
            Me._line.Dispose()
        End If
        Me._line = Nothing
        For Each lane_c As LaneDiagramItem In Me._lanes.Values
            lane_c.Dispose()
        Next
        Me._lanes = Nothing
        For Each flare_c As TrafficStreamFlareNode In Me._quickFlares.Values
            flare_c.Dispose()
        Next
        Me._quickFlares = Nothing
        For Each connection_c As TrafficStreamSourceConnector In Me._upstreamConnections.Values
            connection_c.Dispose()
        Next
        For Each brokenUpstream_c As TrafficStreamSourceConnector In Me._brokenUpstreams
            brokenUpstream_c.Dispose()
        Next
        Me._brokenUpstreams = Nothing
    End Sub

    ''' <summary>
    ''' A second connector with an IdUpstream already present is ignored; the first one kept stays.
    ''' </summary>
    Public Sub AddUpstreamConnection(ByVal connection As SourceConnector)
        If Not Me._upstreamConnections.ContainsKey(connection.IdUpstream) Then
            Me._upstreamConnections.Add(connection.IdUpstream, connection)
        End If
    End Sub

    ''' <summary>
    ''' Same rule keyed by IdDownstream: the first connector registered for a key is kept.
    ''' </summary>
    Public Sub AddDownstreamConnection(ByVal connection As SourceConnector)
        If Not Me._downstreamConnections.ContainsKey(connection.IdDownstream) Then
            Me._downstreamConnections.Add(connection.IdDownstream, connection)
        End If
    End Sub

    Protected Overrides Sub OnPreRaise()

        ' Both the line offset and CentreOffset use the arm's offset width for this stream at
        ' fraction 0.5. The arm caches it, so the second call reuses the first result.
        Me.Line.Offset = Me.ParentArm.GetCachedDistance(Me.XDataNodeItem, 0.5)
        Me.Line.Recalculate()

        Me._centreOffset = Me.ParentArm.GetCachedDistance(Me.XDataNodeItem, 0.5)

        ' The first phase is always added. The second is added only while Phase2Enabled is set, so
        ' turning it off drops it on the next raise.
        Me._phaseIds.Clear()

        Me._phaseIds.Add(Me.xDataNodeItemTrafficstream.Signals.Phase.Value)

        If Me.xDataNodeItemTrafficstream.Signals.Phase2Enabled.Value Then
            Me._phaseIds.Add(Me.xDataNodeItemTrafficstream.Signals.Phase2.Value)
        End If

        ' The controller comes from UpdateTrafficNodes stage 0; a stream without one shows "?".
        If Not Me._controllerStream Is Nothing Then
            Me._phaseDisplayString = Me._controllerStream.BuildPhaseLabel(Me._phaseIds)
        Else
            Me._phaseDisplayString = "?"
        End If

        Me._colour = ComputeBoxColour(Me.xDataNodeItemTrafficstream.HasRestrictedFlow.Value, Me.xDataNodeItemTrafficstream.IsGiveWay.Value, Me.xDataNodeItemTrafficstream.IsSignalControlled.Value, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt)

        ' The stopline uses the option colour only when the override is on. Otherwise it matches
        ' the box colour, which is why the box colour is set first.
        If DiagramDataTransyt.GraphicsOptionsFileTransyt.OverrideStoplineColour.Value Then
            Me._stoplineColour = DiagramDataTransyt.GraphicsOptionsFileTransyt.StoplineColour.Value
        Else
            Me._stoplineColour = Me.Colour
        End If

        ' A stream with no upstream connectors takes the whole animation.
        If Me.UpstreamConnections.Count = 0 Then

            _flowAnimationProportion = 1

        Else

            Dim totalUpstreamConnectionLength As Double = 0
            Dim numUpstreamConnection As Double = 0

            ' Each upstream connector contributes this stream's length plus its own line length,
            ' and the proportion is this line's share of the average. With a 40-unit stream and
            ' connectors of 20 and 60, the average is (60 + 100) / 2 = 80, giving 40 / 80 = 0.5.
            ' Every upstream connection must be a TrafficStreamSourceConnector, or CType throws.
            For Each upstreamConnection_c As SourceConnector In Me.UpstreamConnections

                Dim controllerLane_Trafficstream As TrafficStreamSourceConnector = CType(upstreamConnection_c, TrafficStreamSourceConnector)

                totalUpstreamConnectionLength += Me.Line.GraphicalLength + controllerLane_Trafficstream.Line.GraphicalLength
                numUpstreamConnection += 1

            Next

            Dim totalUpstreamConnectionLengthAverage As Double = totalUpstreamConnectionLength / numUpstreamConnection

            Me._flowAnimationProportion = Me.Line.GraphicalLength / totalUpstreamConnectionLengthAverage

            ' A zero average length makes the division NaN or infinite, and such results fall back
            ' to 1.
            If Double.IsNaN(_flowAnimationProportion) Or Double.IsInfinity(_flowAnimationProportion) Then
                _flowAnimationProportion = 1
            End If

        End If

    End Sub

    ''' <summary>
    ''' Labels A, B, C and E are each computed for the current time segment from their own XPath and
    ''' units options. A hidden label is set to Nothing rather than kept from an earlier call.
    ''' </summary>
    Public Sub UpdateTextLabels()

        If Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextAShow.Value _
            Or Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextA3D.Value Then

            Me._textA = FlowLabelFactory.GetDisplayResult(Me.XDataNodeItem, _
                                                          Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextAXPath.Value, _
                                                          Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextAUnits.Value, _
                                                          Me.DiagramDataTransyt.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment, _
                                                          Me.DiagramDataTransyt.DataFileTransyt, _
                                                          Nothing)

        Else
            Me._textA = Nothing
        End If

        If Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextBShow.Value _
            Or Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextB3D.Value Then

            Me._textB = FlowLabelFactory.GetDisplayResult(Me.XDataNodeItem, _
                                                          Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextBXPath.Value, _
                                                          Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextBUnits.Value, _
                                                          Me.DiagramDataTransyt.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment, _
                                                          Me.DiagramDataTransyt.DataFileTransyt, _
                                                          Nothing)

        Else
            Me._textB = Nothing
        End If

        If Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextCShow.Value _
            Or Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextC3D.Value Then

            Me._textC = FlowLabelFactory.GetDisplayResult(Me.XDataNodeItem, _
                                                          Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextCXPath.Value, _
                                                          Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextCUnits.Value, _
                                                          Me.DiagramDataTransyt.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment, _
                                                          Me.DiagramDataTransyt.DataFileTransyt, _
                                                          Nothing)

        Else
            Me._textC = Nothing
        End If

        If Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextEShow.Value _
            Or Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextE3D.Value Then

            Me._textE = FlowLabelFactory.GetDisplayResult(Me.XDataNodeItem, _
                                                          Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextEXPath.Value, _
                                                          Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextEUnits.Value, _
                                                          Me.DiagramDataTransyt.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment, _
                                                          Me.DiagramDataTransyt.DataFileTransyt, _
                                                          Nothing)

        Else
            Me._textE = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Picks the box colour from three flags. With restricted flow, give-way gives ColourBlue if
    ''' signal-controlled and ColourNavy otherwise; without give-way it gives ColourBlack if
    ''' signal-controlled and ColourGreen otherwise. With unrestricted flow, give-way without
    ''' signals gives ColourMagenta, and every other case returns whiteColour.
    ''' </summary>
    Protected Shared Function ComputeBoxColour(ByVal hasRestrictedFlow As Boolean, _
                                        ByVal isGiveWay As Boolean, _
                                        ByVal isSignalControlled As Boolean, _
                                        ByVal graphicsOptionsFileTransyt As DrawingStyleSettings) As Colour
        Dim whiteColour As New Colour(200.0, 200.0, 0.0)
        If hasRestrictedFlow Then
            If isGiveWay Then

                If isSignalControlled Then
                    Return graphicsOptionsFileTransyt.ColourBlue
                Else
                    Return graphicsOptionsFileTransyt.ColourNavy
                End If

            ElseIf isSignalControlled Then
                Return graphicsOptionsFileTransyt.ColourBlack
            Else
                Return graphicsOptionsFileTransyt.ColourGreen
            End If
        ElseIf isGiveWay Then
            If isSignalControlled Then
                Return whiteColour
            Else
                Return graphicsOptionsFileTransyt.ColourMagenta
            End If
        Else
            Return whiteColour
        End If

    End Function

    ''' <summary>
    ''' Recalculates the connectors whose source resolved to this stream.
    ''' </summary>
    Protected Overrides Sub OnRebuilt()

        For Each connection_c In Me.DownstreamConnections
            connection_c.Recalculate()
        Next

    End Sub

    ''' <summary>
    ''' Lanes and all upstream connectors, broken ones included, are recalculated, while flares are
    ''' rebuilt instead.
    ''' </summary>
    Protected Overrides Sub OnRecalculated()
        For Each lane_c As LaneDiagramItem In Me._lanes.Values
            lane_c.Recalculate()
        Next

        For Each connection_c In Me.UpstreamConnections
            connection_c.Recalculate()
        Next

        For Each brokenUpstream_c As TrafficStreamSourceConnector In Me.BrokenUpstreams
            brokenUpstream_c.Recalculate()
        Next

        For Each flare_c As TrafficStreamFlareNode In Me.QuickFlares
            flare_c.Rebuild()
        Next

    End Sub

    ''' <summary>
    ''' Stage 0 must run for every stream before stage 1 runs on any, because stage 1 reads the
    ''' EndTrafficNode of upstream streams, which only their stage 0 sets. Other stage values do
    ''' nothing.
    ''' </summary>
    Public Sub UpdateTrafficNodes(ByVal stage As Integer)

        ' This is the parent arm's traffic node ID, so the stream ends at the same node as its
        ' arm.
        Dim controllerStreamId As String = Me.ParentArm.xDataNodeItemArm.TrafficNode.Value
        Dim controllerStreamIdString As String = Me.xDataNodeItemTrafficstream.Signals.ControllerStream.Value

        If stage = 0 Then

            ' Cleared first, so a stream that is no longer signal-controlled, or whose controller
            ' is not found, ends up with none.
            Me._controllerStream = Nothing

            If Me.xDataNodeItemTrafficstream.IsSignalControlled.Value Then
                Me._controllerStream = Me.ParentArm.ParentWorld.FindControllerStream(controllerStreamIdString)
                If Not Me.ControllerStream Is Nothing Then
                    Me.ControllerStream.AddSignalControlledStream(Me)
                End If
            End If
            Me._endTrafficNode = Me.ParentArm.ParentWorld.FindTrafficNode(controllerStreamId)

            If Not Me.EndTrafficNode Is Nothing Then
                Me.EndTrafficNode.AddUpstreamTrafficstream(Me)
            End If

        End If

        If stage = 1 Then

            ' A link takes precedence over a stream, and a connector matching neither is kept as
            ' broken. Resolved connectors are registered on both ends, so each side can reach the
            ' other.
            For Each connector_c As TrafficStreamSourceConnector In Me._sourceConnectors

                connector_c.ResolveSource()

                If Not connector_c.UpstreamLink Is Nothing Then
                    connector_c.ParentTrafficstream.AddUpstreamConnection(connector_c)
                    connector_c.UpstreamLink.AddDownstreamConnection(connector_c)

                ElseIf Not connector_c.UpstreamTrafficstream Is Nothing Then
                    connector_c.ParentTrafficstream.AddUpstreamConnection(connector_c)
                    connector_c.UpstreamTrafficstream.AddDownstreamConnection(connector_c)

                Else
                    connector_c.ParentTrafficstream.AddBrokenUpstream(connector_c)
                End If

            Next

            Dim originatingTrafficNodes As New List(Of TrafficNodeDiagram)

            If Me._upstreamConnections.Count > 0 Then
                ' Each connector contributes its upstream link's end node, or failing that its
                ' upstream stream's end node.
                For Each upstreamConnection As TrafficStreamSourceConnector In Me.UpstreamConnections.OfType(Of TrafficStreamSourceConnector)()
                    If Not upstreamConnection.UpstreamLink Is Nothing AndAlso Not upstreamConnection.UpstreamLink.EndTrafficNode Is Nothing Then
                        originatingTrafficNodes.Add(upstreamConnection.UpstreamLink.EndTrafficNode)
                    ElseIf Not upstreamConnection.UpstreamTrafficstream Is Nothing AndAlso Not upstreamConnection.UpstreamTrafficstream.EndTrafficNode Is Nothing Then
                        originatingTrafficNodes.Add(upstreamConnection.UpstreamTrafficstream.EndTrafficNode)
                    End If
                Next
            End If

            Dim originatingTrafficNode As TrafficNodeDiagram = Nothing
            Dim tmp_node As TrafficNodeDiagram = Nothing

            ' The last candidate wins, so with several origins the choice follows the dictionary's
            ' enumeration order.
            For Each node_c As TrafficNodeDiagram In originatingTrafficNodes
                tmp_node = node_c
            Next

            If originatingTrafficNode Is Nothing Then
                originatingTrafficNode = tmp_node
            End If


            ' Unlike the arm, each stage 1 pass replaces any earlier start node; when no origin is
            ' found, the previous start node is kept.
            If Not originatingTrafficNode Is Nothing Then
                Me._startTrafficNode = originatingTrafficNode
                Me._startTrafficNode.AddDownstreamTrafficstream(Me)
            End If

        End If

    End Sub

    Public Sub AddBrokenUpstream(ByVal connector As TrafficStreamSourceConnector)
        Me._brokenUpstreams.Add(connector)
    End Sub

    ''' <summary>
    ''' Reorders the model lanes so that laneToMove sits immediately before targetLane. With A, B,
    ''' C, D, moving D onto B gives A, D, B, C, and moving A onto C gives B, A, C, D. Both lanes
    ''' must belong to this stream in both the diagram and the model, or an exception is thrown
    ''' before anything changes; moving a lane onto itself does nothing.
    ''' </summary>
    Public Sub MoveLane(ByVal laneToMove As LaneDiagramItem, ByVal targetLane As LaneDiagramItem)
        If Not Me.lanes.Contains(laneToMove) Then
            Throw New Exception(String.Format("The Lane {0} is not a child of the Traffic Stream {1}", laneToMove.ID, Me.DisplayIDString))
        End If
        If Not Me.lanes.Contains(targetLane) Then
            Throw New Exception(String.Format("The Lane {0} is not a child of the Traffic Stream {1}", targetLane.ID, Me.DisplayIDString))
        End If
        If laneToMove.Equals(targetLane) Then
            Exit Sub
        End If
        Dim xTrafficStreamLanes As LaneCollection = Me.xDataNodeItemTrafficstream.Lanes
        If xTrafficStreamLanes.Lanes(laneToMove.ID) Is Nothing Then
            Throw New Exception(String.Format("The XmlNode backing Lane {0} is not a child of the XmlNode backing Traffic Stream {1}", laneToMove.ID, Me.DisplayIDString))
        End If
        If xTrafficStreamLanes.Lanes(targetLane.ID) Is Nothing Then
            Throw New Exception(String.Format("The XmlNode backing Lane {0} is not a child of the XmlNode backing Traffic Stream {1}", targetLane.ID, Me.DisplayIDString))
        End If
        ' The copy is taken before the model collection is cleared, and the collection is then
        ' refilled with laneToMove inserted just ahead of the target.
        Dim list As New List(Of TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane)(xTrafficStreamLanes.Lanes)
        xTrafficStreamLanes.Lanes.Clear()
        list.Remove(laneToMove.xDataNodeItemLane)
        For Each xLane As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane In list
            If xLane.Equals(targetLane.xDataNodeItemLane) Then
                xTrafficStreamLanes.Lanes.Add(laneToMove.xDataNodeItemLane)
            End If
            xTrafficStreamLanes.Lanes.Add(xLane)
        Next

        ' This method does not reorder the diagram's own _lanes; it only reports the change so the
        ' diagram can react.
        Me.DiagramData.NotifyChanged(True, Me)
    End Sub


    ''' <summary>
    ''' Finds the arm segment at the given distance along the arm's line. It then shifts the point
    ''' sideways along that segment's perpendicular by this stream's offset width at fraction 0.5,
    ''' the same width stored as CentreOffset.
    ''' </summary>
    Public Function GetPointAtOffset(ByVal distance As Double) As Vector3D
        Dim armSegment As Segment = Me.ParentArm.Line.GetSegmentAt(distance)
        Dim simplePointOnArm As Vector3D = armSegment.GetPositionAt(distance, PositionMode.ExtendBoth).Position + armSegment.VectorPerpendicular * Me.ParentArm.GetCachedDistance(Me.XDataNodeItem, 0.5)
        Return simplePointOnArm
    End Function

    ''' <summary>
    ''' Expresses CentreOffset as a fraction of the arm's frontage width and returns the arm's
    ''' sideways-shifted path length at that fraction. With CentreOffset 3 and FrontageWidth 8, the
    ''' fraction is 0.375. Both values come from OnPreRaise, so the arm and this stream must have
    ''' been raised first; a zero FrontageWidth makes the fraction infinite or NaN.
    ''' </summary>
    Public Function GetTurningRatio() As Double

        Dim totalStreamWidth As Double = Me.ParentArm.FrontageWidth
        Dim proportionStreamWidth As Double = Me.ParentArm.CalculateTurningAngle(Me.CentreOffset / totalStreamWidth)

        Return proportionStreamWidth

    End Function


End Class
End Namespace
