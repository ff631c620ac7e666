' Pedestrian crossing stopline built on StoplineSaturation. SetConflicts attaches the crossing's
' walk-on-red conflicts and creates the opposing traffic cache that the crossing flow calculator
' reads. ComputeQueueDelay builds a queue and its total delay from the current step's demands,
' which that calculator uses for saturation flow and delay per PCU.
Imports Cpdm.Units

Namespace Model.Pedestrians

    Public Class PedestrianStopline
        Inherits Cpdm.Cycles.StoplineSaturation

        'Pedestrian Data
        Protected _walkOnRedConflicts As Model.PedestrianCrossing.ConflictGroup
        ''' <summary>
        ''' Created only by SetConflicts with a non-null group, and it still needs Allocate before
        ''' use.
        ''' </summary>
        Protected _opposingCache As Model.PedestrianCrossing.OpposingTrafficCache

        'Accessor methods
        Public ReadOnly Property WalkOnRedData() As Model.PedestrianCrossing.ConflictGroup
            Get
                Return Me._walkOnRedConflicts
            End Get
        End Property

        Public ReadOnly Property PedOpposingTrafficCache() As Model.PedestrianCrossing.OpposingTrafficCache
            Get
                Return Me._opposingCache
            End Get
        End Property

        ' == Constructors ==
        Public Sub New(networkIn As App.NetworkSimulation.NetworkSimulator, inputDataIn As NetworkModel.CtmLink)
            MyBase.New(networkIn, inputDataIn)
            ' Stays Nothing until SetConflicts is called.
            Me._walkOnRedConflicts = Nothing
        End Sub

        Public Sub SetConflicts(inputDataIn As Model.PedestrianCrossing.ConflictGroup)
            Me._walkOnRedConflicts = inputDataIn

            ' Passing Nothing clears the conflicts but leaves any earlier cache in place.
            If Me._walkOnRedConflicts IsNot Nothing Then
                Me._opposingCache = New Model.PedestrianCrossing.OpposingTrafficCache(Me)
            End If
        End Sub

        '================================================================

#Region "Pedestrian Outflow"
        Public Class QueueDelayResult
            Public ReadOnly Queue As MeasureModel.Occupancy
            Public ReadOnly Delay As DelayMetrics.PcuTotalDelay
            Public Sub New(queueIn As MeasureModel.Occupancy, delayIn As DelayMetrics.PcuTotalDelay)
                Me.Queue = queueIn
                Me.Delay = delayIn

            End Sub
        End Class

        ''' <summary>
        ''' Starting at the current step's StartIndex, each pass adds demand × timestep seconds to
        ''' the queue and then adds the running queue, in seconds, to the delay. With StartIndex 0,
        ''' end 2, demands 0.1, 0.2, 0.3 and 10 s steps, the queue goes 1, 3, 6 and the delay is 10.
        ''' </summary>
        Public Function ComputeQueueDelay(timestepEnd As Integer) As QueueDelayResult
            Dim timeSteps As Integer = Me._network.InputData.TimeSteps
            Cpdm.Timing.ModuloWrapper.WrapIntoRange(timestepEnd, timeSteps)
            Dim queue As Double = 0.0
            Dim timeCondition As New DelayMetrics.PcuTotalDelay(0.0, Kind.Hours)
            Dim i As Integer = Me.CurrentStep.StartIndex
            Do
                ' The demand index goes through WrapIntoRange, so i may run past the end of the
                ' cycle.
                Dim demand As Double = Me.CurrentStep.Demands(Cpdm.Timing.ModuloWrapper.WrapIntoRange(i, timeSteps))
                queue += demand * Me._network.InputData.TimestepLength.second
                timeCondition = timeCondition + New DelayMetrics.PcuTotalDelay(queue, Kind.Seconds)
                ' The exit test follows the first addition, so at least one step is always
                ' counted, and at most timeSteps + 1 steps from StartIndex.
                If Not (i < System.Math.Min(timestepEnd, Me.CurrentStep.StartIndex + timeSteps)) Then Exit Do
                i += 1
            Loop

            Return New QueueDelayResult(New MeasureModel.Occupancy(queue), timeCondition)
        End Function
#End Region

    End Class

End Namespace
