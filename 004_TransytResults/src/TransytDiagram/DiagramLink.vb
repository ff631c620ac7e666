' Draws one TRANSYT link in the network diagram and wires it to the traffic nodes, signal
' controller stream, stopline and source connectors around it. The constructor splits the link's
' sources into connectors and uniform-flow nodes and builds the bend line. RunStage(0) then looks
' up the end traffic node, the controller stream and any shared major link by id. RunStage(1)
' resolves the connectors, records them on both ends, and picks the start node and stopline. Stage
' 1 reads other links' end traffic nodes, so it only finds those that their own stage 0 has
' already set. Raise, rebuild and recalculate hooks from the DiagramNode base then refresh the
' phase label, the flow-animation proportion and the geometry of the attached children.
Imports App.SignalDefaults
Imports App.Utilities
Imports Core
Imports DiagramNodes
Imports Rendering
Imports TransytResults

Namespace TransytDiagram
Public Class DiagramLink
    Inherits DiagramNode

    Private _diagramData As TransytDiagramData
    Private _parentWorld As TransytNetwork
    Private _link As TRANSYTDataModel.TRANSYTData.Link
    Private _line As BendLine
    ''' <summary>
    ''' Keyed by the connector's IdUpstream; AddUpstreamConnection drops a second connector with the
    ''' same key, so the first one registered wins.
    ''' </summary>
    Private _upstreamConnections As Dictionary(Of String, SourceConnector) = New Dictionary(Of String, SourceConnector)()
    ''' <summary>
    ''' Keyed by the connector's IdDownstream, with the same first-one-wins rule in
    ''' AddDownstreamConnection.
    ''' </summary>
    Private _downstreamConnections As Dictionary(Of String, SourceConnector) = New Dictionary(Of String, SourceConnector)()
    ''' <summary>
    ''' Connectors whose source resolved to neither a link nor a trafficstream; they are still
    ''' recalculated and disposed together with this link.
    ''' </summary>
    Private _brokenUpstreams As List(Of LinkSourceConnector) = New List(Of LinkSourceConnector)()
    ''' <summary>
    ''' The end node is set in AssignTrafficNodes; the start node is set in
    ''' ResolveStartNodeAndStopline, and only while it is still Nothing.
    ''' </summary>
    Private _startTrafficNode As TrafficNodeDiagram = Nothing
    Private _endTrafficNode As TrafficNodeDiagram = Nothing
    ''' <summary>
    ''' Looked up only for signal-controlled links; when it stays Nothing, both phase state methods
    ''' return NotRunning.
    ''' </summary>
    Private _controllerStream As SignalControllerNode = Nothing
    Private _stopline As JunctionNode = Nothing
    ''' <summary>
    ''' Set only for a minor shared link whose major link is found by id. When that major is a
    ''' different link, this link takes its traffic node id, controller stream id and stopline.
    ''' </summary>
    Private _sharedMajorLink As DiagramLink = Nothing
    ''' <summary>
    ''' Holds the non-uniform source connectors built by the constructor until ConnectUpstreams
    ''' resolves and files them.
    ''' </summary>
    Private _sources As ArrayList
    Private _uniformFlowSources As List(Of LinkSourceNode) = New List(Of LinkSourceNode)()
    ''' <summary>
    ''' Stays -1 until the first OnPreRaise; after that it holds the ratio computed there.
    ''' </summary>
    Private _proportionOfFlowAnimation As Double = -1
    ''' <summary>
    ''' This and the four labels below are placeholders until UpdateTextLabels runs; from then on
    ''' each is Nothing whenever its label is neither shown nor drawn in 3D.
    ''' </summary>
    Private _textA As FlowLabelFactory.DisplayResult = New FlowLabelFactory.DisplayResult("N/A", "N/A", Nothing, 0)
    Private _textB As FlowLabelFactory.DisplayResult = New FlowLabelFactory.DisplayResult("N/A", "N/A", Nothing, 0)
    Private _textC As FlowLabelFactory.DisplayResult = New FlowLabelFactory.DisplayResult("N/A", "N/A", Nothing, 0)
    Private _textD As FlowLabelFactory.DisplayResult = New FlowLabelFactory.DisplayResult("N/A", "N/A", Nothing, 0)
    Private _textE As FlowLabelFactory.DisplayResult = New FlowLabelFactory.DisplayResult("N/A", "N/A", Nothing, 0)
    ''' <summary>
    ''' Rebuilt by every OnPreRaise, so it is empty before the first raise.
    ''' </summary>
    Private _phaseIds As List(Of String) = New List(Of String)()
    Private _phaseDisplayString As String = ""

    ''' <summary>
    ''' Returns the same field as DiagramDataTransyt, typed as the base DiagramContext; the
    ''' TRANSYT-typed property gives access to graphics options and the data file.
    ''' </summary>
    Public Overrides ReadOnly Property DiagramData As DiagramContext
        Get
            Return _diagramData
        End Get
    End Property

    Public ReadOnly Property DiagramDataTransyt As TransytDiagramData
        Get
            Return _diagramData
        End Get
    End Property

    Public Overrides ReadOnly Property Parent As DiagramNode
        Get
            Return _parentWorld
        End Get
    End Property

    Public ReadOnly Property ParentWorld As TransytNetwork
        Get
            Return _parentWorld
        End Get
    End Property

    Public Overrides ReadOnly Property XDataNodeItem As IModelObject
        Get
            Return _link
        End Get
    End Property

    Public ReadOnly Property xDataNodeItemLink As TRANSYTDataModel.TRANSYTData.Link
        Get
            Return _link
        End Get
    End Property

    Public ReadOnly Property line As BendLine
        Get
            Return _line
        End Get
    End Property

    Public ReadOnly Property TextA As FlowLabelFactory.DisplayResult
        Get
            Return _textA
        End Get
    End Property

    Public ReadOnly Property TextB As FlowLabelFactory.DisplayResult
        Get
            Return _textB
        End Get
    End Property

    Public ReadOnly Property TextC As FlowLabelFactory.DisplayResult
        Get
            Return _textC
        End Get
    End Property

    Public ReadOnly Property TextD As FlowLabelFactory.DisplayResult
        Get
            Return _textD
        End Get
    End Property

    Public ReadOnly Property TextE As FlowLabelFactory.DisplayResult
        Get
            Return _textE
        End Get
    End Property

    ''' <summary>
    ''' Returns the dictionary's live value view, so it reflects connections added later.
    ''' </summary>
    Public ReadOnly Property DownstreamConnections As ICollection(Of SourceConnector)
        Get
            Return _downstreamConnections.Values
        End Get
    End Property

    Public ReadOnly Property UpstreamConnections As ICollection(Of SourceConnector)
        Get
            Return _upstreamConnections.Values
        End Get
    End Property

    Public ReadOnly Property BrokenUpstreams As ICollection(Of LinkSourceConnector)
        Get
            Return _brokenUpstreams
        End Get
    End Property

    Public ReadOnly Property StartTrafficNode As TrafficNodeDiagram
        Get
            Return _startTrafficNode
        End Get
    End Property

    Public ReadOnly Property EndTrafficNode As TrafficNodeDiagram
        Get
            Return _endTrafficNode
        End Get
    End Property

    Public ReadOnly Property ControllerStream As SignalControllerNode
        Get
            Return _controllerStream
        End Get
    End Property

    Public ReadOnly Property stopline As JunctionNode
        Get
            Return _stopline
        End Get
    End Property

    Public ReadOnly Property SharedMajorLink As DiagramLink
        Get
            Return _sharedMajorLink
        End Get
    End Property

    Public ReadOnly Property UniformFlowSource As List(Of LinkSourceNode)
        Get
            Return _uniformFlowSources
        End Get
    End Property

    ''' <summary>
    ''' AssignTrafficNodes compares this with the shared major link's ID to tell whether that major
    ''' is this link itself.
    ''' </summary>
    Public ReadOnly Property ID As String
        Get
            Return Me.xDataNodeItemLink.UniqueID.Value
        End Get
    End Property

    ''' <summary>
    ''' The colour is chosen from three flags. With restricted flow: give-way plus signal control
    ''' gives blue, give-way alone gives navy, signal control alone gives black, and neither gives
    ''' green. Without restricted flow: give-way alone gives magenta, and every other case returns
    ''' Colour(200, 200, 0). For example, an unrestricted, signal-controlled, non-give-way link
    ''' skips both inner branches and reaches the final return.
    ''' </summary>
    Public ReadOnly Property colour As Colour
        Get
            If Me.xDataNodeItemLink.HasRestrictedFlow.Value Then
                If Me.xDataNodeItemLink.IsGiveWay.Value Then
                    If Me.xDataNodeItemLink.IsSignalControlled.Value Then
                        Return Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ColourBlue
                    End If
                    Return Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ColourNavy
                ElseIf Me.xDataNodeItemLink.IsSignalControlled.Value Then
                    Return Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ColourBlack
                Else
                    Return Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ColourGreen
                End If
            Else
                If Me.xDataNodeItemLink.IsGiveWay.Value Then
                    If Me.xDataNodeItemLink.IsSignalControlled.Value Then
                        Return New Colour(200.0, 200.0, 0.0)
                    End If
                    Return Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.ColourMagenta
                End If
            End If
            Return New Colour(200.0, 200.0, 0.0)
        End Get
    End Property

    ''' <summary>
    ''' Both phase state methods read PhaseIds, which is filled in OnPreRaise. With no controller
    ''' stream, both return Status.NotRunning.
    ''' </summary>
    Public Function GetStartPhaseState() As Status
        If Me.ControllerStream IsNot Nothing Then
            Return Me.ControllerStream.GetDominantSignalState(Me.PhaseIds)
        End If
        Return Status.NotRunning
    End Function

    Public Function GetEndPhaseState() As Status
        If Me.ControllerStream IsNot Nothing Then
            Return Me.ControllerStream.GetRestrictiveSignalState(Me.PhaseIds)
        End If
        Return Status.NotRunning
    End Function

    Public ReadOnly Property PhaseIds As List(Of String)
        Get
            Return Me._phaseIds
        End Get
    End Property

    Public ReadOnly Property PhaseDisplayString As String
        Get
            Return Me._phaseDisplayString
        End Get
    End Property

    Public ReadOnly Property ProportionOfFlowAnimationToShowOnLink As Double
        Get
            Return Me._proportionOfFlowAnimation
        End Get
    End Property

    ''' <summary>
    ''' Puts each source in exactly one list. Uniform sources become LinkSourceNode children; every
    ''' other kind becomes a LinkSourceConnector that stays unresolved until ConnectUpstreams.
    ''' </summary>
    Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As TransytNetwork, ByVal xlinkIn As TRANSYTDataModel.TRANSYTData.Link)
        Me._diagramData = diagramDataIn
        Me._parentWorld = parentIn
        Me._link = xlinkIn
        Me._sources = New ArrayList()
        Dim enumerator As IEnumerator(Of TRANSYTDataModel.TRANSYTData.LinkSourcesSource) = Nothing
        Try
            enumerator = Me.xDataNodeItemLink.Sources.Sources.GetEnumerator()
            While enumerator.MoveNext()
                Dim current As TRANSYTDataModel.TRANSYTData.LinkSourcesSource = enumerator.Current
                If current.SourceType.Value <> SourceTypeProperty.SourceTypeKind.Uniform Then
                    Dim item As LinkSourceConnector = New LinkSourceConnector(diagramDataIn, Me, current)
                    Me._sources.Add(item)
                End If
                If current.SourceType.Value = SourceTypeProperty.SourceTypeKind.Uniform Then
                    Me._uniformFlowSources.Add(New LinkSourceNode(diagramDataIn, Me, current))
                End If
            End While
        Finally
            If enumerator IsNot Nothing Then
                enumerator.Dispose()
            End If
        End Try
        ' Built last because it needs ParentWorld, set above, for the grid, along with the bends
        ' stored on the link's Netcon.
        Me._line = New BendLine(diagramDataIn, Me, Me.xDataNodeItemLink.Netcon.Bends, Me.ParentWorld.Grid, False)
    End Sub

    ''' <summary>
    ''' Stage 0 (AssignTrafficNodes) has to run on this link and its neighbours before stage 1
    ''' (Setup), because Setup reads upstream links' end traffic nodes and the shared major link's
    ''' stopline set in stage 0. Any other index does nothing.
    ''' </summary>
    Public Sub RunStage(ByVal stageIndex As Integer)
        If stageIndex = 0 Then
            Me.AssignTrafficNodes()
            Return
        End If
        If stageIndex <> 1 Then
            Return
        End If
        Me.Setup()
    End Sub

    Public Sub AddUpstreamConnection(ByVal connection As SourceConnector)
        If Not Me._upstreamConnections.ContainsKey(connection.IdUpstream) Then
            Me._upstreamConnections.Add(connection.IdUpstream, connection)
        End If
    End Sub

    Public Sub AddDownstreamConnection(ByVal connection As SourceConnector)
        If Not Me._downstreamConnections.ContainsKey(connection.IdDownstream) Then
            Me._downstreamConnections.Add(connection.IdDownstream, connection)
        End If
    End Sub

    ''' <summary>
    ''' Drops references and disposes owned children. Of the upstream connections, only
    ''' LinkSourceConnector instances are disposed. Downstream connections are left alone, since a
    ''' link-to-link connector is also stored in the downstream link's upstream dictionary and is
    ''' disposed there.
    ''' </summary>
    Protected Overrides Sub OnDisposing()
        Me._diagramData = Nothing
        Me._parentWorld = Nothing
        Me._link = Nothing
        If Me._upstreamConnections IsNot Nothing Then
            Dim upstreamEnumerator As Dictionary(Of String, SourceConnector).ValueCollection.Enumerator = Nothing
            Try
                upstreamEnumerator = Me._upstreamConnections.Values.GetEnumerator()
                While upstreamEnumerator.MoveNext()
                    Dim connection As SourceConnector = upstreamEnumerator.Current
                    Dim connector As LinkSourceConnector = TryCast(connection, LinkSourceConnector)
                    If connector IsNot Nothing Then
                        connector.Dispose()
                    End If
                End While
            Finally
                upstreamEnumerator.Dispose()
            End Try
        End If
        Me._upstreamConnections = Nothing
        If Me._brokenUpstreams IsNot Nothing Then
            Dim brokenUpstreamEnumerator As List(Of LinkSourceConnector).Enumerator = Nothing
            Try
                brokenUpstreamEnumerator = Me._brokenUpstreams.GetEnumerator()
                While brokenUpstreamEnumerator.MoveNext()
                    brokenUpstreamEnumerator.Current.Dispose()
                End While
            Finally
                brokenUpstreamEnumerator.Dispose()
            End Try
        End If
        Me._brokenUpstreams = Nothing
        If Me._line IsNot Nothing Then
            Me._line.Dispose()
        End If
        Me._line = Nothing
        If Me._startTrafficNode IsNot Nothing Then
            Me._startTrafficNode.Dispose()
        End If
        Me._startTrafficNode = Nothing
        If Me._endTrafficNode IsNot Nothing Then
            Me._endTrafficNode.Dispose()
        End If
        Me._endTrafficNode = Nothing
        If Me._controllerStream IsNot Nothing Then
            Me._controllerStream.Dispose()
        End If
        Me._controllerStream = Nothing
        If Me._sharedMajorLink IsNot Nothing Then
            Me._sharedMajorLink.Dispose()
        End If
        Me._sharedMajorLink = Nothing
        If Me._stopline IsNot Nothing Then
            Me._stopline.Dispose()
        End If
        Me._stopline = Nothing
        ' The early return on Nothing also skips the final assignment, which would set the same
        ' value.
        If Me._uniformFlowSources Is Nothing Then
            Return
        End If
        Dim uniformSourceEnumerator As List(Of LinkSourceNode).Enumerator = Nothing
        Try
            uniformSourceEnumerator = Me._uniformFlowSources.GetEnumerator()
            While uniformSourceEnumerator.MoveNext()
                uniformSourceEnumerator.Current.Dispose()
            End While
        Finally
            uniformSourceEnumerator.Dispose()
        End Try
        Me._uniformFlowSources = Nothing
    End Sub

    ''' <summary>
    ''' Refreshes the phase ids, their display label and the flow-animation proportion before each
    ''' raise. GetStartPhaseState and GetEndPhaseState read the ids set here, so they see one id, or
    ''' two when Phase2 is enabled.
    ''' </summary>
    Protected Overrides Sub OnPreRaise()
        Me._phaseIds.Clear()
        Me._phaseIds.Add(Me.xDataNodeItemLink.Signals.Phase.Value)
        If Me.xDataNodeItemLink.Signals.Phase2Enabled.Value Then
            Me._phaseIds.Add(Me.xDataNodeItemLink.Signals.Phase2.Value)
        End If
        If Me._controllerStream IsNot Nothing Then
            Me._phaseDisplayString = Me._controllerStream.BuildPhaseLabel(Me._phaseIds)
        Else
            ' "?" marks a link with no controller stream, such as one that is not signal
            ' controlled or whose stream id was not found in stage 0.
            Me._phaseDisplayString = "?"
        End If
        ' With no upstream connections, the whole animation runs on this link. The ratio is then
        ' 1.0, and the division below never sees a zero count.
        If Me.UpstreamConnections.Count = 0 Then
            Me._proportionOfFlowAnimation = 1.0
            Return
        End If
        Dim totalLength As Double = 0.0
        Dim count As Double = 0.0
        Dim enumerator As IEnumerator(Of SourceConnector) = Nothing
        Try
            enumerator = Me.UpstreamConnections.GetEnumerator()
            While enumerator.MoveNext()
                ' ConnectUpstreams only adds LinkSourceConnector instances; any other
                ' SourceConnector given to AddUpstreamConnection would make this cast throw.
                Dim connector As LinkSourceConnector = DirectCast(enumerator.Current, LinkSourceConnector)
                totalLength = totalLength + (Me.line.GraphicalLength + connector.Line.GraphicalLength)
                count += 1.0
            End While
        Finally
            If enumerator IsNot Nothing Then
                enumerator.Dispose()
            End If
        End Try
        Dim averageLength As Double = totalLength / count
        Me._proportionOfFlowAnimation = Me.line.GraphicalLength / averageLength
    End Sub

    ''' <summary>
    ''' Each of the five labels is rebuilt the same way when its Show or 3D option is set.
    ''' FlowLabelFactory evaluates that label's XPath and units against this link's data for the
    ''' data file's current time segment. A label with both options off becomes Nothing, so readers
    ''' of TextA to TextE must handle Nothing as well as the "N/A" placeholder.
    ''' </summary>
    Public Sub UpdateTextLabels()
        If Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextAShow.Value = True Or Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextA3D.Value = True Then
            Me._textA = FlowLabelFactory.GetDisplayResult(Me.XDataNodeItem, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextAXPath.Value, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextAUnits.Value, Me.DiagramDataTransyt.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment, Me.DiagramDataTransyt.DataFileTransyt, Nothing)
        Else
            Me._textA = Nothing
        End If
        If Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextBShow.Value = True Or Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextB3D.Value = True Then
            Me._textB = FlowLabelFactory.GetDisplayResult(Me.XDataNodeItem, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextBXPath.Value, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextBUnits.Value, Me.DiagramDataTransyt.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment, Me.DiagramDataTransyt.DataFileTransyt, Nothing)
        Else
            Me._textB = Nothing
        End If
        If Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextCShow.Value = True Or Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextC3D.Value = True Then
            Me._textC = FlowLabelFactory.GetDisplayResult(Me.XDataNodeItem, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextCXPath.Value, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextCUnits.Value, Me.DiagramDataTransyt.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment, Me.DiagramDataTransyt.DataFileTransyt, Nothing)
        Else
            Me._textC = Nothing
        End If
        If Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextDShow.Value = True Or Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextD3D.Value = True Then
            Me._textD = FlowLabelFactory.GetDisplayResult(Me.XDataNodeItem, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextDXPath.Value, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextDUnits.Value, Me.DiagramDataTransyt.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment, Me.DiagramDataTransyt.DataFileTransyt, Nothing)
        Else
            Me._textD = Nothing
        End If
        ' The E branch returns early, so the trailing assignment runs only when both E options are
        ' off.
        If Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextEShow.Value = True Or Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextE3D.Value = True Then
            Me._textE = FlowLabelFactory.GetDisplayResult(Me.XDataNodeItem, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextEXPath.Value, Me.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextEUnits.Value, Me.DiagramDataTransyt.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment, Me.DiagramDataTransyt.DataFileTransyt, Nothing)
            Return
        End If
        Me._textE = Nothing
    End Sub

    ''' <summary>
    ''' After a rebuild, recalculates each downstream connector. It then recalculates every priority
    ''' junction, roundabout and crossroad in the parent network, not only those touching this link.
    ''' </summary>
    Protected Overrides Sub OnRebuilt()
        Dim downstreamEnumerator As Dictionary(Of String, SourceConnector).ValueCollection.Enumerator = Nothing
        Try
            downstreamEnumerator = Me._downstreamConnections.Values.GetEnumerator()
            While downstreamEnumerator.MoveNext()
                downstreamEnumerator.Current.Recalculate()
            End While
        Finally
            downstreamEnumerator.Dispose()
        End Try
        Dim junctionEnumerator As IEnumerator(Of JunctionNodeBase) = Nothing
        Try
            junctionEnumerator = Me.ParentWorld.PriorityJunctions.GetEnumerator()
            While junctionEnumerator.MoveNext()
                junctionEnumerator.Current.Recalculate()
            End While
        Finally
            If junctionEnumerator IsNot Nothing Then
                junctionEnumerator.Dispose()
            End If
        End Try
        Dim roundaboutEnumerator As IEnumerator(Of JunctionNodeBase) = Nothing
        Try
            roundaboutEnumerator = Me.ParentWorld.PriorityRoundabouts.GetEnumerator()
            While roundaboutEnumerator.MoveNext()
                roundaboutEnumerator.Current.Recalculate()
            End While
        Finally
            If roundaboutEnumerator IsNot Nothing Then
                roundaboutEnumerator.Dispose()
            End If
        End Try
        Dim crossroadEnumerator As IEnumerator(Of JunctionNodeBase) = Nothing
        Try
            crossroadEnumerator = Me.ParentWorld.PriorityCrossroads.GetEnumerator()
            While crossroadEnumerator.MoveNext()
                crossroadEnumerator.Current.Recalculate()
            End While
        Finally
            If crossroadEnumerator IsNot Nothing Then
                crossroadEnumerator.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Recalculates its own line first, then the traffic nodes, the stopline, and the upstream,
    ''' broken and uniform-source children. The null checks cover nodes that staging left unset.
    ''' </summary>
    Protected Overrides Sub OnRecalculated()
        Me.line.Recalculate()
        If Me.StartTrafficNode IsNot Nothing Then
            Me.StartTrafficNode.Recalculate()
        End If
        If Me.EndTrafficNode IsNot Nothing Then
            Me.EndTrafficNode.Recalculate()
        End If
        If Me.stopline IsNot Nothing Then
            Me.stopline.Recalculate()
        End If
        Dim upstreamEnumerator As Dictionary(Of String, SourceConnector).ValueCollection.Enumerator = Nothing
        Try
            upstreamEnumerator = Me._upstreamConnections.Values.GetEnumerator()
            While upstreamEnumerator.MoveNext()
                upstreamEnumerator.Current.Recalculate()
            End While
        Finally
            upstreamEnumerator.Dispose()
        End Try
        Dim brokenUpstreamEnumerator As IEnumerator(Of LinkSourceConnector) = Nothing
        Try
            brokenUpstreamEnumerator = Me.BrokenUpstreams.GetEnumerator()
            While brokenUpstreamEnumerator.MoveNext()
                brokenUpstreamEnumerator.Current.Recalculate()
            End While
        Finally
            If brokenUpstreamEnumerator IsNot Nothing Then
                brokenUpstreamEnumerator.Dispose()
            End If
        End Try
        Dim uniformSourceEnumerator As List(Of LinkSourceNode).Enumerator = Nothing
        Try
            uniformSourceEnumerator = Me._uniformFlowSources.GetEnumerator()
            While uniformSourceEnumerator.MoveNext()
                uniformSourceEnumerator.Current.Recalculate()
            End While
        Finally
            uniformSourceEnumerator.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Resolves related diagram objects from ids stored on the link. A minor shared link whose
    ''' major is found and is a different link uses the major's traffic node and controller stream
    ''' ids and gets no stopline here. Otherwise the link keeps its own ids and creates its own
    ''' stopline; this includes the case where FindLink returns Nothing.
    ''' </summary>
    Public Sub AssignTrafficNodes()
        If Me.xDataNodeItemLink.IsMinorShared.Value Then
            Me._sharedMajorLink = Me.ParentWorld.FindLink(Me.xDataNodeItemLink.MajorLink.Value)
        End If
        Dim trafficNodeId As String = Me.xDataNodeItemLink.TrafficNode.Value
        Dim controllerStreamId As String = Me.xDataNodeItemLink.Signals.ControllerStream.Value
        If Me._sharedMajorLink IsNot Nothing AndAlso Not Me._sharedMajorLink.ID = Me.ID Then
            trafficNodeId = Me._sharedMajorLink.xDataNodeItemLink.TrafficNode.Value
            controllerStreamId = Me._sharedMajorLink.xDataNodeItemLink.Signals.ControllerStream.Value
        Else
            Me._stopline = New JunctionNode(Me.DiagramDataTransyt, Me)
        End If
        ' Reset before the lookup, so a repeated call on a link that is no longer signal
        ' controlled ends with no controller stream.
        Me._controllerStream = Nothing
        If Me.xDataNodeItemLink.IsSignalControlled.Value Then
            Me._controllerStream = Me.ParentWorld.FindControllerStream(controllerStreamId)
            ' The controller stream and the end traffic node are each told about this link,
            ' through AddSignalControlledLink and AddUpstreamLink.
            If Me.ControllerStream IsNot Nothing Then
                Me.ControllerStream.AddSignalControlledLink(Me)
            End If
        End If
        Me._endTrafficNode = Me.ParentWorld.FindTrafficNode(trafficNodeId)
        If Me.EndTrafficNode IsNot Nothing Then
            Me.EndTrafficNode.AddUpstreamLink(Me)
        End If
    End Sub

    ''' <summary>
    ''' ConnectUpstreams must come first, because ResolveStartNodeAndStopline reads
    ''' UpstreamConnections, which ConnectUpstreams fills.
    ''' </summary>
    Public Sub Setup()
        Me.ConnectUpstreams()
        Me.ResolveStartNodeAndStopline()
    End Sub

    ''' <summary>
    ''' Resolves each stored connector and files it by what its source turned out to be. It raises
    ''' the connector's rebuild event whatever the outcome.
    ''' </summary>
    Public Sub ConnectUpstreams()
        Dim enumerator As IEnumerator = Nothing
        Try
            enumerator = Me._sources.GetEnumerator()
            While enumerator.MoveNext()
                Dim connector As LinkSourceConnector = DirectCast(enumerator.Current, LinkSourceConnector)
                connector.ResolveSource()
                ' A link-to-link connector is recorded on both ends. A trafficstream connector is
                ' recorded on this link and passed to the trafficstream through AddDownstreamConnection.
                If connector.UpstreamLink IsNot Nothing Then
                    connector.ParentLink.AddUpstreamConnection(connector)
                    connector.UpstreamLink.AddDownstreamConnection(connector)
                ElseIf connector.UpstreamTrafficstream IsNot Nothing Then
                    connector.ParentLink.AddUpstreamConnection(connector)
                    connector.UpstreamTrafficstream.AddDownstreamConnection(connector)
                ElseIf connector.UpstreamTrafficstream IsNot Nothing And connector.UpstreamLink IsNot Nothing Then
                    Throw New Exception("Something has gone wrong; a connection cannot have an upstream link AND an upstream trafficstream")
                Else
                    ' A connector with neither kind of upstream is kept as broken, so it is still
                    ' recalculated and disposed with its parent link.
                    connector.ParentLink.AddBrokenUpstream(connector)
                End If
                connector.RaiseRebuildEvent()
            End While
        Finally
            ' The non-generic ArrayList enumerator is disposed only if it implements IDisposable.
            If TypeOf enumerator Is IDisposable Then
                TryCast(enumerator, IDisposable).Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the connection dictionaries, this list does not check for duplicates.
    ''' </summary>
    Public Sub AddBrokenUpstream(ByVal connector As LinkSourceConnector)
        Me._brokenUpstreams.Add(connector)
    End Sub

    ''' <summary>
    ''' Picks the start traffic node from the end nodes of upstream links and of the parent arms of
    ''' upstream trafficstreams, then settles the stopline.
    ''' </summary>
    Public Sub ResolveStartNodeAndStopline()
        Dim upstreamNodes As List(Of TrafficNodeDiagram) = New List(Of TrafficNodeDiagram)()
        If Me.UpstreamConnections.Count > 0 Then
            Dim connectorEnumerator As IEnumerator(Of LinkSourceConnector) = Nothing
            Try
                connectorEnumerator = Me.UpstreamConnections.OfType(Of LinkSourceConnector)().GetEnumerator()
                While connectorEnumerator.MoveNext()
                    Dim connector As LinkSourceConnector = connectorEnumerator.Current
                    ' End nodes of upstream links are added even when already listed, while arm
                    ' end nodes are added only once. An upstream link whose stage 0 found no end
                    ' node contributes nothing.
                    If connector.UpstreamLink IsNot Nothing AndAlso connector.UpstreamLink.EndTrafficNode IsNot Nothing Then
                        upstreamNodes.Add(connector.UpstreamLink.EndTrafficNode)
                    ElseIf connector.UpstreamTrafficstream IsNot Nothing AndAlso connector.UpstreamTrafficstream.ParentArm.EndTrafficNode IsNot Nothing AndAlso Not upstreamNodes.Contains(connector.UpstreamTrafficstream.ParentArm.EndTrafficNode) Then
                        upstreamNodes.Add(connector.UpstreamTrafficstream.ParentArm.EndTrafficNode)
                    End If
                End While
            Finally
                If connectorEnumerator IsNot Nothing Then
                    connectorEnumerator.Dispose()
                End If
            End Try
        End If
        ' The start node is the last collected node. For upstream links ending at nodes N1 and N2,
        ' enumerated in that order, N2 is used; with nothing collected, the start node stays
        ' Nothing.
        Dim chosenNode As TrafficNodeDiagram = Nothing
        Dim lastNode As TrafficNodeDiagram = Nothing
        Dim upstreamNodeEnumerator As List(Of TrafficNodeDiagram).Enumerator = Nothing
        Try
            upstreamNodeEnumerator = upstreamNodes.GetEnumerator()
            While upstreamNodeEnumerator.MoveNext()
                lastNode = upstreamNodeEnumerator.Current
            End While
        Finally
            upstreamNodeEnumerator.Dispose()
        End Try

        If chosenNode Is Nothing Then
            chosenNode = lastNode
        End If
        ' A start node that is already set is never replaced, and the link joins that node's
        ' downstream list only once.
        If chosenNode IsNot Nothing And Me._startTrafficNode Is Nothing Then
            Me._startTrafficNode = chosenNode
            If Not Me.StartTrafficNode.DownstreamLinks.Contains(Me) Then
                Me.StartTrafficNode.AddDownstreamLink(Me)
            End If
        End If
        ' A minor link sharing a different major link adopts that link's stopline and registers
        ' with it. This relies on the major's stopline, which stage 0 creates for any link that is
        ' not sharing another link.
        If Me._sharedMajorLink IsNot Nothing AndAlso Not Me._sharedMajorLink.Equals(Me) Then
            Me._stopline = Me._sharedMajorLink.stopline
            If Me._stopline IsNot Nothing Then
                Me._stopline.AddLink(Me)
            End If
        End If
        ' Fallback so the link always ends up with a stopline, for example when the shared major
        ' link had none yet.
        If Me._stopline Is Nothing Then
            Me._stopline = New JunctionNode(Me.DiagramDataTransyt, Me)
        End If
    End Sub

    ''' <summary>
    ''' Refreshes only the bend positions, without the child recalculation done in OnRecalculated.
    ''' </summary>
    Public Sub UpdateLineGeometry()
        Me.line.RefreshBendPositions()
    End Sub

End Class
End Namespace
