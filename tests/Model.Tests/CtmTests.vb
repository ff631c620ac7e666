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
                        Assert.Equal(lane._cellStates((timestep + steps - 1) Mod steps)._cells(cell).ResultQueue, lane.GetCellQueue(timestep, cell).value)
                        compared += 1
                    Next
                Next
            Next
        Next
        Assert.True(compared > 0)
    End Sub

End Class
