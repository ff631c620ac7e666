Imports App.CellTransmission
Imports App.Links
Imports DelayMetrics

Namespace LaneOccupancy

    ''' <summary>
    ''' Results of one cell transmission model link, worked out from its SourceLink profiles: the
    ''' flow entering the first cell and leaving the last, and the queue density in each cell. The
    ''' uniform delay is the queue the model summed over the cycle.
    ''' </summary>
    Friend Class CtmResults
        Inherits LinkResultsBase

        Public Sub New(ByVal linkIn As CtmStoplineState, ByVal totalQueueDelayIn As PcuTotalDelay, ByVal timestepsIn As ArrayList, ByVal justPiIn As Boolean)
            MyBase.New(linkIn, timestepsIn, justPiIn)
            Dim count As Integer = _timesteps.Length
            Dim uniformQueue(count - 1) As Double
            Dim entries(count - 1) As Double
            Dim departures(count - 1) As Double
            For index As Integer = 0 To count - 1
                Dim timestep As SourceLink = DirectCast(_timesteps(index), SourceLink)
                entries(index) = timestep.EntryFlow.hour
                departures(index) = timestep.OutFlow.hour
                ' Cell queues are densities per kilometre, so each cell holds its density times
                ' its share of the link length.
                For Each cell As App.Stopline.Timesteps.CellTimestepBase In timestep.Cells
                    uniformQueue(index) += cell.Queue.value * _inputData.Length.kilometre / timestep.Cells.Length
                Next
            Next
            Calculate(uniformQueue, entries, departures, entries, totalQueueDelayIn.hour / Network.CycleLength.hour)
        End Sub

        Public ReadOnly Property TimestepsCtm(ByVal timestep As Integer) As SourceLink
            Get
                Return DirectCast(_timesteps(timestep), SourceLink)
            End Get
        End Property

    End Class

End Namespace
