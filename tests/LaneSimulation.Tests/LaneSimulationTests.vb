Imports Control
Imports Cpdm.Units
Imports LaneSimulationModel.Layout

''' <summary>
''' The lane simulation run on a small network of two streams in a row, the first behind signals
''' that give it half of a 60 s cycle.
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

    Private Shared Function NewStream(name As String) As TrafficStream
        Dim stream As New TrafficStream()
        stream.Name = name
        stream.Flow = New FrameworkModelUnits.Flow.UnitFlowPCU(1800, Kind.Hours)
        stream.PathType = PathKind.Unopposed
        stream.Profiles = New List(Of StreamConflict)
        stream.LaneGroup = New List(Of Lane)
        stream.Lanes.Add(New Lane("1", 60, stream))
        stream(name) = 10
        Return stream
    End Function

    Private Shared Function Simulate(flowPerHour As Double, streams As Integer) As App.Traffic.Analysis.SimulationResults
        Dim signalled As TrafficStream = NewStream("1/1")
        Dim downstream As TrafficStream = NewStream("2/1")
        downstream("1/1") = 15

        Dim origin As New Location2() With {.Name = "A", .MatrixName = "M"}
        Dim destination As New Location2() With {.Name = "B", .MatrixName = "M", .GenerateTraffic = False}
        Dim path As New Path2() With {.Name = "A-B", .Label = "1", .StartLocation = origin, .EndLocation = destination}
        path.Streams.AddRange({signalled, downstream})
        path.Flows = {New ns179.FlowRate2(flowPerHour, Kind.Hours)}
        origin.Paths.Add(path)
        signalled.Paths.Add(path)
        downstream.Paths.Add(path)
        signalled.AddMovement(New TrafficStreamPair(signalled, downstream))
        downstream.AddMovement(New TrafficStreamPair(downstream, Nothing))
        downstream.LaneGroup.AddRange(signalled.Lanes)
        signalled.BuildPathsByMovement()
        downstream.BuildPathsByMovement()

        Dim green As New SignalStage() With {.Name = "1", .Index = "1", .Duration = 30, .Items = New List(Of ItemWithSignals) From {signalled.Lanes(0)}}
        Dim red As New SignalStage() With {.Name = "2", .Index = "2", .Duration = 30, .Items = New List(Of ItemWithSignals)}
        green.NextStage = red
        red.NextStage = green
        Dim controller As New SignalsController("C1", New List(Of SignalStage) From {green, red}, 60, 0, New List(Of PhaseLag))
        green.Controller = controller
        red.Controller = controller
        signalled.IsSignalised = True
        signalled.IsMonitored = True
        signalled.Lanes(0).Signals = New SignalApproach(2, 3, signalled.Lanes(0), "A") With {.Controller = controller}

        Dim network As New Network((New List(Of TrafficStream) From {signalled, downstream}).Take(streams).ToList(), New List(Of Location2) From {origin, destination},
                                   New List(Of SignalsController) From {controller}, New List(Of Crossing))
        Dim options As New SimulationOptions(New Duration(1, Kind.Seconds), 42, SimulationOptions.StopCriteriaType.Queue, 1, New Duration(60, Kind.Seconds), 5,
                                             New Duration(900, Kind.Seconds), 1, False, False, 60, False, False, New List(Of String))
        Return New LaneSimulation.Context.SimulationRunner(options, network).Run(New Worker())
    End Function

    <Fact>
    Public Sub QueuesFormBehindTheRedAndGrowWithTheFlow()
        Dim light = Simulate(300, 2).TrafficStreamResults.First(Function(s) s.Name = "1/1").Timesegments(0)
        Dim heavy = Simulate(700, 2).TrafficStreamResults.First(Function(s) s.Name = "1/1").Timesegments(0)

        Assert.True(light.rollingQueueMeanMax.pcu.value > 1)
        Assert.True(heavy.rollingQueueMeanMax.pcu.value > light.rollingQueueMeanMax.pcu.value)
        Assert.True(heavy.rollingMeanDelayPerArrival.second > light.rollingMeanDelayPerArrival.second)
        ' Every vehicle that reached the stop line went on to the next stream.
        Assert.True(heavy.rollingThroughput.pcu.hour > 500)
    End Sub

    <Fact>
    Public Sub NetworkWithoutStreamsIsRefusedWithTheSimulationsMessage()
        Dim refused = Assert.ThrowsAny(Of Exception)(Function() Simulate(300, 0))
        Assert.Equal("Network does not contain any traffic streams.", refused.Message)
    End Sub

End Class
