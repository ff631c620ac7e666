' Runs the two-junction file with demand set and checks how results combine: network totals
' against sums over every traffic stream, a stream's displayed mean delay, a two-segment summary
' against its segment rows, and the aggregator's zero-weight case. Index 1 of each Resultss is
' read as the first time segment and, with two segments, index 0 as their summary.
Imports TRANSYT.DataFileNS
Imports RunMode = Animation.ModelRunner.RunMode

Public Class NetworkTotalsTests

    <Fact>
    Public Sub TheNetworkTotalsTheStreamsDelaysAndFlowsAndWeighsTheirMeanDelayByFlow()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        TwoJunctions.SetDemand(file, 600, 1800)
        Assert.True(TwoJunctions.Run(file, RunMode.Background))

        Dim network = file.TransytData.Network.NetworkResultss(1)
        Dim streams = file.TransytData.Network.Arms.Arms.SelectMany(Function(a) a.TrafficStreams.TrafficStreams).Select(Function(s) s.Resultss(1)).ToList()
        ' TotalDelay is cast to DoubleField so it can be read and summed as a plain Double.
        Dim totalDelay As Double = streams.Sum(Function(r) CType(r.StopsAndDelays.TotalDelay, DataTypes.DoubleField).Value)
        Dim flow As Double = streams.Sum(Function(r) r.FlowsAndSignals.CalculatedFlowEnteringLTS.Value.hour)
        ' Each stream's mean delay times its entering flow, so the network mean can be checked as
        ' a flow-weighted average.
        Dim delayTimesFlow As Double = streams.Sum(Function(r) r.StopsAndDelays.MeanDelayPerPCU.Value.second * r.FlowsAndSignals.CalculatedFlowEnteringLTS.Value.hour)

        Assert.True(totalDelay > 0)
        Assert.Equal(totalDelay, CType(network.StopsAndDelays.TotalDelay, DataTypes.DoubleField).Value, 6)
        Assert.Equal(totalDelay, CType(network.TotalNetworkDelay, DataTypes.DoubleField).Value, 6)
        Assert.Equal(flow, network.FlowsAndSignals.CalculatedFlowEnteringLTS.Value.hour, 6)
        ' For example, 10 s on a flow of 100 and 30 s on a flow of 300 give (1000 + 9000) / 400 =
        ' 25 s, not the unweighted 20 s.
        Assert.Equal(delayTimesFlow / flow, network.StopsAndDelays.MeanDelayPerPCU.Value.second, 6)
    End Sub

    <Fact>
    Public Sub AStreamShowsItsMeanDelayInSecondsAndNoPedestrianGapAcceptingPenaltyWithoutACrossing()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        TwoJunctions.SetDemand(file, 600, 1800)
        Assert.True(TwoJunctions.Run(file, RunMode.Background))

        For Each stream In file.TransytData.Network.Arms.Arms.SelectMany(Function(a) a.TrafficStreams.TrafficStreams)
            ' As the Traffic Streams screen's Results tab shows it.
            Dim delay = stream.Resultss(1).VehicleSummary.MeanDelayPerPCU
            ' The editor's display text is split on its space into the number and its unit.
            Dim shown As String() = ItemEditors.DataItemEditorFactory.Create(file, delay).DisplayValueWithUnits.Split(" "c)
            Assert.Equal("s", shown(1))
            Assert.True(delay.Value.second > 0)
            ' Compared to only two places because the displayed number is rounded.
            Assert.Equal(delay.Value.second, CDbl(shown(0)), 2)
            Assert.All(stream.Resultss, Sub(results) Assert.Equal(0, results.Advanced.PedGapAcceptingPenalty.Value))
        Next
        Assert.Equal(0, file.TransytData.Network.NetworkResultss(1).Advanced.PedGapAcceptingPenalty.Value)
    End Sub

    <Fact>
    Public Sub TheSummaryOverTwoTimeSegmentsAveragesCapacityTakesTheWorstReserveAndQueueAndWeighsFuelEconomyByFlow()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        ' The segment count is changed and refreshed before demand is set, so the demand and the
        ' run apply to a two-segment file.
        file.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = 2
        file.RaiseRefresh(True, Nothing)
        TwoJunctions.SetDemand(file, 600, 1800)
        Assert.True(TwoJunctions.Run(file, RunMode.Background))

        Dim stream = file.TransytData.Network.Arms.Arms.First().TrafficStreams.TrafficStreams.First()
        Dim summary = stream.Resultss(0)
        Dim segments = {stream.Resultss(1), stream.Resultss(2)}
        Dim capacities = segments.Select(Function(r) r.FlowsAndSignals.CalculatedCapacity.Value.hour).ToList()

        Assert.True(capacities.Min() > 0)
        ' Capacity is a plain mean, so segments of 1800 and 1600 give 1700; reserve takes the
        ' lowest segment, queue the highest.
        Assert.Equal(capacities.Average(), summary.FlowsAndSignals.CalculatedCapacity.Value.hour, 6)
        Assert.Equal(segments.Min(Function(r) r.FlowsAndSignals.PracticalReserveCapacity.Value), summary.FlowsAndSignals.PracticalReserveCapacity.Value, 6)
        Assert.Equal(segments.Max(Function(r) CType(r.QueuesAndBlocking.MeanMaxQueue, DataTypes.DoubleField).Value), CType(summary.QueuesAndBlocking.MeanMaxQueue, DataTypes.DoubleField).Value, 6)
        Dim fuelTimesFlow As Double = segments.Sum(Function(r) CType(r.FuelConsumption.FuelEconomyTotal, DataTypes.DoubleField).Value * r.FlowsAndSignals.CalculatedFlowEnteringLTS.Value.hour)
        ' Fuel economy, unlike capacity, is weighted by each segment's entering flow.
        Assert.Equal(fuelTimesFlow / segments.Sum(Function(r) r.FlowsAndSignals.CalculatedFlowEnteringLTS.Value.hour), CType(summary.FuelConsumption.FuelEconomyTotal, DataTypes.DoubleField).Value, 6)
    End Sub

    <Fact>
    Public Sub AnAverageWeighedByAValueThatTotalsZeroOverTheLinksIsZero()
        ' The Nothing entries are never read, since both selectors ignore their argument.
        Dim links As New List(Of App.Stopline.Timesteps.IStoplineResults) From {Nothing, Nothing}
        ' With every weight zero the weighted mean would be zero over zero; the aggregator is
        ' expected to give 0 instead.
        Assert.Equal(0.0, TransytModel.TrafficModel.Results.Utilities.ResultsAggregator.AggregateResults(links, Function(l) 5.0, FlareCalculation.Shape.Average, Function(l) 0.0))
    End Sub

End Class
