Imports App.Stoplines
Imports NetworkModel

Namespace App.Links

    ''' <summary>
    ''' Results of one platoon dispersion model link, worked out from its LinkTimestep profiles:
    ''' the flow entering the link (EntryFlow), reaching the stopline (ResultInFlow) and leaving it
    ''' (OutFlow).
    ''' </summary>
    Friend Class LinkQueueResults
        Inherits LinkResultsBase

        Private _queues As QueueWindow()

        Public Sub New(ByVal networkIn As SignalizedNetwork, ByVal linkIn As StoplineBase, ByVal timestepsIn As ArrayList, ByVal justPiIn As Boolean)
            MyBase.New(linkIn, timestepsIn, justPiIn)
            Dim count As Integer = _timesteps.Length
            Dim arrivals(count - 1) As Double
            Dim departures(count - 1) As Double
            Dim entries(count - 1) As Double
            Dim green(count - 1) As Boolean
            For index As Integer = 0 To count - 1
                Dim timestep As LinkTimestep = DirectCast(_timesteps(index), LinkTimestep)
                arrivals(index) = timestep.ResultInFlow.hour
                departures(index) = timestep.OutFlow.hour
                entries(index) = timestep.EntryFlow.hour
                green(index) = _stoplineResults.IsGreenPhase(index)
            Next
            Dim uniformQueue As Double() = StoplineResultsBase.ComputeUniformQueue(arrivals, departures, networkIn.TimestepLength)
            Calculate(uniformQueue, arrivals, departures, entries)
            _queues = StoplineResultsBase.BuildQueueWindows(uniformQueue, departures, green, networkIn.TimestepLength)
        End Sub

        ''' <summary>
        ''' One queue window per timestep, from the front that has moved off to the back of queue.
        ''' </summary>
        Public ReadOnly Property queues As QueueWindow()
            Get
                Return _queues
            End Get
        End Property

        Public ReadOnly Property TimestepsPdm(ByVal timestep As Integer) As LinkTimestep
            Get
                Return DirectCast(_timesteps(timestep), LinkTimestep)
            End Get
        End Property

        Public Overrides Sub Dispose()
            MyBase.Dispose()
            _queues = Nothing
        End Sub

        Public Overrides Sub offset(ByVal amount As Integer)
            MyBase.offset(amount)
            _queues = StoplineResultsBase.Rotate(_queues, amount)
        End Sub

    End Class

End Namespace
