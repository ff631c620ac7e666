' Adds an occupancy and a queue-back value to the stopline timestep, and always hands Red to the
' base as the pedestrian phase. The base constructor runs first, so the flows are validated before
' the occupancy and queue-back checks. When justPiIn is set, neither group of checks runs.
Namespace LaneOccupancy
Friend Class StoplineTimestepWithQueue
    Inherits App.Stopline.Timesteps.StoplineTimestepBase

    Public ReadOnly ResultOccupancy As MeasureModel.Occupancy
    Public ReadOnly QueueBack As MeasureModel.Occupancy

    Public Sub New(signalActualIn As Boolean,
                   signalEffectiveIn As Boolean,
                   resultGoFlowWithoutBlockingIn As FrameworkModelUnits.Flow.UnitFlowPCU,
                   resultGoFlowWithBlockingIn As FrameworkModelUnits.Flow.UnitFlowPCU,
                   resultOccupancyIn As MeasureModel.Occupancy,
                   resultEntryFlowIn As FrameworkModelUnits.Flow.UnitFlowPCU,
                   resultOutFlowIn As FrameworkModelUnits.Flow.UnitFlowPCU,
                   queueBackIn As MeasureModel.Occupancy,
                   justPiIn As Boolean)
        ' PedPhase is fixed to Red for this type, whatever the signal arguments are.
        MyBase.New(signalActualIn, signalEffectiveIn, OpposingFlowCapacity.PeriodColour.Red, resultGoFlowWithoutBlockingIn, resultGoFlowWithBlockingIn, resultEntryFlowIn, resultOutFlowIn, justPiIn)

        Me.ResultOccupancy = resultOccupancyIn
        Me.QueueBack = queueBackIn

        If Not justPiIn Then
            If (Double.IsNaN(Me.ResultOccupancy.value) Or Double.IsInfinity(Me.ResultOccupancy.value)) Then
                Throw New ArgumentException("ERROR: Occupancy is Odd!")
            End If

            ' The check reads the argument rather than the field, which holds the same value after
            ' the assignment above.
            If (Double.IsNaN(queueBackIn.value) Or Double.IsInfinity(queueBackIn.value)) Then
                Throw New ArgumentException("ERROR: Queue Back is Odd!")
            End If

            ' Zero is accepted and only negative occupancy or queue back throws. NaN was already
            ' rejected above, since it would pass this test.
            If Me.ResultOccupancy.value < 0.0 Then
                Throw New ArgumentException("ERROR: Stopline Timestep Occupancy is less than 0!!")
            End If

            If Me.QueueBack.value < 0.0 Then
                Throw New ArgumentException("ERROR: Stopline Timestep Queue back is less than 0!!")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Overloads with the same signature hides the base Dispose, which is not overridable. A call
    ''' made through a base-typed reference runs the base method, and both do nothing.
    ''' </summary>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

End Class
End Namespace
