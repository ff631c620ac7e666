Imports Cpdm.Units
Imports MeasureModel
Imports NetworkModel

Namespace App.Links

    ''' <summary>
    ''' Stopline results of the platoon dispersion model, worked out from its StoplineTimestep
    ''' profiles: arrivals at the stopline (InFlow), departures (OutFlow) and the pcu held on the
    ''' links (Occupancy).
    ''' </summary>
    Friend Class FlowCalculator
        Inherits StoplineResultsBase

        Private _queues As QueueWindow()

        Public Sub New(ByVal networkIn As SignalizedNetwork, ByVal stoplineIn As Cpdm.Stoplines.Approach, ByVal warmedUpIn As Boolean, ByVal warmedUpErrorIn As Double, ByVal timestepsIn As ArrayList, ByVal justPiIn As Boolean)
            MyBase.New(stoplineIn.InputData, warmedUpIn, warmedUpErrorIn, timestepsIn, justPiIn)
            Dim count As Integer = _timesteps.Length
            Dim arrivals(count - 1) As Double
            Dim departures(count - 1) As Double
            Dim heldPcu(count - 1) As Double
            Dim green(count - 1) As Boolean
            For index As Integer = 0 To count - 1
                Dim timestep As StoplineTimestep = DirectCast(_timesteps(index), StoplineTimestep)
                arrivals(index) = timestep.InFlow.hour
                departures(index) = timestep.OutFlow.hour
                heldPcu(index) = timestep.Occupancy.value
                green(index) = timestep.SignalEffective
            Next
            Dim uniformQueue As Double() = ComputeUniformQueue(arrivals, departures, networkIn.TimestepLength)
            Calculate(uniformQueue, arrivals, heldPcu)
            _queues = BuildQueueWindows(uniformQueue, departures, green, networkIn.TimestepLength)
        End Sub

        ''' <summary>
        ''' One queue window per timestep, from the front that has moved off to the back of queue.
        ''' </summary>
        Public ReadOnly Property queues As QueueWindow()
            Get
                Return _queues
            End Get
        End Property

        Public Overrides Sub Dispose()
            MyBase.Dispose()
            _queues = Nothing
        End Sub

        Public Overrides Sub offset(ByVal amount As Integer)
            MyBase.offset(amount)
            _queues = Rotate(_queues, amount)
        End Sub

    End Class

End Namespace
