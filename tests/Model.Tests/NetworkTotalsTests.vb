Imports TRANSYT.DataFileNS
Imports RunMode = Animation2.ModelRunner.RunMode

Public Class NetworkTotalsTests

    <Fact>
    Public Sub TheNetworkTotalsTheStreamsDelaysAndFlowsAndWeighsTheirMeanDelayByFlow()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        TwoJunctions.SetDemand(file, 600, 1800)
        Assert.True(TwoJunctions.Run(file, RunMode.Background))

        Dim network = file.TransytData.Network.NetworkResultss(1)
        Dim streams = file.TransytData.Network.Arms.Arms.SelectMany(Function(a) a.TrafficStreams.TrafficStreams).Select(Function(s) s.Resultss(1)).ToList()
        Dim totalDelay As Double = streams.Sum(Function(r) CType(r.StopsAndDelays.TotalDelay, DataTypes.DoubleField).Value)
        Dim flow As Double = streams.Sum(Function(r) r.FlowsAndSignals.CalculatedFlowEnteringLTS.Value.hour)
        Dim delayTimesFlow As Double = streams.Sum(Function(r) r.StopsAndDelays.MeanDelayPerPCU.Value.second * r.FlowsAndSignals.CalculatedFlowEnteringLTS.Value.hour)

        Assert.True(totalDelay > 0)
        Assert.Equal(totalDelay, CType(network.StopsAndDelays.TotalDelay, DataTypes.DoubleField).Value, 6)
        Assert.Equal(totalDelay, CType(network.TotalNetworkDelay, DataTypes.DoubleField).Value, 6)
        Assert.Equal(flow, network.FlowsAndSignals.CalculatedFlowEnteringLTS.Value.hour, 6)
        Assert.Equal(delayTimesFlow / flow, network.StopsAndDelays.MeanDelayPerPCU.Value.second, 6)
    End Sub

End Class
