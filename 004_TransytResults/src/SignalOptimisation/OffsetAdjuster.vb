' Greedily improves a signal plan in one-unit steps, judged by the value the simulation runner
' returns, where lower is better. Each whole stream is moved first, then each single stage start.
' A step is kept when the value does not rise and is undone from a snapshot otherwise. Both passes
' run once, in that order, as soon as the object is built.
Imports ModelNetworks
Imports SignalControl

Namespace SignalOptimisation
    Friend Class OffsetAdjuster
        Private network As ISimulationRunner
        Private signalPlan As SignalPlan
        Public Sub New(ByVal signalsIn As SignalPlan, ByVal networkIn As ISimulationRunner, ByVal bwIn As System.ComponentModel.BackgroundWorker)
            Me.network = networkIn
            Me.signalPlan = signalsIn
            Me.AdjustStreamOffsets()
            Me.AdjustStageOffsets()
        End Sub
        Public Sub AdjustStreamOffsets()
            Dim startingDelay As Double = Me.network.ComputeValue(0, True)
            For Each current As ControllerStreamModel In Me.signalPlan.ControllerStreams.Values
                Dim dictionary As Dictionary(Of Integer, Integer) = current.GetStartTimes()
                current.ShiftStages(1)
                Dim newDelay = Me.network.ComputeValue(0, True)
                ' An equal value counts as no worse, so ties keep the shift.
                If newDelay > startingDelay Then
                    current.RestoreStartTimes(dictionary)
                Else
                    startingDelay = newDelay
                End If
            Next
        End Sub
        Public Sub AdjustStageOffsets()
            Dim startingDelay As Double = Me.network.ComputeValue(0, True)
            For Each stream As ControllerStreamModel In Me.signalPlan.ControllerStreams.Values
                For Each transytStage As Stage In stream.TRANSYTStages.Values
                    Dim dictionary As Dictionary(Of Integer, Integer) = stream.GetStartTimes()
                    ' Advancing one stage changes its own length and its neighbour's, so the move
                    ' is undone as soon as any stream becomes invalid, before the network is
                    ' evaluated.
                    transytStage.AdvanceStartTime(1)
                    If Not Me.signalPlan.ValidateAllStreams(False) Then
                        stream.RestoreStartTimes(dictionary)
                    Else
                        Dim newDelay = Me.network.ComputeValue(0, True)
                        If newDelay > startingDelay Then
                            stream.RestoreStartTimes(dictionary)
                        Else
                            startingDelay = newDelay
                        End If
                    End If

                Next
            Next
        End Sub

    End Class

End Namespace
