' Builds model runs from the two junctions as a run builds them, then checks the cell transmission
' and flare parts of the simulation. The first test sets every stream to CTM and compares each
' cell's queue from GetCellQueue with the queue stored at the previous timestep. The second builds
' a flare from stoplines with no demand. Both call BuildPathSegments before BuildModelRuns, and
' ComputeTotalFlow before reading simulator state.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Public Class CtmTests

    <Fact>
    Public Sub ACellQueueIsReadFromTheStepBeforeWrappingStepZeroToTheLast()
        ' The two junctions with every stream modelled by cells, evaluated as a run evaluates them.
        Dim file As DataFileTransyt = TwoJunctions.Load()
        For Each stream In file.TransytData.Network.Arms.Arms.SelectMany(Function(a) a.TrafficStreams.TrafficStreams)
            stream.Modelling.TrafficModelActive.Value = MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM
        Next
        TwoJunctions.SetDemand(file, 600, 1800)
        TRANSYT.Model.TrafficStreams.ConvertTrafficStreamsToPathSegments.BuildPathSegments(file)
        Dim runs = PerformanceCalculation.OptimisationRunner.BuildModelRuns(file, Global.SignalControl.TransytModelBuilder.BuildNetwork(file.TransytData), False)
        runs.ComputeTotalFlow(0.0, False)

        Dim compared As Integer = 0
        For Each simulator As Global.App.NetworkSimulation.NetworkSimulator In DirectCast(runs(1), Global.App.NetworkSimulation.NetworkGroup).networks
            Dim steps As Integer = simulator.InputData.TimeSteps
            For Each approach In simulator.InputData.links.Values
                Dim lane = DirectCast(simulator.Links(approach), Global.App.CellTransmission.CtmStoplineState)
                For timestep As Integer = 0 To steps - 1
                    For cell As Integer = 0 To lane._cellStates(timestep)._cells.Length - 1
                        ' The step before t is (t + steps - 1) Mod steps: with 60 steps, step 0
                        ' reads step 59 and step 5 reads step 4. Adding steps first keeps the
                        ' index from going negative.
                        Assert.Equal(lane._cellStates((timestep + steps - 1) Mod steps)._cells(cell).ResultQueue, lane.GetCellQueue(timestep, cell).value)
                        compared += 1
                    Next
                Next
            Next
        Next
        ' Stops the test passing when no simulator, link or cell was visited.
        Assert.True(compared > 0)
    End Sub

    <Fact>
    Public Sub AFlareWhoseOtherStoplinesCarryNoFlowIsStillWorkedOut()
        ' The two junctions with no demand: a stream's stopline heading a flare of two others.
        Dim file As DataFileTransyt = TwoJunctions.Load()
        TwoJunctions.SetDemand(file, 0, 1800)
        TRANSYT.Model.TrafficStreams.ConvertTrafficStreamsToPathSegments.BuildPathSegments(file)
        Dim runs = PerformanceCalculation.OptimisationRunner.BuildModelRuns(file, Global.SignalControl.TransytModelBuilder.BuildNetwork(file.TransytData), False)
        runs.ComputeTotalFlow(0.0, False)
        Dim simulator = DirectCast(runs(1), Global.App.NetworkSimulation.NetworkGroup).networks.First()
        ' Only stopline IDs that pass HasSeparator can be parsed by ArmTrafficStreamId below, and
        ' the flare needs at least three of them, the first heading the other two.
        Dim stoplines = simulator.InputData.stoplines.Where(Function(stopline) Global.App.TransytHelpers.ArmTrafficStreamId.HasSeparator(stopline._id)).ToList()
        Dim flare As New Global.NetworkModel.StoplineNode(stoplines(0), New List(Of Global.NetworkModel.StoplineNode) From {
            New Global.NetworkModel.StoplineNode(stoplines(1), New List(Of Global.NetworkModel.StoplineNode)()),
            New Global.NetworkModel.StoplineNode(stoplines(2), New List(Of Global.NetworkModel.StoplineNode)())})

        FlareCalculation.FlareBuilder.BuildFlare(simulator, flare, file.TransytData, 1)
        Dim stream = Global.App.TransytHelpers.ArmTrafficStreamId.GetTrafficStream(file.TransytData, New Global.App.TransytHelpers.ArmTrafficStreamId(stoplines(0)._id))
        ' FlarePresent in result 1 shows the flare was still worked out with zero flow on every
        ' stopline.
        Assert.True(stream.GetResultAt(1).Flare.FlarePresent.Value)
    End Sub

End Class
