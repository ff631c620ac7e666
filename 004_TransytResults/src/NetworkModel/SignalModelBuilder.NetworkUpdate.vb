' Builds the simulation network for one time segment from data-model links, in passes whose order
' matters. Stoplines are created first, so that each approach can find its stopline. Next comes
' one approach per link, then the link-to-link sources, which need every approach in place. The
' give-way, visibility and walk-on-red updates follow; they read the shared lookup dictionaries,
' including the downstream lists filled by the source pass. Initialize receives the finished
' pieces last, and the helper functions below build single stoplines, approaches and stream source
' lists.
Imports TRANSYTDataModel.TRANSYTData

Namespace NetworkModel
Partial Friend Class SignalModelBuilder

    ''' <summary>
    ''' Builds the network's stoplines, approaches and sources from the given links for one time
    ''' segment, adds the give-way, visibility and walk-on-red data, and loads it all into the
    ''' network. Identical links are merged only when the network is minimised (observechildren),
    ''' and then never those named in selectednodeids.
    ''' </summary>
    Private Shared Sub UpdateTRANSYTNetworkFromTRANSYTData(ByVal network As SignalizedNetwork, ByVal transytdata As TRANSYTDATA, ByVal ilinks As ICollection(Of ILink), ByVal observechildren As Boolean, ByVal selectednodeids As ICollection(Of String), ByVal timesegment As Integer)

        ' Keyed by stopline ID, so several links with the same ID (one stream's path segments, or
        ' minor shared links under their major link) share one CtmLink.
        Dim stoplines As New Dictionary(Of String, CtmLink)
        Dim approaches As New Dictionary(Of String, Approach)
        ' Maps each stopline back to the first link that created it, which is the link its data
        ' came from.
        Dim created_stoplines As New Dictionary(Of CtmLink, ILink)
        Dim created_approaches As New Dictionary(Of Approach, ILink)
        ' Maps each data link to its approach; source creation and the later updates use it to
        ' turn data links into model objects.
        Dim link_conv_reverse As New Dictionary(Of ILink, Approach)
        ' Each stopline's approaches, filled in the second pass.
        Dim links_by_stream As New Dictionary(Of CtmLink, List(Of Approach))
        ' Maps a traffic stream to the stopline of its first path segment.
        Dim traffic_stream_lookup As New Dictionary(Of TrafficStream, CtmLink)
        ' For each approach, the approaches it feeds, filled from the sources that are created.
        Dim downstream_links As New Dictionary(Of Approach, List(Of Approach))

        ' Stoplines: the first link that stops at each one gives its data.
        For Each link As ILink In ilinks
            ' Example: two path segments of one stream both give "arm/stream", so only the first
            ' creates the stopline and the second just reuses it.
            Dim stoplineId As String = SignalizedNetwork.GetStoplineId(link)
            If Not stoplines.ContainsKey(stoplineId) Then
                Dim stopline As CtmLink = CreateStopline(network, link, stoplineId)
                stoplines.Add(stoplineId, stopline)
                created_stoplines.Add(stopline, link)
                links_by_stream.Add(stopline, New List(Of Approach))
            End If
            ' Only path segments record their stream, and ContainsKey keeps the first segment's
            ' stopline.
            If TypeOf link Is PathSegmentsPathSegment Then
                Dim stream As TrafficStream = Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TrafficStream)(link)
                If Not traffic_stream_lookup.ContainsKey(stream) Then traffic_stream_lookup.Add(stream, stoplines(stoplineId))
            End If
        Next

        ' Approaches: one for each link, each with its entry source.
        For Each link As ILink In ilinks
            ' The first pass added an entry for every link's stopline ID, so this lookup finds
            ' one.
            Dim stopline As CtmLink = stoplines(SignalizedNetwork.GetStoplineId(link))
            Dim approach As Approach = CreateApproach(network, link, stopline, timesegment)
            ' Dictionary.Add throws ArgumentException on a repeated key, so approach IDs must be
            ' unique within ilinks.
            approaches.Add(approach.Id, approach)
            created_approaches.Add(approach, link)
            link_conv_reverse.Add(link, approach)
            links_by_stream(stopline).Add(approach)
            downstream_links.Add(approach, New List(Of Approach))
            ' Each approach gets its default entry source from its own link's sources before any
            ' link-to-link source exists.
            approach.SetDefaultSource(CreateEntrySource(network, link.Sources, Nothing, approach))
        Next

        ' Sources between approaches; uniform sources are part of each approach's uniform flow.
        Dim sources As New List(Of LinkSource)
        For Each link As ILink In ilinks
            For Each node_source As ILinkSource In link.Sources.Source
                Dim upstreamLinks As New List(Of ILink)
                ' Other source types leave upstreamLinks empty and make no LinkSource; uniform
                ' sources are counted instead in CreateApproach.
                Select Case node_source.SourceType.Value
                    Case TransytResults.SourceTypeProperty.SourceTypeKind.Link
                        If TypeOf link Is EntryLink Or TypeOf link Is ExitLink Then
                            ' A crossing side's links are fed only by other sides' links (as the
                            ' connection index matches them), which the network's links do not hold.
                            upstreamLinks.AddRange(ilinks.Where(Function(upstream) (TypeOf upstream Is EntryLink Or TypeOf upstream Is ExitLink) AndAlso DirectCast(upstream, Core.IUniquelyIdentified).UniqueID.Value = node_source.SourceLink.Value))
                        Else
                            ' Searches the whole data network, so the found link need not be one
                            ' of ilinks.
                            upstreamLinks.Add(transytdata.Network.FindLink(node_source.SourceLink.Value))
                        End If
                    Case TransytResults.SourceTypeProperty.SourceTypeKind.TrafficStream
                        ' May give no links, one link or several.
                        upstreamLinks.AddRange(FindStreamSourceLinks(transytdata, link, node_source.SourceTrafficStream.Value, ilinks))
                End Select
                For Each upstreamLink As ILink In upstreamLinks
                    Dim source As LinkSource = CreateLinkSourceForLinks(network, node_source, link, upstreamLink, link_conv_reverse, timesegment)
                    If source IsNot Nothing Then
                        sources.Add(source)
                        ' Records that the upstream approach feeds the downstream one; the
                        ' give-way update reads these lists. The upstream approach must be one
                        ' built above, or the lookup throws KeyNotFoundException.
                        downstream_links(source._upstreamLink).Add(source._downstreamLink)
                    End If
                Next
            Next
        Next

        For Each approach As Approach In approaches.Values
            ' The approach's own data link, found through created_approaches, decides whether it
            ' is give-way.
            If created_approaches(approach).IsGiveWay.Value Then
                UpdateGiveWayData(transytdata, created_approaches, link_conv_reverse, traffic_stream_lookup, approach, links_by_stream, downstream_links)
            End If
        Next

        For Each stopline As CtmLink In stoplines.Values
            ' Visibility restrictions apply only to give-way stoplines, while the walk-on-red
            ' update below runs for every stopline.
            If stopline._isGiveway Then
                UpdateVisibilityRestriction(created_stoplines, link_conv_reverse, traffic_stream_lookup, stopline)
            End If
            UpdateWalkOnRedData(created_stoplines, link_conv_reverse, traffic_stream_lookup, stopline)
        Next

        Dim linksToIgnoreInMergeTests As ICollection(Of String) = selectednodeids
        If Not observechildren Then
            linksToIgnoreInMergeTests = New List(Of String)(approaches.Keys)
        End If

        ' Initialize runs only after all the updates above have changed the approaches and
        ' stoplines.
        network.Initialize(approaches, stoplines, sources, linksToIgnoreInMergeTests)

    End Sub

    ''' <summary>
    ''' The links a traffic-stream source draws from. A path segment fed from its own stream is fed
    ''' by that stream's feeder; otherwise the upstream stream's segment on the same path is taken,
    ''' or, without one, every segment of that stream.
    ''' </summary>
    Private Shared Function FindStreamSourceLinks(ByVal transytdata As TRANSYTDATA, ByVal link As ILink, ByVal streamId As String, ByVal ilinks As ICollection(Of ILink)) As List(Of ILink)
        Dim result As New List(Of ILink)
        Dim stream As TrafficStream = transytdata.Network.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(streamId))
        ' An unknown stream ID gives an empty list, so the source adds no upstream link.
        If stream Is Nothing Then Return result
        Dim ownStream As TrafficStream = Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TrafficStream)(link)
        ' The source names the link's own stream.
        If stream.Equals(ownStream) And TypeOf link Is PathSegmentsPathSegment Then
            ' Feeders not in ilinks are dropped.
            result.AddRange(stream.PathSegmentsFeeder.PathSegments.Cast(Of ILink)().Where(Function(feeder) ilinks.Contains(feeder)))
            Return result
        End If
        ' The match below compares bare unique IDs, not three-part approach IDs. Example: link "2"
        ' with stream segments "1", "2" and "3" all in ilinks takes only "2"; if only "1" and "3"
        ' are present, it takes both.
        Dim segments As List(Of ILink) = stream.PathSegments.PathSegments.Cast(Of ILink)().Where(Function(segment) ilinks.Contains(segment)).ToList()
        Dim linkId As String = DirectCast(link, Core.IUniquelyIdentified).UniqueID.Value
        Dim samePath As ILink = segments.FirstOrDefault(Function(segment) DirectCast(segment, Core.IUniquelyIdentified).UniqueID.Value = linkId)
        If samePath IsNot Nothing Then
            result.Add(samePath)
        Else
            result.AddRange(segments)
        End If
        Return result
    End Function

    Private Shared Function CreateStopline(ByVal network As SignalizedNetwork, ByVal link As ILink, ByVal stoplineId As String) As CtmLink
        Dim modelling As TransytResults.ILinkTraffic = link.Modelling

        ' Stays Nothing for links that are not signal controlled.
        Dim phase As SignalControl.CompositeController = Nothing
        If link.IsSignalControlled.Value Then
            ' The first phase is always taken from the link's controller stream, and a second
            ' phase from the same controller is added only when Phase2Enabled is set.
            Dim controller As SignalControl.ControllerStreamModel = network.signals.ControllerStreams(link.Signals.ControllerStream.Value)
            Dim phases As New List(Of SignalControl.ControllerStreamPhase)
            phases.Add(controller.Phases(link.Signals.Phase.Value))
            If link.Signals.Phase2Enabled.Value Then
                phases.Add(controller.Phases(link.Signals.Phase2.Value))
            End If
            phase = New SignalControl.CompositeController(phases)
        End If

        Dim flares As New List(Of StorageFlow)
        For Each flare As TransytResults.IFlare In link.Flares.Flare
            flares.Add(CreateStorageFlow(flare, network))
        Next

        ' The random parameter: none for uniform arrivals, one for random arrivals, otherwise the
        ' value given.
        Dim randomParameter As Double = modelling.Advanced.RandomParameter.Value
        ' Any other type keeps the entered value.
        Select Case modelling.Advanced.TypeOfRandomParameter.Value
            Case TransytResults.RandomParameterSetting.RandomParameterType.Uniform
                randomParameter = 0.0
            Case TransytResults.RandomParameterSetting.RandomParameterType.Random
                randomParameter = 1.0
        End Select

        ' No queue storage entered (0): each lane stores the stream's length over the PCU length, as
        ' the lane simulation takes it.
        Dim storage As MeasureModel.Occupancy = modelling.MaxQueueStorage.Value
        ' Example: 100 m with a 5 m PCU length and 2 lanes gives 40; a link with no lanes counts
        ' as one lane.
        If storage.value = 0 Then storage = New MeasureModel.Occupancy(link.Length.Value.metre / network.PcuLength.metre * Math.Max(1, link.Lanes.Lane.Count()))

        ' CTM gives Mixed, CPDM gives Uncontrolled, and any other value keeps Signal.
        Dim modelType As SideKind = SideKind.Signal
        Select Case modelling.TrafficModelActive.Value
            Case MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM
                modelType = SideKind.Mixed
            Case MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CPDM
                modelType = SideKind.Uncontrolled
        End Select

        ' Arguments are passed by position, so their order must match the CtmLink constructor. The
        ' pedestrian flag is set only for Pedestrian traffic, and vehicle-in-service only when it
        ' is Included.
        Return New CtmLink(network, stoplineId,
                           link.HasRestrictedFlow.Value,
                           link.IsSignalControlled.Value,
                           link.IsGiveWay.Value,
                           link.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.Pedestrian,
                           storage,
                           link.Length.Value,
                           modelling.Advanced.InitialQueue.Value,
                           link.SaturationFlow.Value,
                           link.CellSaturationFlow.Value,
                           phase,
                           modelling.HasQueueLimit.Value,
                           modelling.QueueLimit.Value,
                           modelling.HasDegreeOfSaturationLimit.Value,
                           modelling.DegreeOfSaturationLimit.Value,
                           flares,
                           modelling.Advanced.VehicleInService.Value = TransytResults.VehicleInServiceInclusionSetting.InclusionState.Included,
                           randomParameter,
                           modelType,
                           False,
                           link.EnableTrafficTurningOnRed.Value,
                           link.TrafficTurningFlowOnRed.Value)
    End Function

    ''' <summary>
    ''' An approach carries the link's flow for the time segment, all of it entering evenly over the
    ''' cycle when nothing upstream feeds it; its uniform flow is the flow of its uniform sources.
    ''' Weightings are percentages.
    ''' </summary>
    Private Shared Function CreateApproach(ByVal network As SignalizedNetwork, ByVal link As ILink, ByVal stopline As CtmLink, ByVal timesegment As Integer) As Approach
        Dim modelling As TransytResults.ILinkTraffic = link.Modelling

        ' Stays zero when the link has no flow input for this time segment.
        Dim flow As Cpdm.Units.FlowRate = Cpdm.Units.FlowRate.Zero
        Dim flowInput As TransytResults.IFlowInput = GetFlowForTimeSegment(link, timesegment)
        If flowInput IsNot Nothing Then
            flow = New Cpdm.Units.FlowRate(flowInput.TotalFlowPCU.Value, flowInput.PCUFactor.Value)
        End If

        ' Adds up every uniform source that has a flow for the segment; sources of other types add
        ' nothing.
        Dim uniformFlow As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
        For Each node_source As ILinkSource In link.Sources.Source
            If node_source.SourceType.Value = TransytResults.SourceTypeProperty.SourceTypeKind.Uniform Then
                Dim sourceFlow As TransytResults.IFlowInput = GetSourceFlowForTimeSegment(node_source, timesegment)
                If sourceFlow IsNot Nothing Then
                    uniformFlow = FrameworkModelUnits.Flow.UnitFlowPCU.Add(uniformFlow, sourceFlow.TotalFlowPCU.Value)
                End If
            End If
        Next

        Dim entryFlows As New List(Of FrameworkModelUnits.Flow.UnitFlowPCU)
        ' The same PCU value is repeated for each of TimeSteps steps; with zero steps the pattern
        ' is empty.
        For timestep As Integer = 0 To network.TimeSteps - 1
            entryFlows.Add(flow.pcu)
        Next

        ' The results flag is the negation of ExcludeFromResultsCalculation. Example: a stop
        ' weighting of 100 becomes 1.0, and 50 becomes 0.5.
        Return New Approach(network, stopline, SignalizedNetwork.GetLinkId(link), flow, New FlowPattern(entryFlows), uniformFlow,
                            link.Length.Value,
                            modelling.ExcessQueuePenalty.Value,
                            modelling.ExcessDegreeOfSaturationPenalty.Value,
                            modelling.LowDegreeOfSaturationPenalty.Value,
                            Not modelling.ExcludeFromResultsCalculation.Value,
                            modelling.StopWeighting.Value / 100.0,
                            modelling.DelayWeighting.Value / 100.0,
                            link.IncludeInTxC.Value,
                            link.FirstDetectorLocation.Value)
    End Function

End Class
End Namespace
