' Works out fixed penalty costs for each controller stream of a signal plan. ControllerDelayTable
' builds one ControllerDelay per stream when it is constructed. Each ControllerDelay adds up how
' far green periods run past their phase maximum or fall short of their minimum, scaled by the
' controller's penalty rates. It also turns the plan's overlap and constraint counts into costs.
Imports Utilities
Imports Utilities.Units
Imports FrameworkModelUnits.Flow
Imports FrameworkModelUnits
Imports TRANSYTDataModel
Imports System.Math
Imports SignalControl


Namespace App.Stopline.Timesteps
    ''' <summary>
    ''' Lookup keyed by controller stream object, filled once in the constructor from every value in
    ''' the plan's ControllerStreams. Dictionary.Add throws if the same stream object appears twice.
    ''' </summary>
    Friend Class ControllerDelayTable

        Public ReadOnly ControllerDelays As Dictionary(Of ControllerStreamModel, ControllerDelay)
        Public Sub New(ByVal signals As SignalPlan)
            Me.ControllerDelays = New Dictionary(Of ControllerStreamModel, ControllerDelay)()
            For Each item As ControllerStreamModel In signals.ControllerStreams.Values
                Me.ControllerDelays.Add(item, New ControllerDelay(signals, item))
            Next
        End Sub

    End Class

    Public Class ControllerDelay
        Public ReadOnly UnderGreenPenalty As Double
        Public ReadOnly OverGreenPenalty As Double
        Public ReadOnly FirstCountCost As Double
        Public ReadOnly SecondCountCost As Double


        ''' <summary>
        ''' All four costs are fixed here and the fields are read-only afterwards, so a changed
        ''' signal plan needs a new ControllerDelay.
        ''' </summary>
        Public Sub New(ByVal signals As SignalPlan, ByVal signalController As ControllerStreamModel)
            Dim underGreen As Double = 0.0
            Dim overGreen As Double = 0.0

            For Each phase As ControllerStreamPhase In signalController.Phases.Values
                For Each greenPeriod As PhaseGreenPeriod In phase.GreenPeriods
                    ' The penalty grows with the size of the breach, and durations exactly at the
                    ' limit add nothing. For example, with MaximumGreen 40, ActualDuration 45 and
                    ' a rate of 10, 50 is added to overGreen.
                    If greenPeriod.ActualDuration > phase.MaximumGreen Then
                        overGreen += signalController.Signals.PhaseMaximumBrokenPenalty * (greenPeriod.ActualDuration - phase.MaximumGreen)
                    End If

                    If greenPeriod.ActualDuration < phase.MinimumGreen Then
                        underGreen += signalController.Signals.PhaseMinimumBrokenPenalty * (phase.MinimumGreen - greenPeriod.ActualDuration)
                    End If
                Next
            Next

            Me.UnderGreenPenalty += underGreen
            Me.OverGreenPenalty += overGreen
            ' The two counts from the signal plan are turned into costs at different rates.
            ' Overlaps use IntergreenBrokenPenalty and constraint breaches use MaximumPenalty.
            Dim overlapCount As Integer = signals.CalculateOverlapPenalty(signalController)
            Me.FirstCountCost = overlapCount * signals.IntergreenBrokenPenalty
            Dim constraintCount As Integer = signals.CalculateConstraintPenalty(signalController)
            Me.SecondCountCost = constraintCount * signals.MaximumPenalty
        End Sub


    End Class


End Namespace
