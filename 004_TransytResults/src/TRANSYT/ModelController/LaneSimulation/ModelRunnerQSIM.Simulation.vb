' Carries data both ways between the TRANSYT data file and the lane simulation engine.
' CreateSimulation turns network data into engine objects, and ProcessSimulationResults writes the
' engine's stream results back. The two sides are matched by name, since each simulated stream is
' named by its traffic stream's DisplayID, and through _laneMap and _crossingMap, which pair each
' data lane and crossing with its simulated counterpart. CreateSimulation builds streams first,
' then paths and movements, then give-way conflicts, then controllers, because each step looks up
' what the step before it built.
Imports Control
Imports Cpdm.Units
Imports LaneSimulationModel.Layout
Imports TRANSYT.DataFileNS

Namespace TRANSYT.ModelController.LaneSimulation
Partial Public Class ModelRunnerQSIM

    ''' <summary>
    ''' Builds the lane simulation from the data file: one simulated stream per traffic stream
    ''' (named by its display ID, as OD matrix paths and sources name it), one lane per data lane,
    ''' one crossing per pedestrian crossing, one controller per controller stream that turns
    ''' anything green, and one location and path per OD matrix location and path, the paths
    ''' carrying their calculated flows in each time segment.
    ''' </summary>
    Private Function CreateSimulation() As Global.LaneSimulation.Context.SimulationRunner

        Dim transytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA = _dataFileTransyt.TransytData
        Dim laneOptions = transytData.Options.LaneSimulationOptions
        ' The same segment count sets both the simulation options and the length of each path's
        ' flow array.
        Dim numberOfTimeSegments As Integer = _dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments

        ' Both maps are refilled on every build, so they hold only this run's lanes and crossings.
        _laneMap.Clear()
        _crossingMap.Clear()

        ' A negative seed asks for a fresh one on every run; the seed used is stored with the
        ' results.
        Dim seed As Integer = laneOptions.RandomSeed.Value
        ' Random.Next(0, Integer.MaxValue) gives 0 up to MaxValue - 1, so the drawn seed is never
        ' negative.
        If seed < 0 Then seed = New Random().Next(0, Integer.MaxValue)

        ' The stop criteria type is passed as the offset of the data setting from its Queue
        ' member. Queue becomes 0 and later members follow in order, so the two enumerations must
        ' list their members in the same order.
        Dim options As New SimulationOptions(New Duration(laneOptions.ResultsRefreshSpeed.Value, Kind.Seconds),
                                             seed,
                                             CType(CInt(laneOptions.CriteriaType.Value) - CInt(TransytResults.CriteriaTypeOption.CriteriaType.Queue), SimulationOptions.StopCriteriaType),
                                             laneOptions.StopCriteria.Value,
                                             New Duration(laneOptions.StopCriteriaTime.Value, Kind.Seconds),
                                             laneOptions.StopCriteriaNumberOfTrials.Value,
                                             _dataFileTransyt.TimeSegmentManager.TimeSegmentLength,
                                             numberOfTimeSegments,
                                             laneOptions.UseCrossingsQuickResponse.IsTrue,
                                             laneOptions.UseCrossingsQuickResponseV2.IsTrue,
                                             laneOptions.AverageAnimationCaptureInterval.Value,
                                             laneOptions.DoFlowSampling.IsTrue,
                                             laneOptions.UniformVehicleGeneration.IsTrue,
                                             laneOptions.FlowSamplingMovements.ValueCsv)

        ' Streams and their lanes
        Dim streams As New List(Of LaneSimulationModel.Layout.TrafficStream)
        ' Keyed by DisplayID; a later stream with the same DisplayID replaces an earlier one in
        ' these lookups, while streams still holds both.
        Dim streamsByName As New Dictionary(Of String, LaneSimulationModel.Layout.TrafficStream)
        Dim dataStreamsByName As New Dictionary(Of String, TRANSYTDataModel.TRANSYTData.TrafficStream)

        For Each arm In transytData.Network.Arms.Arms
            For Each dataStream In arm.TrafficStreams.TrafficStreams

                Dim stream As New LaneSimulationModel.Layout.TrafficStream()
                stream.Name = dataStream.DisplayID.ToString()
                stream.IsSignalised = dataStream.IsSignalControlled.IsTrue
                ' The simulated stream's flow is the data stream's saturation flow.
                stream.Flow = dataStream.SaturationFlow.Value
                stream.PathType = PathKind.Unopposed
                stream.Profiles = New List(Of StreamConflict)
                stream.LaneGroup = New List(Of Lane)

                ' Every lane of a stream gets the same queue storage. Lanes are named 1, 2, ... in
                ' data order, so a three-lane stream gives lanes 1, 2 and 3.
                Dim storagePerLane As Integer = GetQueueStoragePerLane(dataStream)
                Dim laneNumber As Integer = 0
                For Each dataLane In dataStream.Lanes.Lanes
                    laneNumber += 1
                    Dim simLane As New Lane(laneNumber.ToString(), storagePerLane, stream)
                    stream.Lanes.Add(simLane)
                    _laneMap.Add(dataLane, simLane)
                Next

                ' Cruise times: the entry's for traffic from anywhere else, each source's for
                ' traffic from that upstream stream.
                stream(stream.Name) = dataStream.Sources.Entry.NormalCruiseTime.Value
                For Each source In dataStream.Sources.Sources
                    If source.SourceType.Value = TransytResults.SourceTypeNode.SourceKind.TrafficStream Then
                        stream(source.SourceTrafficStream.Value) = source.NormalCruiseTime.Value
                    End If
                Next

                streams.Add(stream)
                streamsByName(stream.Name) = stream
                dataStreamsByName(stream.Name) = dataStream
            Next
        Next

        ' Crossings
        Dim crossings As New List(Of Crossing)
        For Each dataCrossing In transytData.Network.PedestrianCrossings.PedestrianCrossings
            Dim simCrossing As New Crossing()
            simCrossing.Name = dataCrossing.UniqueID.Value
            crossings.Add(simCrossing)
            _crossingMap.Add(dataCrossing, simCrossing)
        Next

        ' Locations and paths of every OD matrix
        Dim locations As New List(Of OdMatrixLocation)
        For Each odMatrix In transytData.Network.ODMatrices.ODMatrixs

            ' Built per matrix, so a path can only reach locations of its own matrix, and location
            ' names need only be unique within it.
            Dim locationsById As New Dictionary(Of String, OdMatrixLocation)
            For Each dataLocation In odMatrix.Locations.Locations
                Dim location As New OdMatrixLocation()
                location.Name = dataLocation.UniqueID.Value
                location.MatrixName = odMatrix.Name.Value
                locations.Add(location)
                locationsById(location.Name) = location
            Next

            For Each dataPath In odMatrix.Paths.Paths

                Dim path As New OdMatrixPath()
                path.Name = If(String.IsNullOrEmpty(dataPath.Description.Value), dataPath.UniqueID.Value, dataPath.Description.Value)
                path.Label = dataPath.UniqueID.Value

                ' Link items of a path are not simulated; only its traffic streams are.
                For Each itemId In dataPath.PathItems.ValueCsv
                    If streamsByName.ContainsKey(itemId.Trim()) Then
                        path.Streams.Add(streamsByName(itemId.Trim()))
                    End If
                Next
                If path.Streams.Count = 0 Then Continue For

                ' Index 0 holds data segment 1. For example, with 4 segments, Flows(0) to Flows(3)
                ' come from segments 1 to 4, and a segment with no results gives zero flow.
                ReDim path.Flows(numberOfTimeSegments - 1)
                For segment As Integer = 0 To numberOfTimeSegments - 1
                    Dim flowsAndResults = dataPath.GetFlowsAndResultsItem(segment + 1)
                    If flowsAndResults Is Nothing Then
                        path.Flows(segment) = Cpdm.Units.VehicleFlowRate.Zero
                    Else
                        path.Flows(segment) = New Cpdm.Units.VehicleFlowRate(flowsAndResults.CalculatedTotalFlowPCU.Value.hour, Kind.Hours)
                    End If
                Next

                If locationsById.ContainsKey(dataPath.FromLocation.Value) Then
                    path.StartLocation = locationsById(dataPath.FromLocation.Value)
                    path.StartLocation.Paths.Add(path)
                End If
                ' An unknown end location leaves EndLocation unset, but the path is still
                ' simulated.
                If locationsById.ContainsKey(dataPath.ToLocation.Value) Then
                    path.EndLocation = locationsById(dataPath.ToLocation.Value)
                End If
                ' A path with no start location generates no traffic.
                If path.StartLocation Is Nothing Then Continue For

                ' Each stream on the path gets the movement to the next one, and the last stream
                ' the movement out of the network.
                For position As Integer = 0 To path.Streams.Count - 1
                    Dim stream = path.Streams(position)
                    stream.Paths.Add(path)
                    Dim nextStream As LaneSimulationModel.Layout.TrafficStream = If(position < path.Streams.Count - 1, path.Streams(position + 1), Nothing)
                    If nextStream Is Nothing Then
                        If Not stream.Movements.Any(Function(m) m.Destination Is Nothing) Then stream.AddMovement(New TrafficStreamPair(stream, Nothing))
                    ElseIf stream.MovementLookup(nextStream.Name) Is Nothing Then
                        stream.AddMovement(New TrafficStreamPair(stream, nextStream))
                        ' The upstream lanes wait for space on this stream, so they are told when
                        ' it frees some.
                        nextStream.LaneGroup.AddRange(stream.Lanes)
                    End If
                Next
            Next
        Next

        ' A stream that no path uses still gets an exit movement. BuildPathsByMovement runs only
        ' after every path is in place.
        For Each stream In streams
            If stream.Movements.Count = 0 Then stream.AddMovement(New TrafficStreamPair(stream, Nothing))
            stream.BuildPathsByMovement()
        Next

        ' Give-way streams take their capacity from the flows of the streams that oppose them.
        Dim controllingStreams As New HashSet(Of String)
        Dim controlledByStream As New Dictionary(Of String, HashSet(Of String))
        For Each stream In streams
            Dim dataStream = dataStreamsByName(stream.Name)
            If Not dataStream.IsGiveWay.IsTrue Then Continue For

            Dim giveWay = dataStream.GiveWayData
            ' All-traffic opposition gives one profile with no destination for the whole stream.
            ' Otherwise each give-way movement gets its own profile for its destination stream.
            If giveWay.OpposedTraffic.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic Then
                stream.PathType = PathKind.SingleConflict
                stream.Profiles.Add(CreateStreamConflict(Nothing, giveWay.AllMovements.PercentageOpposed.Value, giveWay.AllMovements.MaxFlowAtGiveWay.Value, giveWay.AllMovements.MaxFlowAtGiveWayUnopposed.Value,
                                                         giveWay.AllMovements.Conflicts.Cast(Of TransytResults.IConflict), streamsByName, controllingStreams, controlledByStream, stream.Name))
            Else
                stream.PathType = PathKind.MultipleConflicts
                For Each movement In giveWay.Movements
                    stream.Profiles.Add(CreateStreamConflict(movement.DestinationTrafficStream.Value, movement.PercentageOpposed.Value, movement.MaxFlowAtGiveWay.Value, movement.MaxFlowAtGiveWayUnopposed.Value,
                                                             movement.Conflicts.Cast(Of TransytResults.IConflict), streamsByName, controllingStreams, controlledByStream, stream.Name))
                Next
            End If
        Next

        For Each controllingName In controllingStreams
            Dim controllingStream = streamsByName(controllingName)
            ' A controlling stream is monitored and linked to each stream it controls.
            controllingStream.IsMonitored = True
            For Each controlledName In controlledByStream(controllingName)
                controllingStream.ControlledStreams.Add(streamsByName(controlledName))
            Next
        Next

        ' Signal controllers (these also mark the signalled lanes and crossings)
        Dim controllers As New List(Of SignalsController)
        For Each controllerStream In transytData.Network.ControllerStreams.ControllerStreams
            Dim controller As SignalsController = CreateSignalsController(_dataFileTransyt, controllerStream)
            ' A controller stream for which CreateSignalsController returns Nothing adds no
            ' controller.
            If controller IsNot Nothing Then controllers.Add(controller)
        Next

        Dim roadNetwork As New LaneSimulationModel.Layout.Network(streams, locations, controllers, crossings)

        Return New Global.LaneSimulation.Context.SimulationRunner(options, roadNetwork)

    End Function

    ''' <summary>
    ''' One movement's give-way data; its conflicts with streams outside the simulation (links)
    ''' are left out, as nothing simulated carries their flows.
    ''' </summary>
    Private Function CreateStreamConflict(destination As String, percentOpposed As Integer, maxFlowOpposed As FrameworkModelUnits.Flow.UnitFlowPCU, maxFlowUnopposed As FrameworkModelUnits.Flow.UnitFlowPCU,
                                          conflicts As IEnumerable(Of TransytResults.IConflict), streamsByName As Dictionary(Of String, LaneSimulationModel.Layout.TrafficStream),
                                          controllingStreams As HashSet(Of String), controlledByStream As Dictionary(Of String, HashSet(Of String)), facingStream As String) As StreamConflict

        ' The destination is Nothing for an all-traffic profile. A conflict is kept only if every
        ' stream it names is simulated: its one controlling stream, or both ends of a controlling
        ' movement. Any other controlling kind is dropped, so a profile may end with no conflicts
        ' at all.
        Dim streamConflict As New StreamConflict()
        streamConflict.DestinationTrafficStream = destination
        streamConflict.PercentOpposed = percentOpposed
        streamConflict.MaxFlowOpposed = maxFlowOpposed
        streamConflict.MaxFlowUnopposed = maxFlowUnopposed
        streamConflict.Conflicts = New List(Of ConflictDetail)

        For Each conflict In conflicts
            Select Case conflict.ControllingType.Value
                Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStream
                    If Not streamsByName.ContainsKey(conflict.ControllingTrafficStream.Value) Then Continue For
                Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStreamMovement
                    If Not streamsByName.ContainsKey(conflict.ControllingFromTrafficStream.Value) OrElse Not streamsByName.ContainsKey(conflict.ControllingToTrafficStream.Value) Then Continue For
                Case Else
                    Continue For
            End Select
            streamConflict.Conflicts.Add(CreateConflictDetail(conflict, controllingStreams, controlledByStream, facingStream))
        Next

        Return streamConflict

    End Function

    ''' <summary>
    ''' Writes each simulated stream's time segment results into its traffic stream, records the
    ''' seed, trial count and run time, and keeps the results for the diagram's animation.
    ''' </summary>
    Private Sub ProcessSimulationResults(result As App.Traffic.Analysis.SimulationResults)

        ' The whole result is stored with the data file before any stream results are copied.
        _dataFileTransyt.StoreLaneAnalysisResults(result)

        Dim laneOptions = _dataFileTransyt.TransytData.Options.LaneSimulationOptions
        laneOptions.LastRunRandomSeed.Value = result.Options.Seed
        laneOptions.LastRunNumberOfTrials.Value = result.Options.TrialCount
        laneOptions.LastRunTimeTaken.Value = result.Options.ModelRunTime.TotalSeconds

        ' Rebuilt from the current data, keyed by DisplayID as in CreateSimulation, so each result
        ' finds its stream by the name the simulation gave it. A result whose stream is no longer
        ' present is skipped.
        Dim dataStreamsByName As New Dictionary(Of String, TRANSYTDataModel.TRANSYTData.TrafficStream)
        For Each arm In _dataFileTransyt.TransytData.Network.Arms.Arms
            For Each dataStream In arm.TrafficStreams.TrafficStreams
                dataStreamsByName(dataStream.DisplayID.ToString()) = dataStream
            Next
        Next

        For Each streamResult In result.TrafficStreamResults
            If Not dataStreamsByName.ContainsKey(streamResult.Name) Then Continue For
            Dim dataStream = dataStreamsByName(streamResult.Name)
            ' Data file time segments count from 1; segment 0 is the summary.
            For segment As Integer = 0 To streamResult.Timesegments.Length - 1
                ' Timesegments(0) goes to data segment 1, and so on. A segment that has no result
                ' slot in the data file is skipped.
                Dim segmentResults = dataStream.GetResultAt(segment + 1)
                If segmentResults IsNot Nothing Then
                    FillTimesegmentResults(streamResult.Timesegments(segment), dataStream, segmentResults)
                End If
            Next
        Next

    End Sub

End Class
End Namespace
