' Rebuilds the path segments of every traffic stream in the network from the paths of the OD
' matrices. BuildPathSegments first clears all existing segments. For each path and vehicle type
' that carries at least 1 pcu/hour in some time segment, it walks the path's items and calls
' CreateNewStreamTypeLinkWithSource once for each item that is a traffic-stream id. That call
' copies the stream's settings and the path's per-time-segment flows into a new segment and takes
' give-way data from the neighbouring items. Segments left without a source are then fed through a
' feeder segment built by CreateNewPathSegment, and streams that still have no segment get a
' zero-flow "Blank" one. Each flow dictionary passed between these methods must hold a key for
' every time segment from 1 to the segment count.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports FrameworkModelUnits
Imports FrameworkModelUnits.Flow
Imports Utilities
Imports TransytResults
Imports Animation
Imports App.TransytHelpers
Imports Cpdm.Units
Imports MeasureModel

Namespace TRANSYT.Model.TrafficStreams
''' <summary>
''' Stateless helper: every member is Shared and works only on the data file passed in, so repeated
''' calls to BuildPathSegments rebuild the same result from the current network.
''' </summary>
Public Class ConvertTrafficStreamsToPathSegments

#Region "Street Stream Creation"
    ''' <summary>
    ''' Builds one feeder segment under the stream's PathSegmentsFeeder, with unique id "Feeder",
    ''' neutral modelling values and one source for each name in sources. It then gives each segment
    ''' in newPathSegments a source that points back at this stream. dictPcuFlowIn is indexed for
    ''' time segments 1..N, so a missing key raises KeyNotFoundException. BuildPathSegments calls
    ''' this only when sources is non-empty.
    ''' </summary>
    Private Shared Sub CreateNewPathSegment(dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt, stream As TRANSYTDataModel.TRANSYTData.TrafficStream, newPathSegments As List(Of TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment), sources As List(Of String), dictPcuFlowIn As Dictionary(Of Integer, FlowRate), vehicleKind As VehicleType)
        Dim StreamPathSegments As PathSegmentsFeeder = stream.PathSegmentsFeeder
        ' The new node is created already attached to the stream's feeder collection, so it
        ' becomes part of the data tree before any of its values are set.
        Dim feederPathSegment = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of FeederPathSegment)(dataFileTransyt, StreamPathSegments, True, False)

        ' Captured once so that every back-link added at the end of this method names the same
        ' stream.
        Dim traffStreamNameSource As ArmTrafficStreamId = stream.DisplayID

        ' Conflicts are removed one at a time through First until the collection is empty, because
        ' removing items inside a For Each over the same collection would break its enumerator;
        ' the feeder must start with no give-way conflicts.
        While feederPathSegment.GiveWayData.Conflicts.Count > 0
            DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFileTransyt, feederPathSegment.GiveWayData.Conflicts.First, True)
        End While
        feederPathSegment.IsMinorShared.Value = False
        feederPathSegment.MajorLink.Value = ""

        Dim numberOfTimeSegments As Integer = dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments
        ' Aligns the results items with the current number of time segments before any per-segment
        ' values are written below.
        TimeSegmentAligner.SyncTimeSegmentItems(Of ResultsNode)(feederPathSegment, numberOfTimeSegments, False, False)

        feederPathSegment.UniqueID.Value = "Feeder"
        feederPathSegment.HasRestrictedFlow.Value = False
        feederPathSegment.SaturationFlow.Value = stream.SaturationFlow.Value
        feederPathSegment.CellSaturationFlow.Value = stream.CellSaturationFlow.Value

        feederPathSegment.Modelling.TrafficModel.Value = stream.Modelling.TrafficModel.Value
        feederPathSegment.Modelling.TrafficModelActive.Value = stream.Modelling.TrafficModelActive.Value
        If (feederPathSegment.Modelling.TrafficModelActive.Value = MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CPDM) Then ' for convenience, if cpdm, then turn to pdm
            feederPathSegment.Modelling.TrafficModelActive.Value = MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.PDM
        End If

        ' Fixed length and no signal, node or give-way settings, so the feeder takes only the
        ' stream's saturation flows, traffic model and dispersal values and not its geometry or
        ' control.
        feederPathSegment.Length.Value = New UnitDistance(1.0, Phase.Metre)
        feederPathSegment.IsSignalControlled.Value = False
        feederPathSegment.Signals.ControllerStream.Value = ""
        feederPathSegment.Signals.Phase.Value = ""
        feederPathSegment.Signals.Phase2Enabled.Value = False
        feederPathSegment.Signals.Phase2.Value = ""
        feederPathSegment.TrafficNode.Value = ""
        feederPathSegment.IsGiveWay.Value = False

        feederPathSegment.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Normal
        feederPathSegment.Flows.ProfileType.Value = ProfileTypeSetting.ProfileType.Direct

        ' A flow entry is created for any time segment that lacks one, so the indexer below never
        ' returns Nothing. TotalFlow is zeroed while PCU, vehicle flow and PCU factor come from
        ' the dictionary; if unfed segments carried 100 and 50 pcu/h in segment 2, the feeder gets
        ' 150.
        For timeSegment = 1 To dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments

            If feederPathSegment.Flows(timeSegment) Is Nothing Then
                Dim feederPathSegmentFlowData As New TimeSegmentFlow(feederPathSegment.Flows)
                feederPathSegmentFlowData.AttTimesegment.Value = timeSegment
                feederPathSegment.Flows.Flowss.Add(feederPathSegmentFlowData)
            End If

            feederPathSegment.Flows(timeSegment).TotalFlow.Value = FlowValue.Zero
            feederPathSegment.Flows(timeSegment).TotalFlowPCU.Value = dictPcuFlowIn(timeSegment).pcu
            feederPathSegment.Flows(timeSegment).TotalFlowVeh.Value = dictPcuFlowIn(timeSegment).veh
            feederPathSegment.Flows(timeSegment).PCUFactor.Value = dictPcuFlowIn(timeSegment).PcuFactor
        Next

        feederPathSegment.Modelling.Advanced.InitialQueue.Value = Occupancy.Zero
        feederPathSegment.Modelling.Advanced.NormalDispersalCoefficient.Value = stream.Normal.Advanced.NormalDispersalCoefficient.Value
        feederPathSegment.Modelling.Advanced.NormalDispersalType.Value = stream.Normal.Advanced.NormalDispersalType.Value
        feederPathSegment.Modelling.Advanced.NormalTravelTimeCoefficient.Value = stream.Normal.Advanced.NormalTravelTimeCoefficient.Value
        feederPathSegment.Modelling.Advanced.RandomParameter.Value = stream.Modelling.Advanced.RandomParameter.Value
        feederPathSegment.Modelling.Advanced.TypeOfRandomParameter.Value = stream.Modelling.Advanced.TypeOfRandomParameter.Value
        feederPathSegment.Modelling.Advanced.TypeOfVehicleInService.Value = stream.Modelling.Advanced.TypeOfVehicleInService.Value
        feederPathSegment.Modelling.Advanced.VehicleInService.Value = stream.Modelling.Advanced.VehicleInService.Value
        feederPathSegment.Modelling.Advanced.AutoCycleTime.Value = False
        feederPathSegment.Modelling.Advanced.CycleTime.Value = stream.Modelling.Advanced.CycleTime.Value

        ' Zero stop and delay weightings together with ExcludeFromResultsCalculation keep the
        ' feeder out of the result totals, and all queue and degree-of-saturation limits are
        ' switched off.
        feederPathSegment.Modelling.StopWeighting.Value = 0
        feederPathSegment.Modelling.DelayWeighting.Value = 0
        feederPathSegment.Modelling.ExcludeFromResultsCalculation.Value = True
        feederPathSegment.Modelling.MaxQueueStorage.Value = Occupancy.Zero
        feederPathSegment.Modelling.HasQueueLimit.Value = False
        feederPathSegment.Modelling.QueueLimit.Value = Occupancy.Zero
        feederPathSegment.Modelling.ExcessQueuePenalty.Value = 0.0
        feederPathSegment.Modelling.HasDegreeOfSaturationLimit.Value = False
        feederPathSegment.Modelling.DegreeOfSaturationLimit.Value = 0
        feederPathSegment.Modelling.ExcessDegreeOfSaturationPenalty.Value = 0.0
        feederPathSegment.Modelling.LowDegreeOfSaturationPenalty.Value = 0.0
        feederPathSegment.Flares.Flares.Clear()
        feederPathSegment.IncludeInTxC.Value = False

        ' Each name in sources becomes one source item; names containing the stream-id separator
        ' are recorded as traffic-stream sources and all others as link sources.
        For Each source In sources

            Dim pathSegmentSource = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of SourceItem)(dataFileTransyt, feederPathSegment.Sources, True, False)

            If ArmTrafficStreamId.HasSeparator(source) Then
                pathSegmentSource.SourceType.Value = SourceTypeProperty.SourceTypeKind.TrafficStream
                pathSegmentSource.SourceLink.Value = ""
                pathSegmentSource.SourceTrafficStream.Value = source
            Else
                pathSegmentSource.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link
                pathSegmentSource.SourceLink.Value = source
                pathSegmentSource.SourceTrafficStream.Value = ""
            End If
            pathSegmentSource.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal
            ' Fixed timing values, not read from the stream; the flows of these sources are zero
            ' with a PCU factor of 1.0, so the feeder's own flow comes only from dictPcuFlowIn.
            pathSegmentSource.CruiseTime.Value = 1.0
            pathSegmentSource.CruiseSpeed.Value = New Speed(99.0, SpeedUnit.KilometresPerHour)
            pathSegmentSource.StationaryTime.Value = 5.0
            pathSegmentSource.FreeRunningSpeed.Value = New Speed(15.0, SpeedUnit.KilometresPerHour)
            pathSegmentSource.ProfileType.Value = ProfileTypeSetting.ProfileType.Direct
            For timeSegment = 1 To dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments
                If pathSegmentSource(timeSegment) Is Nothing Then
                    Dim FlowDatas As New FlowsGroup(pathSegmentSource)
                    FlowDatas.AttTimesegment.Value = timeSegment
                    pathSegmentSource.Flowss.Add(FlowDatas)
                End If
                pathSegmentSource(timeSegment).TotalFlow.Value = FlowValue.Zero
                pathSegmentSource(timeSegment).TotalFlowPCU.Value = UnitFlowPCU.Zero
                pathSegmentSource(timeSegment).TotalFlowVeh.Value = VehicleFlowRate.Zero
                pathSegmentSource(timeSegment).PCUFactor.Value = 1.0
            Next
        Next

        ' Each unfed path segment receives a source pointing at this stream, whose feeder now
        ' carries the summed flow. Cruise time, speeds and traffic type are copied from that
        ' segment's own Entry values.
        For Each p In newPathSegments

            Dim sources2 = p.Sources
            Dim source2 = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegmentSourcesSource)(dataFileTransyt, sources2, True, False)
            source2.SourceType.Value = SourceTypeProperty.SourceTypeKind.TrafficStream
            source2.SourceLink.Value = ""
            source2.SourceTrafficStream.Value = traffStreamNameSource.ToString()

            source2.CruiseTime.Value = p.Sources.Entry.CruiseTime.Value
            source2.CruiseSpeed.Value = p.Sources.Entry.CruiseSpeed.Value
            source2.StationaryTime.Value = p.Sources.Entry.StationaryTime.Value
            source2.FreeRunningSpeed.Value = p.Sources.Entry.FreeRunningSpeed.Value
            source2.SourceTrafficType.Value = sources2.Entry.SourceTrafficType.Value
            source2.ProfileType.Value = ProfileTypeSetting.ProfileType.Direct

            For timeSegment = 1 To dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments

                If source2(timeSegment) Is Nothing Then
                    Dim flowData As New PathSegmentFlows(source2)
                    flowData.AttTimesegment.Value = timeSegment
                    source2.Flowss.Add(flowData)
                End If
                source2(timeSegment).TotalFlow.Value = FlowValue.Zero
                ' Every segment in newPathSegments receives the full summed flow, not its own
                ' part: with unfed segments of 100 and 50 pcu/h, both new sources carry 150.
                source2(timeSegment).TotalFlowPCU.Value = dictPcuFlowIn(timeSegment).pcu
                source2(timeSegment).TotalFlowVeh.Value = dictPcuFlowIn(timeSegment).veh
                source2(timeSegment).PCUFactor.Value = dictPcuFlowIn(timeSegment).PcuFactor
            Next

        Next

    End Sub

    ''' <summary>
    ''' Appends one path segment to the stream named by streamTypeLink. Its id is the path id
    ''' streamUI prefixed with the vehicle type, and its flows come from dictPcuFlowIn. pathItem is
    ''' the preceding path item and becomes the segment's source; postpathItem is the following item
    ''' and selects which give-way movements are copied. Either may be Nothing at the ends of a
    ''' path.
    ''' </summary>
    Private Shared Sub CreateNewStreamTypeLinkWithSource(dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt, streamUI As String, ByVal dictPcuFlowIn As Dictionary(Of Integer, FlowRate), pathItem As String, streamTypeLink As String, postpathItem As String, vehicleKind As VehicleType)

        Dim closedStreamUniqueId = New ArmTrafficStreamId(streamTypeLink)
        ' The stream found here is used without a check, so streamTypeLink must name an existing
        ' traffic stream in the network.
        Dim newTrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream = dataFileTransyt.TransytData.Network.FindTrafficStream(closedStreamUniqueId)
        Dim closedNetwork As PathSegmentCollection = newTrafficStream.PathSegments

        Dim mainFeederPathSegment = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment)(dataFileTransyt, closedNetwork, True, False)

        ' Any give-way conflicts on the new segment are cleared so that UpdateGiveWayData later
        ' adds only the conflicts copied from this stream.
        While mainFeederPathSegment.GiveWayData.Conflicts.Count > 0
            DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFileTransyt, mainFeederPathSegment.GiveWayData.Conflicts.First, True)
        End While

        ' The count includes the segment just attached, so a count of 1 means this is the stream's
        ' first segment. Only the first segment is the major one and carries the queue and
        ' saturation limits.
        Dim isFirstPath As Boolean = closedNetwork.PathSegments.Count = 1
        If isFirstPath Then ' then first path.. so no need for give way
            mainFeederPathSegment.IsMinorShared.Value = False
            mainFeederPathSegment.MajorLink.Value = ""
        Else
            ' get give way from first single path
            mainFeederPathSegment.IsMinorShared.Value = True
            ' Later segments take as their major link the unique id of the first segment on the
            ' stream that is not minor shared. For segments A, B, C created in that order, A is
            ' not shared and B and C both get MajorLink = A's id.
            mainFeederPathSegment.MajorLink.Value = closedNetwork.PathSegments.Select(
                Function(x)
                    Return x
                End Function).Where(
                Function(x)
                    Return x.IsMinorShared.Value = False
                End Function).FirstOrDefault.UniqueID.Value

        End If

        Dim numberOfTimeSegments As Integer = dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments
        ' Aligns the results items with the time segment count before flows are written.
        TimeSegmentAligner.SyncTimeSegmentItems(Of PathSegmentResults)(mainFeederPathSegment, numberOfTimeSegments, False, False)

        ' The tuple holds, in order: source traffic type, stop weighting, delay weighting and
        ' stationary time, all resolved for this path and vehicle type.
        Dim temp = GetStopsDelays(newTrafficStream, streamUI, vehicleKind)

        Dim tsSourceTrafficType As MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType
        Dim stopWeight As Double
        Dim estWeight As Double
        Dim stationaryTime As Double
        tsSourceTrafficType = temp.Item1
        stopWeight = temp.Item2
        estWeight = temp.Item3
        stationaryTime = temp.Item4

        ' Prefixing with the vehicle type keeps the ids distinct when the same path produces
        ' segments for several vehicle types on one stream.
        mainFeederPathSegment.UniqueID.Value = VehicleTypeHelper.PrefixWithVehicleType(streamUI, vehicleKind)
        mainFeederPathSegment.HasRestrictedFlow.Value = newTrafficStream.HasRestrictedFlow.Value
        mainFeederPathSegment.SaturationFlow.Value = newTrafficStream.SaturationFlow.Value
        mainFeederPathSegment.CellSaturationFlow.Value = newTrafficStream.CellSaturationFlow.Value

        mainFeederPathSegment.Modelling.TrafficModel.Value = newTrafficStream.Modelling.TrafficModel.Value
        mainFeederPathSegment.Modelling.TrafficModelActive.Value = newTrafficStream.Modelling.TrafficModelActive.Value
        mainFeederPathSegment.EnableTrafficTurningOnRed.Value = newTrafficStream.EnableTrafficTurningOnRed.Value
        mainFeederPathSegment.TrafficTurningFlowOnRed.Value = newTrafficStream.TrafficTurningFlowOnRed.Value

        mainFeederPathSegment.Length.Value = newTrafficStream.Length.Value
        mainFeederPathSegment.IsSignalControlled.Value = newTrafficStream.IsSignalControlled.Value
        mainFeederPathSegment.Signals.ControllerStream.Value = newTrafficStream.Signals.ControllerStream.Value
        mainFeederPathSegment.Signals.Phase.Value = newTrafficStream.Signals.Phase.Value
        mainFeederPathSegment.Signals.Phase2Enabled.Value = newTrafficStream.Signals.Phase2Enabled.Value
        mainFeederPathSegment.Signals.Phase2.Value = newTrafficStream.Signals.Phase2.Value
        ' The traffic node is read from the stream's grandparent in the data tree, not from the
        ' stream itself.
        mainFeederPathSegment.TrafficNode.Value = newTrafficStream.Parent.Parent.TrafficNode.Value
        mainFeederPathSegment.IsGiveWay.Value = newTrafficStream.IsGiveWay.Value
        mainFeederPathSegment.Flows.ProfileType.Value = ProfileTypeSetting.ProfileType.Direct

        ' Creates any missing flow entry for each time segment, then writes the path's calculated
        ' flow for that segment; TotalFlow is zeroed and only the PCU, vehicle and factor values
        ' carry the flow.
        For timeSegment = 1 To dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments

            If mainFeederPathSegment.Flows(timeSegment) Is Nothing Then
                Dim flowData As New FlowSegment(mainFeederPathSegment.Flows)
                flowData.AttTimesegment.Value = timeSegment
                mainFeederPathSegment.Flows.Flowss.Add(flowData)
            End If

            mainFeederPathSegment.Flows(timeSegment).TotalFlow.Value = FlowValue.Zero
            mainFeederPathSegment.Flows(timeSegment).TotalFlowPCU.Value = dictPcuFlowIn(timeSegment).pcu
            mainFeederPathSegment.Flows(timeSegment).TotalFlowVeh.Value = dictPcuFlowIn(timeSegment).veh
            mainFeederPathSegment.Flows(timeSegment).PCUFactor.Value = dictPcuFlowIn(timeSegment).PcuFactor

        Next

        ' Advanced modelling values, including the bus and tram dispersion, travel-time and
        ' acceleration values, are copied one to one from the stream whatever the vehicle kind.
        mainFeederPathSegment.Modelling.Advanced.InitialQueue.Value = newTrafficStream.Modelling.Advanced.InitialQueue.Value
        mainFeederPathSegment.Modelling.Advanced.NormalDispersalCoefficient.Value = newTrafficStream.Normal.Advanced.NormalDispersalCoefficient.Value
        mainFeederPathSegment.Modelling.Advanced.NormalDispersalType.Value = newTrafficStream.Normal.Advanced.NormalDispersalType.Value
        mainFeederPathSegment.Modelling.Advanced.NormalTravelTimeCoefficient.Value = newTrafficStream.Normal.Advanced.NormalTravelTimeCoefficient.Value
        mainFeederPathSegment.Modelling.Advanced.BusDispersionCoefficient1.Value = newTrafficStream.Buses.Advanced.DispersionCoefficient1.Value
        mainFeederPathSegment.Modelling.Advanced.BusDispersionCoefficient2.Value = newTrafficStream.Buses.Advanced.DispersionCoefficient2.Value
        mainFeederPathSegment.Modelling.Advanced.BusTravelTimeCoefficient1.Value = newTrafficStream.Buses.Advanced.TravelTimeCoefficient1.Value
        mainFeederPathSegment.Modelling.Advanced.BusTravelTimeCoefficient2.Value = newTrafficStream.Buses.Advanced.TravelTimeCoefficient2.Value
        mainFeederPathSegment.Modelling.Advanced.BusAcceleration.Value = newTrafficStream.Buses.Advanced.Acceleration.Value

        mainFeederPathSegment.Modelling.Advanced.TramDispersionCoefficient1.Value = newTrafficStream.Trams.Advanced.DispersionCoefficient1.Value
        mainFeederPathSegment.Modelling.Advanced.TramDispersionCoefficient2.Value = newTrafficStream.Trams.Advanced.DispersionCoefficient2.Value
        mainFeederPathSegment.Modelling.Advanced.TramTravelTimeCoefficient1.Value = newTrafficStream.Trams.Advanced.TravelTimeCoefficient1.Value
        mainFeederPathSegment.Modelling.Advanced.TramTravelTimeCoefficient2.Value = newTrafficStream.Trams.Advanced.TravelTimeCoefficient2.Value
        mainFeederPathSegment.Modelling.Advanced.TramAcceleration.Value = newTrafficStream.Trams.Advanced.Acceleration.Value

        mainFeederPathSegment.Modelling.Advanced.RandomParameter.Value = newTrafficStream.Modelling.Advanced.RandomParameter.Value
        mainFeederPathSegment.Modelling.Advanced.TypeOfRandomParameter.Value = newTrafficStream.Modelling.Advanced.TypeOfRandomParameter.Value
        mainFeederPathSegment.Modelling.Advanced.TypeOfVehicleInService.Value = newTrafficStream.Modelling.Advanced.TypeOfVehicleInService.Value
        mainFeederPathSegment.Modelling.Advanced.VehicleInService.Value = newTrafficStream.Modelling.Advanced.VehicleInService.Value
        mainFeederPathSegment.Modelling.Advanced.AutoCycleTime.Value = False
        mainFeederPathSegment.Modelling.Advanced.CycleTime.Value = newTrafficStream.Modelling.Advanced.CycleTime.Value

        ' CInt rounds half to even: a scaled weighting of 2.5 becomes 2 and 3.5 becomes 4.
        mainFeederPathSegment.Modelling.StopWeighting.Value = CInt(stopWeight)
        mainFeederPathSegment.Modelling.DelayWeighting.Value = CInt(estWeight)
        mainFeederPathSegment.Modelling.ExcludeFromResultsCalculation.Value = newTrafficStream.Modelling.ExcludeFromResultsCalculation.Value
        mainFeederPathSegment.Modelling.MaxQueueStorage.Value = newTrafficStream.Modelling.MaxQueueStorage.Value

        ' update queue limit only for the first path
        If isFirstPath Then
            mainFeederPathSegment.Modelling.HasQueueLimit.Value = newTrafficStream.Modelling.HasQueueLimit.Value
            mainFeederPathSegment.Modelling.QueueLimit.Value = newTrafficStream.Modelling.QueueLimit.Value
            mainFeederPathSegment.Modelling.ExcessQueuePenalty.Value = newTrafficStream.Modelling.ExcessQueuePenalty.Value
            mainFeederPathSegment.Modelling.HasDegreeOfSaturationLimit.Value = newTrafficStream.Modelling.HasDegreeOfSaturationLimit.Value
            mainFeederPathSegment.Modelling.DegreeOfSaturationLimit.Value = newTrafficStream.Modelling.DegreeOfSaturationLimit.Value
            mainFeederPathSegment.Modelling.ExcessDegreeOfSaturationPenalty.Value = newTrafficStream.Modelling.ExcessDegreeOfSaturationPenalty.Value
            mainFeederPathSegment.Modelling.LowDegreeOfSaturationPenalty.Value = newTrafficStream.Modelling.LowDegreeOfSaturationPenalty.Value
        Else
            ' Every segment after the first has its limits and penalties switched off, so the
            ' first segment is the only one on the stream that carries them.
            mainFeederPathSegment.Modelling.HasQueueLimit.Value = False
            mainFeederPathSegment.Modelling.QueueLimit.Value = Occupancy.Zero
            mainFeederPathSegment.Modelling.ExcessQueuePenalty.Value = 0.0
            mainFeederPathSegment.Modelling.HasDegreeOfSaturationLimit.Value = False
            mainFeederPathSegment.Modelling.DegreeOfSaturationLimit.Value = 0
            mainFeederPathSegment.Modelling.ExcessDegreeOfSaturationPenalty.Value = 0.0
            mainFeederPathSegment.Modelling.LowDegreeOfSaturationPenalty.Value = 0.0
        End If

        ' Each flare of the stream is recreated on the segment with the same description, storage
        ' and saturation flow.
        For Each ts2 In newTrafficStream.Flares.Flares
            Dim aflare = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of PathSegmentFlare)(dataFileTransyt, mainFeederPathSegment.Flares, True, False)
            aflare.Description.Value = ts2.Description.Value
            aflare.EffectiveStorage.Value = ts2.EffectiveStorage.Value
            aflare.SaturationFlow.Value = ts2.SaturationFlow.Value
        Next

        ' Chooses which stream source supplies cruise data. For path items [P, S, Q], where S is a
        ' stream id, S's segment uses S's source named P. A segment at the start of a path uses
        ' the stream's first source, and a stream with no sources falls back to its Entry
        ' defaults.
        Dim sourceFirst As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource = Nothing
        If pathItem IsNot Nothing Then
            sourceFirst = newTrafficStream.Sources(pathItem)
        Else
            If newTrafficStream.Sources.Sources.Count > 0 Then ' if path does not have any sources, assign the first source of the traffic stream
                sourceFirst = newTrafficStream.Sources.Sources.First
            End If

        End If

        If sourceFirst IsNot Nothing Then
            mainFeederPathSegment.Sources.Entry.SourceTrafficType.Value = tsSourceTrafficType
            mainFeederPathSegment.Sources.Entry.CruiseTime.Value = sourceFirst.NormalCruiseTime.Value
            mainFeederPathSegment.Sources.Entry.CruiseSpeed.Value = sourceFirst.NormalCruiseSpeed.Value
            mainFeederPathSegment.Sources.Entry.StationaryTime.Value = stationaryTime
            ' Kind0 uses a fixed 15 km/h, Kind1 the bus free-running speed and Kind2 the tram
            ' value; any other kind leaves FreeRunningSpeed as it was.
            Select Case vehicleKind
                Case VehicleType.Kind0
                    mainFeederPathSegment.Sources.Entry.FreeRunningSpeed.Value = New Speed(15.0, SpeedUnit.KilometresPerHour)
                Case VehicleType.Kind1
                    mainFeederPathSegment.Sources.Entry.FreeRunningSpeed.Value = sourceFirst.BusFreeRunningSpeed.Value
                Case VehicleType.Kind2
                    mainFeederPathSegment.Sources.Entry.FreeRunningSpeed.Value = sourceFirst.TramFreeRunningSpeed.Value
            End Select


            mainFeederPathSegment.IncludeInTxC.Value = sourceFirst.IncludeInTxC.Value
            mainFeederPathSegment.FirstDetectorLocation.Value = newTrafficStream.FirstDetectorLocation.Value
        Else
            mainFeederPathSegment.Sources.Entry.SourceTrafficType.Value = tsSourceTrafficType
            mainFeederPathSegment.Sources.Entry.CruiseTime.Value = newTrafficStream.Sources.Entry.NormalCruiseTime.Value
            mainFeederPathSegment.Sources.Entry.CruiseSpeed.Value = newTrafficStream.Sources.Entry.NormalCruiseSpeed.Value
            mainFeederPathSegment.Sources.Entry.StationaryTime.Value = stationaryTime
            Select Case vehicleKind
                Case VehicleType.Kind0
                    mainFeederPathSegment.Sources.Entry.FreeRunningSpeed.Value = New Speed(15.0, SpeedUnit.KilometresPerHour)
                Case VehicleType.Kind1
                    mainFeederPathSegment.Sources.Entry.FreeRunningSpeed.Value = newTrafficStream.Sources.Entry.BusFreeRunningSpeed.Value
                Case VehicleType.Kind2
                    mainFeederPathSegment.Sources.Entry.FreeRunningSpeed.Value = newTrafficStream.Sources.Entry.TramFreeRunningSpeed.Value
            End Select

            mainFeederPathSegment.IncludeInTxC.Value = newTrafficStream.Sources.Entry.IncludeInTxC.Value
            mainFeederPathSegment.FirstDetectorLocation.Value = newTrafficStream.FirstDetectorLocation.Value
        End If

        ' pathItem : if traffic stream is a path segment in this path, update data..
        If pathItem IsNot Nothing Then
            ' Only a segment with a preceding path item gets an explicit source here. A segment at
            ' the start of a path stays without sources and is later fed by CreateNewPathSegment
            ' in BuildPathSegments.
            Dim pathSegmentSource = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegmentSourcesSource)(dataFileTransyt, mainFeederPathSegment.Sources, True, False)
            ' Names containing the stream-id separator become traffic-stream sources and other
            ' names become link sources, matching the rule used for feeder sources.
            If ArmTrafficStreamId.HasSeparator(pathItem) Then
                Dim a = newTrafficStream.Sources(pathItem)
                pathSegmentSource.SourceType.Value = SourceTypeProperty.SourceTypeKind.TrafficStream
                pathSegmentSource.SourceLink.Value = ""
                pathSegmentSource.SourceTrafficStream.Value = pathItem
            Else
                Dim a = newTrafficStream.Sources(pathItem)
                pathSegmentSource.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link
                pathSegmentSource.SourceLink.Value = pathItem
                pathSegmentSource.SourceTrafficStream.Value = ""
            End If

            ' The source copies the Entry values set just above, so the explicit source and the
            ' segment defaults always agree.
            pathSegmentSource.SourceTrafficType.Value = mainFeederPathSegment.Sources.Entry.SourceTrafficType.Value
            pathSegmentSource.CruiseTime.Value = mainFeederPathSegment.Sources.Entry.CruiseTime.Value
            pathSegmentSource.CruiseSpeed.Value = mainFeederPathSegment.Sources.Entry.CruiseSpeed.Value
            pathSegmentSource.StationaryTime.Value = mainFeederPathSegment.Sources.Entry.StationaryTime.Value
            pathSegmentSource.FreeRunningSpeed.Value = mainFeederPathSegment.Sources.Entry.FreeRunningSpeed.Value
            pathSegmentSource.ProfileType.Value = ProfileTypeSetting.ProfileType.Direct

            ' Creates the source's flow entry for each time segment if missing and gives it the
            ' same per-segment flow as the segment itself.
            For timeSegment = 1 To dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments

                If pathSegmentSource(timeSegment) Is Nothing Then
                    Dim flowData As New PathSegmentFlows(pathSegmentSource)
                    flowData.AttTimesegment.Value = timeSegment
                    pathSegmentSource.Flowss.Add(flowData)
                End If

                pathSegmentSource(timeSegment).TotalFlow.Value = FlowValue.Zero
                pathSegmentSource(timeSegment).TotalFlowPCU.Value = dictPcuFlowIn(timeSegment).pcu
                pathSegmentSource(timeSegment).TotalFlowVeh.Value = dictPcuFlowIn(timeSegment).veh
                pathSegmentSource(timeSegment).PCUFactor.Value = dictPcuFlowIn(timeSegment).PcuFactor

            Next
        End If

        ' if give way, update its data
        If newTrafficStream.IsGiveWay.Value Then

            ' Give way data
            Dim prevGiveWay As TrafficStreamGiveWayData = newTrafficStream.GiveWayData
            ' The new segment's give-way data is filled from the stream's give-way data;
            ' SameAsMajorLink is cleared so the segment keeps its own copy.
            Dim givewayData As PathSegmentGiveWayData = mainFeederPathSegment.GiveWayData
            mainFeederPathSegment.IsGiveWay.Value = True
            givewayData.SameAsMajorLink.Value = False
            ' Movement mode copies only the movements whose destination is the next path item, so
            ' a segment at the end of a path copies none. AllTraffic copies the single
            ' all-movements block. Any other mode throws.
            Select Case prevGiveWay.OpposedTraffic.Value
                Case MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement

                    For Each giveWayMovement In prevGiveWay.Movements
                        Dim DestinationTrafficStream = giveWayMovement.DestinationTrafficStream.Value
                        ' When several movements share this destination, each call overwrites the
                        ' capacity values and appends its conflicts, so the last movement's
                        ' capacities remain and all of their conflicts accumulate.
                        If postpathItem IsNot Nothing AndAlso postpathItem = DestinationTrafficStream Then
                            UpdateGiveWay(dataFileTransyt, mainFeederPathSegment, giveWayMovement, newTrafficStream)
                        End If

                    Next
                Case MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic
                    Dim allMovementsData As AllMovements = prevGiveWay.AllMovements
                    UpdateGiveWayAllMovements(dataFileTransyt, mainFeederPathSegment, allMovementsData, newTrafficStream)
                Case Else
                    Throw New Exception("Unknown movement type!")
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Resolves the stop and delay weightings and the stationary time for one vehicle kind. The
    ''' stream's per-kind values are overridden by a per-path entry found by the path id, and both
    ''' weightings are then scaled by the stream's overall weightings read as percentages. Unknown
    ''' kinds throw, so the -1 start values are never returned.
    ''' </summary>
    Private Shared Function GetStopsDelays(stream As TRANSYTDataModel.TRANSYTData.TrafficStream, uniqueIdTrafficStream As String, vehicleKind As VehicleType) As Tuple(Of MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType, Double, Double, Double)

        Dim tsSourceTrafficType As MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType = VehicleTypeHelper.ToSourceTrafficType(vehicleKind)

        ' Overall weightings are percentages, so 50 becomes a factor of 0.5.
        Dim stopWeightGlobal As Double = stream.Modelling.StopWeighting.Value / 100.0
        Dim delayWeightGlobal As Double = stream.Modelling.DelayWeighting.Value / 100.0

        Dim stopWeight As Double = -1
        Dim estWeight As Double = -1
        Dim stationaryTime As Double = -1

        Select Case vehicleKind

            Case VehicleType.Kind0
                stopWeight = stream.Normal.StopWeighting.Value
                estWeight = stream.Normal.DelayWeighting.Value
                ' Kind0 always gets a fixed stationary time of 5, with or without a per-path
                ' entry; Kind1 and Kind2 read it from the bus or tram data.
                stationaryTime = 5

                ' A per-path entry replaces both weightings together, not just one of them.
                Dim normalPerPath As NormalPerPath = stream.Normal.FindPerPath(uniqueIdTrafficStream)
                If normalPerPath IsNot Nothing Then
                    stopWeight = normalPerPath.StopWeighting.Value
                    estWeight = normalPerPath.DelayWeighting.Value
                    stationaryTime = 5
                End If

            Case VehicleType.Kind1
                stopWeight = stream.Buses.StopWeighting.Value
                estWeight = stream.Buses.DelayWeighting.Value
                stationaryTime = stream.Buses.StationaryTime.Value

                Dim busesPerPath As BusesPerPath = stream.Buses.FindPerPath(uniqueIdTrafficStream)
                If busesPerPath IsNot Nothing Then
                    stopWeight = busesPerPath.StopWeighting.Value
                    estWeight = busesPerPath.DelayWeighting.Value
                    stationaryTime = busesPerPath.StationaryTime.Value
                End If

            Case VehicleType.Kind2
                stopWeight = stream.Trams.StopWeighting.Value
                estWeight = stream.Trams.DelayWeighting.Value
                stationaryTime = stream.Trams.StationaryTime.Value

                Dim tramsPerPath As TramsPerPath = stream.Trams.FindPerPath(uniqueIdTrafficStream)
                If tramsPerPath IsNot Nothing Then
                    stopWeight = tramsPerPath.StopWeighting.Value
                    estWeight = tramsPerPath.DelayWeighting.Value
                    stationaryTime = tramsPerPath.StationaryTime.Value
                End If

            Case Else
                Throw New Exception("Invalid Traffic Type")
        End Select


        ' Only the weightings are scaled; stationary time is returned unchanged. For example, a
        ' bus stop weighting of 80 on a stream with StopWeighting 50 gives 80 × 0.5 = 40.
        stopWeight *= stopWeightGlobal
        estWeight *= delayWeightGlobal
        Return New Tuple(Of MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType, Double, Double, Double)(tsSourceTrafficType, stopWeight, estWeight, stationaryTime)

    End Function

    ''' <summary>
    ''' Reads capacities, opposed percentage and conflicts from the stream's all-movements block and
    ''' passes them to UpdateGiveWayData; the rest of the give-way settings come from the stream.
    ''' </summary>
    Private Shared Sub UpdateGiveWayAllMovements(dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt, linkTo As TRANSYTDataModel.TRANSYTData.ILink, givewayFrom As AllMovements, stream As TRANSYTDataModel.TRANSYTData.TrafficStream)
        Dim MaxFlowAtGiveWay As UnitFlowPCU = givewayFrom.MaxFlowAtGiveWay.Value
        Dim MaxFlowAtGiveWayUnopposed As UnitFlowPCU = givewayFrom.MaxFlowAtGiveWayUnopposed.Value     'Get max flow which can proceed unopposed at the given-way (vehicles / hour). This figure may vary with the traffic conditions in each time segment / period
        Dim MaxCongestedCapacity As UnitFlowPCU = givewayFrom.MaxCongestedCapacity.Value          'Get maximum congested capacity (vehicles / hour). This figure may vary with the traffic conditions in each time segment / period
        Dim PercentageOpposed As Integer = givewayFrom.PercentageOpposed.Value              'Get percentage opposed traffic that affects the traffic from which this traffic gives way
        Dim listOfPcuGiveWayData As IEnumerable(Of IConflict) = givewayFrom.Conflicts
        UpdateGiveWayData(dataFileTransyt, linkTo, stream, MaxFlowAtGiveWay, MaxFlowAtGiveWayUnopposed,
                          MaxCongestedCapacity, PercentageOpposed, listOfPcuGiveWayData)
    End Sub

    ''' <summary>
    ''' Same as UpdateGiveWayAllMovements but reads from one movement, which BuildPathSegments
    ''' selects by matching the next path item.
    ''' </summary>
    Private Shared Sub UpdateGiveWay(dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt, linkTo As TRANSYTDataModel.TRANSYTData.ILink, givewayFrom As TRANSYTDataModel.TRANSYTData.Movement, stream As TRANSYTDataModel.TRANSYTData.TrafficStream)
        Dim MaxFlowAtGiveWay As UnitFlowPCU = givewayFrom.MaxFlowAtGiveWay.Value
        Dim MaxFlowAtGiveWayUnopposed As UnitFlowPCU = givewayFrom.MaxFlowAtGiveWayUnopposed.Value     'Get max flow which can proceed unopposed at the given-way (vehicles / hour). This figure may vary with the traffic conditions in each time segment / period
        Dim MaxCongestedCapacity As UnitFlowPCU = givewayFrom.MaxCongestedCapacity.Value          'Get maximum congested capacity (vehicles / hour). This figure may vary with the traffic conditions in each time segment / period
        Dim PercentageOpposed As Integer = givewayFrom.PercentageOpposed.Value              'Get percentage opposed traffic that affects the traffic from which this traffic gives way
        Dim listOfPcuGiveWayData As IEnumerable(Of IConflict) = givewayFrom.Conflicts
        UpdateGiveWayData(dataFileTransyt, linkTo, stream, MaxFlowAtGiveWay, MaxFlowAtGiveWayUnopposed,
                          MaxCongestedCapacity, PercentageOpposed, listOfPcuGiveWayData)
    End Sub

    ''' <summary>
    ''' given way of the traffic stream at the end of the pathsegment is updated from the given way of the traffic stream
    ''' </summary>
    Private Shared Sub UpdateGiveWayData(dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt, linkTo As TRANSYTDataModel.TRANSYTData.ILink, stream As TRANSYTDataModel.TRANSYTData.TrafficStream, maxFlowAtGiveWay As UnitFlowPCU, maxFlowAtGiveWayUnopposed As UnitFlowPCU, maxCongestedCapacity As UnitFlowPCU, percentageOpposed As Integer, listOfPcuGiveWayData As IEnumerable(Of IConflict))

        ' Capacity values come from the arguments, while RR67, storage spaces, turn radius and the
        ' visibility settings always come from the stream's own give-way data.
        Dim prevGiveWay As TrafficStreamGiveWayData = stream.GiveWayData
        Dim givewayData As IConflictHolder = linkTo.GiveWayData
        givewayData.MaxFlowAtGiveWay.Value = maxFlowAtGiveWay
        givewayData.MaxFlowAtGiveWayUnopposed.Value = maxFlowAtGiveWayUnopposed     'Get max flow which can proceed unopposed at the given-way (vehicles / hour). This figure may vary with the traffic conditions in each time segment / period
        givewayData.MaxCongestedCapacity.Value = maxCongestedCapacity          'Get maximum congested capacity (vehicles / hour). This figure may vary with the traffic conditions in each time segment / period
        givewayData.PercentageOpposed.Value = percentageOpposed              'Get percentage opposed traffic that affects the traffic from which this traffic gives way
        givewayData.UseRR67.Value = prevGiveWay.UseRR67.Value  'Set True if RR67 curve is to be used for given-way calculations
        givewayData.NumberOfStorageSpaces.Value = prevGiveWay.NumberOfStorageSpaces.Value
        givewayData.RadiusOfTurn.Value = prevGiveWay.RadiusOfTurn.Value
        givewayData.VisibilityRestricted.Value = prevGiveWay.VisibilityRestricted.Value      'Default value is false, set True to define visibility restriction
        givewayData.VisibilityRestrictedBy.Value = prevGiveWay.VisibilityRestrictedBy.Value   'Set visibility restriction type
        givewayData.VisibilityRestrictedByLink.Value = prevGiveWay.VisibilityRestrictedByLink.Value 'Set the name of the restricting link
        givewayData.VisibilityRestrictedByTrafficStream.Value = prevGiveWay.VisibilityRestrictedByTrafficStream.Value  'Set the name of the restricting stream


        ' Each conflict is appended as a new node and never merged, so the caller must have
        ' cleared earlier conflicts; CreateNewStreamTypeLinkWithSource does this when it creates
        ' the segment.
        For Each pcuGiveWayDataItem In listOfPcuGiveWayData
            Dim ControllingConflict = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of ConflictItem)(dataFileTransyt, givewayData, True, False)

            ControllingConflict.ConflictDuration.Value = pcuGiveWayDataItem.ConflictDuration.Value
            ControllingConflict.ConflictShift.Value = pcuGiveWayDataItem.ConflictShift.Value
            ControllingConflict.ControllingFromTrafficStream.Value = pcuGiveWayDataItem.ControllingFromTrafficStream.Value
            ControllingConflict.ControllingLink.Value = pcuGiveWayDataItem.ControllingLink.Value
            ControllingConflict.ControllingToTrafficStream.Value = pcuGiveWayDataItem.ControllingToTrafficStream.Value
            ControllingConflict.ControllingTrafficStream.Value = pcuGiveWayDataItem.ControllingTrafficStream.Value
            ControllingConflict.ControllingType.Value = pcuGiveWayDataItem.ControllingType.Value
            ControllingConflict.Description.Value = pcuGiveWayDataItem.Description.Value
            ControllingConflict.PercentageOpposing.Value = pcuGiveWayDataItem.PercentageOpposing.Value
            ControllingConflict.SlopeCoefficient.Value = pcuGiveWayDataItem.SlopeCoefficient.Value
            ControllingConflict.UpstreamSignalsVisible.Value = pcuGiveWayDataItem.UpstreamSignalsVisible.Value

        Next

    End Sub
#End Region

#Region "Feeder Pathsegment"
    ''' <summary>
    ''' create a feeder pathsegment if it does not have sources
    ''' </summary>
    ''' <param name="dataFileTransyt"></param>
    Public Shared Sub BuildPathSegments(dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt)

        ' Every stream's segments and feeder segments are cleared first. Without this, a second
        ' run would append duplicates, and no new segment would count as the first on its stream.
        For Each armItem In dataFileTransyt.TransytData.Network.Arms.Arms
            For Each stream In armItem.TrafficStreams.TrafficStreams
                stream.PathSegments.PathSegments.Clear()
                stream.PathSegmentsFeeder.PathSegments.Clear()
            Next
        Next

        Dim listOfSupportedTypeVehicle As List(Of VehicleType)

        ' The vehicle types to process depend on the ExcludePedestrianModelling option; the two
        ' helper lists are used as returned.
        If dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.ExcludePedestrianModelling.IsTrue Then
            listOfSupportedTypeVehicle = VehicleTypeHelper.StreamVehicleTypes()
        Else
            listOfSupportedTypeVehicle = VehicleTypeHelper.AllVehicleTypes()
        End If

        For Each odMatrixItem In dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs
            For Each path In odMatrixItem.Paths.Paths
                For Each vehicleKind In listOfSupportedTypeVehicle
                    Dim uniqueStreamId = path.UniqueID.Value
                    path.GetFlows(vehicleKind)
                    Dim hasFlows As Boolean = False


                    ' Collects the path's calculated flow for every time segment and marks the
                    ' path as carrying traffic if any segment reaches 1 pcu/hour. With 0.4 and 0.9
                    ' no segments are built; with 0.4 and 1.2 they are, and both values, including
                    ' the 0.4, are written.
                    Dim pcuFlowsInPerTimeSegment As New Dictionary(Of Integer, FlowRate)
                    For timeSegment = 1 To dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments
                        Dim flowsPerTimeSegment As FlowRate = path.GetFlowsAndResultsItem(timeSegment).GetCalculatedFlow(vehicleKind)
                        If flowsPerTimeSegment.pcu.hour >= 1 Then
                            hasFlows = True
                        End If
                        pcuFlowsInPerTimeSegment.Add(timeSegment, flowsPerTimeSegment)
                    Next

                    If hasFlows Then
                        ' The path's items in order, each either a link name or a traffic-stream
                        ' id.
                        Dim streamItem = path.PathItems.ValueCsv

                        ' Each item is paired with its neighbours, and only traffic-stream ids get
                        ' a segment. For items [L, S1, S2], S1 gets a segment with source L and
                        ' next item S2, and S2 gets one with source S1 and no next item.
                        For k = 0 To streamItem.Count - 1
                            Dim beforeItemIndex = k - 1
                            Dim afterItemIndex = k + 1
                            Dim beforeItem As String = Nothing
                            Dim currentItem As String = streamItem.Item(k)
                            Dim afterItem As String = Nothing

                            If beforeItemIndex >= 0 Then
                                beforeItem = streamItem.Item(beforeItemIndex)
                            End If

                            If afterItemIndex <= streamItem.Count - 1 Then
                                afterItem = streamItem.Item(afterItemIndex)
                            End If

                            If ArmTrafficStreamId.HasSeparator(currentItem) Then
                                CreateNewStreamTypeLinkWithSource(dataFileTransyt, uniqueStreamId, pcuFlowsInPerTimeSegment, beforeItem, currentItem, afterItem, vehicleKind)
                            End If

                        Next

                    End If

                Next
            Next
        Next


        ' path segments with no sources are fed from the sources of their traffic stream
        For Each armItem In dataFileTransyt.TransytData.Network.Arms.Arms

            For Each stream In armItem.TrafficStreams.TrafficStreams

                ' Collects this stream's segments that got no source, meaning they began a path;
                ' these are the segments the feeder will supply.
                Dim noSourceNewPathSegements As New List(Of TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment)
                For Each pathSegment In stream.PathSegments.PathSegments
                    If pathSegment.Sources.Sources.Count = 0 Then
                        noSourceNewPathSegements.Add(pathSegment)
                    End If
                Next

                If noSourceNewPathSegements.Count <> 0 Then

                    ' Sums the flows of the unfed segments per time segment, starting from zero
                    ' for every key so that the += below always finds an entry.
                    Dim pcuFlowsInPerTimeSegment As New Dictionary(Of Integer, FlowRate)
                    For timeSegment = 1 To dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments
                        pcuFlowsInPerTimeSegment.Add(timeSegment, FlowRate.Zero)
                    Next

                    For Each newPathSegment In noSourceNewPathSegements

                        For timeSegment = 1 To dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments
                            pcuFlowsInPerTimeSegment(timeSegment) += New FlowRate(newPathSegment.Flows(timeSegment).TotalFlowPCU.Value, newPathSegment.Flows(timeSegment).TotalFlowVeh.Value)
                        Next
                    Next

                    ' Builds the stream's distinct source names; a name listed more than once is
                    ' kept only once, and an unknown source type throws.
                    Dim sources As New List(Of String)
                    For Each source In stream.Sources.Sources
                        Dim sourceTemp As String = "??"
                        Select Case source.SourceType.Value

                            Case SourceTypeNode.SourceKind.TrafficStream
                                sourceTemp = source.SourceTrafficStream.Value
                            Case SourceTypeNode.SourceKind.Link
                                sourceTemp = source.SourceLink.Value
                            Case Else
                                Throw New Exception("Unknown Source Type")
                        End Select

                        If Not sources.Contains(sourceTemp) Then
                            sources.Add(sourceTemp)
                        End If

                    Next


                    ' With stream sources {X, Y} and some segment already sourced from X, only Y
                    ' remains for the feeder. Segments with sources from paths are checked too,
                    ' not only the unfed ones.
                    For Each newPathSegment In stream.PathSegments.PathSegments
                        ' remove traffic stream sources if the path segment already has a source of the same traffic stream or link
                        For Each source In newPathSegment.Sources.Sources
                            Dim sourceTemp As String = "??"
                            Select Case source.SourceType.Value
                                Case SourceTypeProperty.SourceTypeKind.TrafficStream
                                    sourceTemp = source.SourceTrafficStream.Value
                                Case SourceTypeProperty.SourceTypeKind.Link
                                    sourceTemp = source.SourceLink.Value
                                Case Else
                                    Throw New Exception("Unknown Source Type")
                            End Select
                            If sources.Contains(sourceTemp) Then
                                sources.Remove(sourceTemp)
                            End If
                        Next
                    Next
                    ' A feeder is built only when some stream source is not already covered; it is
                    ' always built as Kind0.
                    If sources.Count <> 0 Then
                        CreateNewPathSegment(dataFileTransyt, stream, noSourceNewPathSegements, sources, pcuFlowsInPerTimeSegment, VehicleType.Kind0)
                    End If


                End If
            Next
        Next

        ' One all-zero dictionary, keyed 1..N, serves every Blank segment below, because those
        ' segments only read it.
        Dim flowsPerTimeSegmentInBlank As New Dictionary(Of Integer, FlowRate)


        For k = 1 To dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments
            flowsPerTimeSegmentInBlank.Add(k, FlowRate.Zero)
        Next


        For Each armItem In dataFileTransyt.TransytData.Network.Arms.Arms

            For Each stream In armItem.TrafficStreams.TrafficStreams
                ' Streams that no path with flow passes through still get one segment, with path
                ' id "Blank", zero flows, no source item and no next item. This step runs after
                ' the feeder step, so these segments get no feeder in the same run.
                If stream.PathSegments.PathSegments.Count = 0 Then
                    ' The id string built here is resolved back to the stream by FindTrafficStream
                    ' inside CreateNewStreamTypeLinkWithSource.
                    Dim nameOfDestinationTrafficStream As String = ArmTrafficStreamId.BuildTrafficStreamId(stream, False)
                    CreateNewStreamTypeLinkWithSource(dataFileTransyt, "Blank", flowsPerTimeSegmentInBlank, Nothing, nameOfDestinationTrafficStream, Nothing, VehicleType.Kind0)
                End If
            Next
        Next

    End Sub

#End Region

End Class
End Namespace
