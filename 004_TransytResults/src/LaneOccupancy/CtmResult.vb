Imports App.Links
Imports App.Stopline.Timesteps
Imports FrameworkModelUnits.Flow
Imports GivewayCtm
Imports MeasureModel

Namespace LaneOccupancy

    ''' <summary>
    ''' Stopline results of the cell transmission model, worked out from its
    ''' StoplineTimestepWithQueue profiles: the back of queue found in the cells, the flow entering
    ''' the first cells and the pcu held in all cells. The queues at the start and end of green, the
    ''' storage and the flow imbalance come from the model.
    ''' </summary>
    Friend Class CtmResult
        Inherits StoplineResultsBase

        Public Sub New(ByVal stoplineIn As GivewayCtmLink, ByVal averageInflowIn As UnitFlowPCU, ByVal maxStartQueueIn As Occupancy, ByVal maxEndQueueIn As Occupancy, ByVal queueStartsIn As Integer, ByVal averageImbalanceIn As Double, ByVal storageIn As Occupancy, ByVal warmedUpIn As Boolean, ByVal warmedUpErrorIn As Double, ByVal timestepsIn As ArrayList, ByVal justPiIn As Boolean)
            MyBase.New(stoplineIn.InputData, warmedUpIn, warmedUpErrorIn, timestepsIn, justPiIn)
            Dim count As Integer = _timesteps.Length
            Dim uniformQueue(count - 1) As Double
            Dim arrivals(count - 1) As Double
            Dim heldPcu(count - 1) As Double
            For index As Integer = 0 To count - 1
                Dim timestep As StoplineTimestepWithQueue = DirectCast(_timesteps(index), StoplineTimestepWithQueue)
                uniformQueue(index) = timestep.QueueBack.value
                arrivals(index) = timestep.EntryFlow.hour
                heldPcu(index) = timestep.ResultOccupancy.value
            Next
            Calculate(uniformQueue, arrivals, heldPcu, averageInflowIn.hour)
            _endOfRedQueue = maxStartQueueIn.value
            _endOfGreenQueue = maxEndQueueIn.value
            _maxQueueStorage = storageIn
            _flowMeanModulusOfError = averageImbalanceIn
        End Sub

        Public ReadOnly Property TimestepsCtm(ByVal timestep As Integer) As StoplineTimestepWithQueue
            Get
                Return DirectCast(_timesteps(timestep), StoplineTimestepWithQueue)
            End Get
        End Property

    End Class

End Namespace
