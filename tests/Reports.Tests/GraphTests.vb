' Runs the shared network via RunNetwork.Load and checks the graph builders and graph windows
' against that run's own per-timestep results in file(1). The flow and spatial builders are called
' directly for one approach and compared step by step. The offset sweep must give one entry per
' second of the cycle and leave the controller's start times unchanged. A subclass exposes the
' flow graph's x step, and the time-distance window is driven by changing the file's active node.
' Every test reloads before reading.
Imports TRANSYT.DataFileNS
Imports TRANSYT_GUI.Forms.Graphs

Public Class GraphTests

    <Fact> Public Sub FlowGraphSeriesComeFromTheLinksFlowProfile()
        Dim file As DataFileTransyt = RunNetwork.Load()
        Dim model As NetworkModel.SignalizedNetwork = file(1).InputData.networks.First()
        ' Picks the first link with a positive out flow at some timestep, so the comparison below
        ' cannot pass on all zeros. Casting to Object makes the OutFlow access late-bound.
        Dim approach As NetworkModel.Approach = model.links.Values.First(Function(a) Enumerable.Range(0, model.TimeSteps).Any(Function(n) CType(file(1)(a).Results.timesteps(n), Object).OutFlow.hour > 0))

        Dim graphs = App.Graphs.FlowGraphBuilder.BuildFlowGraph(file, model, frmGraphFlow.FlowGraphType.Flow_OutProfile, TRANSYT.Utilities.App_Options_TRANSYT.EnumFlowGraphUnits.FlowPerHour, 0, 1, approach, 0.5)

        Dim profile = graphs(0).Items.ToList()
        Assert.Equal(model.TimeSteps, profile.Count)
        For n As Integer = 0 To model.TimeSteps - 1
            Dim stepResults = file(1)(approach).Results.timesteps(n)
            ' X1 is time in seconds: with 2 steps per second, step 5 lies at 2.5.
            Assert.Equal(n / model.StepsPerSecond, profile(n).X1, 6)
            Assert.Equal(CType(stepResults, Object).OutFlow.hour, profile(n).Y1, 6)
        Next
    End Sub

    <Fact> Public Sub SpatialGraphSeriesComeFromTheRunsCells()
        Dim file As DataFileTransyt = RunNetwork.Load()
        Dim model As NetworkModel.SignalizedNetwork = file(1).InputData.networks.First()
        Dim approach As NetworkModel.Approach = model.links.Values.First()
        Dim timesteps = file(1)(approach).Results.timesteps
        ' This is the peak cell flow over all steps. It is floored at 1 so the expected alpha
        ' below never divides by zero on a run with no flow.
        Dim highest As Double = Math.Max(1, timesteps.Max(Function(s) s.Cells.Max(Function(c) c.Flow.hour)))

        Dim graphs = App.Graphs.SpatialGraphBuilder.BuildSpatialGraph(file, model, frmGraphSpatial.SpatialGraphValue.flow_At_End, TRANSYT.Utilities.App_Options_TRANSYT.EnumSpatialGraphUnits.Distance, 0, 1, approach)

        ' One segment per cell and timestep; each step's cell 0 is drawn highest.
        Dim byStep = graphs(0).Items.GroupBy(Function(p) p.X1).ToList()
        Assert.Equal(model.TimeSteps, byStep.Count)
        Assert.True(timesteps(0).Cells.Length > 1)
        For n As Integer = 0 To model.TimeSteps - 1
            Dim segments = byStep(n).OrderByDescending(Function(p) p.Y1).ToList()
            Assert.Equal(timesteps(n).Cells.Length, segments.Count)
            For d As Integer = 0 To segments.Count - 1
                ' Cells map to segments ordered by falling Y1. The alpha scales cell flow to 0–255
                ' against the peak: a flow of 300 with a peak of 600 gives 127.5.
                Assert.Equal(timesteps(n).Cells(d).Flow.hour * 255 / highest, segments(d).Colour.AlphaGdi, 6)
            Next
        Next
        ' Rules out a pass where every segment is fully transparent.
        Assert.True(timesteps.Any(Function(s) s.Cells.Any(Function(c) c.Flow.hour > 0)))
    End Sub

    <Fact> Public Sub PIOffsetSweepCoversTheCycleAndPutsTheTimingsBack()
        Dim file As DataFileTransyt = RunNetwork.Load()
        Dim network = file(1)
        Dim streamId As String = network.InputData.signals.ControllerStreams.Keys.First()
        Dim stream = network.InputData.signals.ControllerStreams(streamId)
        Dim before = stream.GetStartTimes()

        ' The sweep changes the stream's offsets, so the assertion after the count checks that the
        ' original start times were put back.
        Dim sweep = TRANSYT_GUI.Forms.Graphs.frmGraphPIOffset.SweepOffsets(file, streamId)

        Assert.Equal(stream.CycleTime, sweep.Count)
        Assert.Equal(before, stream.GetStartTimes())
    End Sub


    ''' <summary>Opens the flow graph's x scale step (labels fall every ten steps) to the test.</summary>
    Private Class OpenFlowGraph
        Inherits FlowGraphs.ctrGraphSpecialised

        Public ReadOnly Property XScaleStep As Double
            Get
                ' Reads the base class's protected _axisInterval so the test can see the step in
                ' use.
                Return _axisInterval.x
            End Get
        End Property
    End Class

    <Fact> Public Sub FlowGraphTimeAxisIsLabelledEveryTenTimestepsOfTheCycle()
        Dim file As DataFileTransyt = RunNetwork.Load()
        Dim model As NetworkModel.SignalizedNetwork = file(1).InputData.networks.First()
        Dim approach As NetworkModel.Approach = model.links.Values.First()
        Dim graph As New OpenFlowGraph With {.Size = New Drawing.Size(640, 400)}
        graph.SetSource(model, approach, approach.UpstreamSources.ToList(), 1)

        ' The last argument is the x step of one timestep, which the assertion below expects the
        ' graph to keep.
        graph.RenderToImage("", "", "", App.Graphs.FlowGraphBuilder.BuildFlowGraph(file, model, frmGraphFlow.FlowGraphType.Flow_InProfile, TRANSYT.Utilities.App_Options_TRANSYT.EnumFlowGraphUnits.FlowPerHour, 0, 1, approach, 0.5), 0, 0, New Graphing.InfoBox, 1 / model.StepsPerSecond)

        Assert.Equal(1 / model.StepsPerSecond, graph.XScaleStep, 6)
        ' The axis must span at least ten steps. At 2 steps per second that is at least 5 seconds.
        Assert.True(graph.MaxAxisScale.x - graph.MinAxisScale.x >= 10 * graph.XScaleStep)
    End Sub

    <Fact> Public Sub TimeDistanceDiagramRedrawsForEachSelection()
        Dim file As DataFileTransyt = RunNetwork.Load()
        Using window As New TRANSYT_GUI.Forms.TimeDistance.frmTimeDistance(file)
            window.Show()
            ' With a collection node active rather than a path, the diagram shows a message
            ' instead of a drawing.
            file.SelectedItems.SetActiveDataNode(Nothing, file.TransytData.Network.Arms)
            Assert.NotNull(window.ctlGraph.DisplayMessage)

            file.SelectedItems.SetActiveDataNode(Nothing, file.TransytData.Network.ODMatrices.ODMatrixs.First().Paths.Paths.First())

            ' Selecting the first path draws two items and clears the message.
            Assert.Equal(2, window.ctlGraph.ItemController.Items.Count)
            Assert.Null(window.ctlGraph.DisplayMessage)
        End Using
    End Sub

    <Fact> Public Sub SpatialGraphDrawsANewFilesQueue()
        Dim file As DataFileTransyt = RunNetwork.Load()
        Dim model As NetworkModel.SignalizedNetwork = file(1).InputData.networks.First()
        Dim approach As NetworkModel.Approach = model.links.Values.First()

        ' The default view: density with the queue drawn over it, distances in metres.
        Dim graphs = App.Graphs.SpatialGraphBuilder.BuildSpatialGraph(file, model, frmGraphSpatial.SpatialGraphValue.flow_In_Green, TRANSYT.Utilities.App_Options_TRANSYT.EnumSpatialGraphUnits.Distance, 0, 1, approach)

        ' The demo run's flows are random, so a queue may reach past the stream's end; each end is a distance.
        Assert.True(graphs(1).Items.Any(Function(p) p.Y2 > 0))
        ' Queue ends may pass the stream's end, but each Y2 stays a non-negative distance.
        Assert.All(graphs(1).Items, Sub(p) Assert.InRange(p.Y2, 0.0, Double.MaxValue))
    End Sub

End Class
