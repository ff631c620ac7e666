' Writes one time segment's results from the flow model into the TRANSYT data, finding each data
' item's flow-model approach or stopline by lookup and skipping items with none.
' SetTrafficStreamResults drives the pass in a fixed order: links first, then each stream's path
' segments and totals, then pedestrian crossing sides, then flares, then controller penalties.
' WriteLinkResults is the shared step for any single link: it picks the link's result entry for
' the segment and writes it alone or against the flare part downstream. The two actuated setters
' only store a run duration as the network's performance index.
Imports TRANSYTDataModel.TRANSYTData
Imports App.NetworkSimulation
Imports App.Stopline.Timesteps
Imports Aimsun.Session
Imports NetworkModel
Imports FlareCalculation
Imports Vissim.Results

Namespace TransytModel.TrafficModel.Results.Utilities

Partial Public Class ResultWriter

    ''' <summary>
    ''' Writes one time segment's results from the flow model: links, the path segments and totals
    ''' of each traffic stream of every arm, the sides of pedestrian crossings, then the flares over
    ''' the figures already written, and the controller penalties. Items the model did not build
    ''' are left as they are.
    ''' </summary>
    Public Shared Sub SetTrafficStreamResults(network As INetwork, transytData As TRANSYTDATA, index As Integer)
        ' The model maps data items to flow-model stoplines and approaches; these lookups return
        ' Nothing for items it did not build.
        Dim model As INetworkModel = network.InputData

        For Each link As Link In transytData.Network.Links.Links
            WriteLinkResults(network, link, index)
        Next

        For Each arm As Arm In transytData.Network.Arms.Arms
            For Each stream As TrafficStream In arm.TrafficStreams.TrafficStreams
                Dim stopline As CtmLink = model.FindStoplineByStream(stream)
                ' A stream without a stopline is skipped whole, so its feeder segments and totals
                ' stay unwritten too.
                If stopline Is Nothing Then Continue For

                For Each feeder As ILink In stream.PathSegmentsFeeder.PathSegments
                    WriteLinkResults(network, feeder, index)
                Next

                ' Gathers, in path order, the flow results of each path segment that has an
                ' approach; segments without one add nothing, so the list can be short or empty.
                Dim laneUsageResults As New List(Of IStoplineResults)
                For Each segment As PathSegmentsPathSegment In stream.PathSegments.PathSegments
                    Dim approach As Approach = model.FindLink(segment)
                    If approach Is Nothing Then Continue For
                    laneUsageResults.Add(network(approach).Results)
                    WriteLinkResults(network, segment, index)
                Next

                Dim capacityResults As IStoplineDetailedResults = network.Stoplines(stopline).results
                ' The totals are written once, then once for each traffic kind (Normal, Bus,
                ' Tram), each call getting the same capacity and lane-usage results.
                WriteTrafficStreamResults(index, stream, stopline, capacityResults, laneUsageResults)
                WriteEmptyStreamResults(index, stream, stopline, capacityResults, laneUsageResults, TrafficKind.Normal)
                WriteEmptyStreamResults(index, stream, stopline, capacityResults, laneUsageResults, TrafficKind.Bus)
                WriteEmptyStreamResults(index, stream, stopline, capacityResults, laneUsageResults, TrafficKind.Tram)
            Next
        Next

        For Each crossing As PedestrianCrossing In transytData.Network.PedestrianCrossings.PedestrianCrossings
            For Each side As Side In crossing.Sides
                WriteLinkResults(network, side.EntryLink, index)
                WriteLinkResults(network, side.ExitLink, index)
                ' The side's own results are its entry link's, where its pedestrians wait.
                Dim sideApproach As Approach = model.FindLink(side.EntryLink)
                ' Both links were already tried above; only the side's own result entry is skipped
                ' here.
                If sideApproach Is Nothing Then Continue For
                ' The side's entry is taken by position in Resultss, whereas link entries are
                ' matched on their time segment value.
                WriteIltsResults(sideApproach, side.Resultss(index), network(sideApproach).Results, network.Stoplines(sideApproach.Stopline).results)
            Next
        Next

        ' Runs after every link and stream figure for this segment has been written.
        For Each flareTree As StoplineNode In model.FlareTrees
            FlareBuilder.BuildFlare(network, flareTree, transytData, index)
        Next

        Dim delays As New ControllerDelayTable(model.signals)
        For Each controllerDelay As KeyValuePair(Of SignalControl.ControllerStreamModel, ControllerDelay) In delays.ControllerDelays
            ' Controller delays are matched to data controller streams by Id; ids with no stream
            ' are ignored.
            Dim controllerStream As ControllerStream = transytData.Network.GetControllerStream(controllerDelay.Key.Id)
            If controllerStream IsNot Nothing Then
                WriteControllerPenalties(controllerStream.Resultss(index), controllerDelay.Value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A link whose stopline heads a flare is written together with the flare part it reaches
    ''' first; any other link on its own.
    ''' </summary>
    Private Shared Sub WriteLinkResults(network As INetwork, link As ILink, index As Integer)
        Dim approach As Approach = network.InputData.FindLink(link)
        If approach Is Nothing Then Return
        ' Picks the link's entry whose time segment equals index: with entries for segments 0, 1
        ' and 2 and index 1, the segment-1 entry is used; with no match nothing is written.
        Dim iltsResults As ILTSResults = link.Results.Cast(Of Core.ITimeSegmentItem)().Where(Function(item) item.AttTimesegment.Value = index).Cast(Of ILTSResults)().FirstOrDefault()
        If iltsResults Is Nothing Then Return

        Dim flowResults As IStoplineResults = network(approach).Results
        Dim capacityResults As IStoplineDetailedResults = network.Stoplines(approach.Stopline).results

        Dim flareTree As StoplineNode = network.InputData.FlareTrees.FirstOrDefault(Function(tree) tree.stopline.Equals(approach.Stopline))
        ' Only the first downstream stopline is compared, and only when it has at least one link;
        ' its first approach is taken.
        If flareTree IsNot Nothing AndAlso flareTree.downstreams.Count > 0 AndAlso flareTree.GetDownstreamStopline(0).Links.Any() Then
            Dim otherApproach As Approach = flareTree.GetDownstreamStopline(0).Links.First()
            WriteIltsComparison(approach, otherApproach, iltsResults, flowResults, network(otherApproach).Results, capacityResults, network.Stoplines(otherApproach.Stopline).results)
        Else
            WriteIltsResults(approach, iltsResults, flowResults, capacityResults)
        End If
    End Sub

    ''' <summary>
    ''' The microsimulator gives only the run's total, which is the time segment's performance
    ''' index.
    ''' </summary>
    Public Shared Sub SetVehicleActuatedResults(session As TransytAimsunSession, transytData As TRANSYTDATA, index As Integer, durationInSeconds As Double)
        ' The session is not read; the duration is stored unchanged.
        transytData.Network.NetworkResultss(index).PerformanceIndex.Value = durationInSeconds
    End Sub

    ''' <summary>
    ''' Same as the vehicle-actuated case, for the other simulator's session type.
    ''' </summary>
    Public Shared Sub SetFullyActuatedResults(session As VissimSession, transytData As TRANSYTDATA, index As Integer, durationInSeconds As Double)
        transytData.Network.NetworkResultss(index).PerformanceIndex.Value = durationInSeconds
    End Sub

End Class

End Namespace
