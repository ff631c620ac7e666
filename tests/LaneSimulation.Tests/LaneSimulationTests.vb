Imports Control
Imports Cpdm.Units
Imports LaneSimulationModel.Layout
Imports TRANSYT.DataFileNS

''' <summary>
''' The lane simulation of the program's starter network (one controller giving each of its two
''' entries 44 s green of a 90 s cycle at 1800 PCU/h; each entry feeds an unsignalled exit 40 m
''' long), run as the program runs it from the data file, behind the demo gate.
''' </summary>
Public Class LaneSimulationTests

    Private NotInheritable Class Worker
        Implements ProgressReporting.IWorkerBase
        Public Sub Start(Optional message As String = "", Optional flag As Boolean = False) Implements ProgressReporting.IWorkerBase.Start
        End Sub
        Public Sub ReportProgress(progress As Double, message As String) Implements ProgressReporting.IWorkerBase.ReportProgress
        End Sub
        Public Sub ReportResult(value As Double, message As String) Implements ProgressReporting.IWorkerBase.ReportResult
        End Sub
        Public ReadOnly Property NumberOfItems As Integer Implements ProgressReporting.IWorkerBase.NumberOfItems
        Public ReadOnly Property CancellationPending As Boolean Implements ProgressReporting.IWorkerBase.CancellationPending
    End Class

    ''' <summary>
    ''' Each path carries the given flow and each stream 1800 PCU/h saturation flow (set after the
    ''' refresh: a refresh in demo mode fills random ones); returns each entry's results. The
    ''' entries hold 500 PCU, the exits what their length gives.
    ''' </summary>
    Private Shared Function Simulate(file As DataFileTransyt, flowPerHour As Double) As List(Of TRANSYTDataModel.TRANSYTData.TrafficStreamResults)
        Dim streams = file.TransytData.Network.Arms.Arms.SelectMany(Function(a) a.TrafficStreams.TrafficStreams).ToList()
        Dim entries = streams.Where(Function(s) s.IsSignalControlled.IsTrue).ToList()
        For Each entry In entries
            entry.Modelling.MaxQueueStorage.Value = New MeasureModel.Occupancy(500)
        Next
        file.RaiseRefresh(True, Nothing)
        For Each stream In streams
            stream.SaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(1800, Kind.Hours)
        Next
        For Each path In file.TransytData.Network.ODMatrices.ODMatrixs.SelectMany(Function(m) m.Paths.Paths)
            path.FlowsAndResultss(1).CalculatedTotalFlowPCU.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(flowPerHour, Kind.Hours)
        Next

        Assert.True(file.Runner.ExecuteGuarded(False, Animation.ModelRunner.RunMode.Background, False, New Worker(), False))
        Assert.Equal("", file.LastRunLaneAnalysisResults.SimulationMessage)
        Return entries.Select(Function(s) s.Resultss(1)).ToList()
    End Function

    <Fact>
    Public Sub QueuesFormBehindTheRedAndAnOversaturatedEntryDischargesWhatItsGreenGives()
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)
        DirectCast(file.AnalysisSetManager.CurrentDataSet, TRANSYTDataModel.TRANSYTData.AnalysisSet).UseEntryLaneSimulation.Value = True

        Dim light = Simulate(file, 300)
        Dim lightQueue = light.Average(Function(r) r.QueuesAndBlocking.MeanMaxQueue.Value.value)
        Dim lightDelay = light.Average(Function(r) r.StopsAndDelays.MeanDelayPerPCU.Value.second)
        Dim heavy = Simulate(file, 1200)

        Assert.True(lightQueue > 1)
        Assert.True(heavy.Average(Function(r) r.QueuesAndBlocking.MeanMaxQueue.Value.value) > lightQueue)
        Assert.True(heavy.Average(Function(r) r.StopsAndDelays.MeanDelayPerPCU.Value.second) > lightDelay)
        ' Saturation flow × green / cycle: 1800 × 44 / 90 = 880 PCU/h, as long as the vehicles driving
        ' along the short exits (each holding 7 PCU, moving vehicles included) leave them in time.
        Assert.InRange(heavy.Average(Function(r) r.FlowsAndSignals.CalculatedFlowOutOfLTS.Value.hour), 800.0, 960.0)
    End Sub

    <Fact>
    Public Sub MeanStopsPerPcuOfAQuarterHourSegmentAreItsStopsOverThePcuLeavingInIt()
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)
        DirectCast(file.AnalysisSetManager.CurrentDataSet, TRANSYTDataModel.TRANSYTData.AnalysisSet).UseEntryLaneSimulation.Value = True
        file.TransytData.Network.NetworkOptions.NetworkTimings.TimeSegmentLength.Value = 15

        For Each entry In Simulate(file, 600)
            ' In percent: the segment's stops over the PCU leaving at its flow rate in 0.25 h.
            Dim pcuLeaving = entry.FlowsAndSignals.CalculatedFlowOutOfLTS.Value.hour * 0.25
            Assert.True(entry.StopsAndDelays.TotalStops.Value > 0)
            Assert.Equal(100.0 * entry.StopsAndDelays.TotalStops.Value / pcuLeaving, entry.StopsAndDelays.MeanStopsPerPCU.Value, 6)
        Next
    End Sub

    <Fact>
    Public Sub NetworkWithoutStreamsIsRefusedWithTheSimulationsMessage()
        Dim network As New Network(New List(Of TrafficStream), New List(Of OdMatrixLocation), New List(Of SignalsController), New List(Of Crossing))
        Dim options As New SimulationOptions(New Duration(1, Kind.Seconds), 42, SimulationOptions.StopCriteriaType.Queue, 1, New Duration(60, Kind.Seconds), 5,
                                             New Duration(900, Kind.Seconds), 1, False, False, 60, False, False, New List(Of String))
        Dim refused = Assert.ThrowsAny(Of Exception)(Function() New LaneSimulation.Context.SimulationRunner(options, network).Run(New Worker()))
        Assert.Equal("Network does not contain any traffic streams.", refused.Message)
    End Sub

End Class
