Imports TRANSYT.DataFileNS
Imports TRANSYT_GUI.Forms.Graphs

Public Class GraphTests

    <Fact> Public Sub FlowGraphSeriesComeFromTheLinksFlowProfile()
        Dim file As DataFileTransyt = RunNetwork.Load()
        Dim model As NetworkModel.SignalizedNetwork = file(1).InputData.networks.First()
        Dim approach As NetworkModel.Approach = model.links.Values.First(Function(a) Enumerable.Range(0, model.TimeSteps).Any(Function(n) CType(file(1)(a).Results.timesteps(n), Object).OutFlow.hour > 0))

        Dim graphs = App.Graphs.FlowGraphBuilder.BuildFlowGraph(file, model, frmGraphFlow.FlowGraphType.Flow_OutProfile, TRANSYT.Utilities.App_Options_TRANSYT.EnumFlowGraphUnits.FlowPerHour, 0, 1, approach, 0.5)

        Dim profile = graphs(0).Items.ToList()
        Assert.Equal(model.TimeSteps, profile.Count)
        For n As Integer = 0 To model.TimeSteps - 1
            Dim stepResults = file(1)(approach).Results.timesteps(n)
            Assert.Equal(n / model.StepsPerSecond, profile(n).X1, 6)
            Assert.Equal(CType(stepResults, Object).OutFlow.hour, profile(n).Y1, 6)
        Next
    End Sub

    <Fact> Public Sub PIOffsetSweepCoversTheCycleAndPutsTheTimingsBack()
        Dim file As DataFileTransyt = RunNetwork.Load()
        Dim network = file(1)
        Dim streamId As String = network.InputData.signals.ControllerStreams.Keys.First()
        Dim stream = network.InputData.signals.ControllerStreams(streamId)
        Dim before = stream.GetStartTimes()

        Dim sweep = ns30.frmGraphPIOffset.SweepOffsets(file, streamId)

        Assert.Equal(stream.CycleTime, sweep.Count)
        Assert.Equal(before, stream.GetStartTimes())
    End Sub


End Class
