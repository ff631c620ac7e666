' Models a signal-controlled stopline as a cell-transmission link, holding one StoplineState per
' cycle timestep. InitializeRun builds those states. The base run then calls the overrides in
' turn: UpdateLinkTimesteps picks the previous and current states from the clock, and Prepare
' carries the queue-release fields forward. The FlowDistributor installed in the constructor asks
' ComputeQueueOutFlow for the stopline's queue discharge. That method holds back the queue for a
' computed stop time after arrivals meet a go flow, then releases it at up to saturation flow. Run
' drops every state reference when it ends, so InitializeRun must run again before the next run.
Imports Cpdm.Units

Namespace Cpdm.Control
    Public Class StoplineModel
        Inherits App.Traffic.Flow.GivewayLinkModel

        ''' <summary>
        ''' One state per timestep of the cycle, indexed by the clock's timestep numbers; the same
        ''' objects are also held in Timesteps2 and Timesteps.
        ''' </summary>
        Public TimestepStates() As StoplineState

        ''' <summary>
        ''' Set by UpdateLinkTimesteps on each step; Nothing before the first update and after Run
        ''' ends.
        ''' </summary>
        Public PreviousState As StoplineState
        Public CurrentState As StoplineState

        Public Sub New(networkIn As App.NetworkSimulation.NetworkSimulator, inputDataIn As NetworkModel.CtmLink)
            MyBase.New(networkIn, inputDataIn)

            ' The distributor gets ComputeQueueOutFlow as a callback, so the queue out-flow is
            ' worked out whenever the distributor asks for it, not at construction.
            Me.State = New Cpdm.Stoplines.FlowDistributor(networkIn, Me, New Cpdm.Stoplines.DoubleProvider(AddressOf Me.ComputeQueueOutFlow))
        End Sub

        Public Overrides Sub InitializeRun()
            MyBase.InitializeRun()

            ReDim Me.TimestepStates(Me._network.InputData.TimeSteps - 1)  'Pre-allocate for speed
            ReDim Me.Timesteps2(Me._network.InputData.TimeSteps - 1)  'Pre-allocate for speed
            ReDim Me.Timesteps(Me._network.InputData.TimeSteps - 1)  'Pre-allocate for speed

            ' Each timestep gets one StoplineState that all three arrays point to, so a write
            ' through any one array is seen through the other two.
            For i As Integer = 0 To Me._network.InputData.TimeSteps - 1  'Express the first dimension just once
                Me.TimestepStates(i) = New StoplineState(Me.InputData.Timesteps(i))
                Me.Timesteps2(i) = Me.TimestepStates(i)
                Me.Timesteps(i) = Me.Timesteps2(i)
            Next
            For i As Integer = 0 To Me._network.InputData.TimeSteps - 1
                Me.Timesteps2(i).StartIndex = 0
                Me.TimestepStates(i).ProcessedCount = 0

                ' Each state gets its own zeroed demand array, one slot per timestep of the cycle.
                ReDim Me.Timesteps2(i).Demands(Me._network.InputData.TimeSteps - 1)
                For j As Integer = 0 To Me._network.InputData.TimeSteps - 1
                    Me.Timesteps2(i).Demands(j) = 0
                Next
            Next
        End Sub

        Public Overrides Sub Run()
            MyBase.Run()
            ' Releases the per-timestep states once the run is over; UpdateLinkTimesteps would
            ' fail on the Nothing array until InitializeRun rebuilds it.
            Me.TimestepStates = Nothing
            Me.PreviousState = Nothing
            Me.CurrentState = Nothing
        End Sub

        Public Overrides Sub UpdateLinkTimesteps()
            MyBase.UpdateLinkTimesteps()
            ' Prepare and ComputeQueueOutFlow both read these two references, so this update has
            ' to come first on every step.
            Me.PreviousState = Me.TimestepStates(Me.Clock.PreviousTimestep)
            Me.CurrentState = Me.TimestepStates(Me.Clock.CurrentTimestep)
        End Sub

        Public Overrides Sub Prepare()
            MyBase.Prepare()

            ' Copies the release flag, remaining stop time, carry-over delay and recorded time
            ' forward, so a hold started on an earlier step keeps counting down across steps.
            Me.CurrentState.IsReleasing = Me.PreviousState.IsReleasing
            Me.CurrentState.StopTime = Me.PreviousState.StopTime
            Me.CurrentState.CarryOverDelay = Me.PreviousState.CarryOverDelay
            Me.CurrentState.RecordedTime = Me.PreviousState.RecordedTime
        End Sub

        ''' <summary>
        ''' Returns the queue discharge for this step. It uses the current state's release flag and
        ''' stop time, the previous step's potential flow and accumulated queue, and the current
        ''' step's go flow.
        ''' </summary>
        Private Function ComputeQueueOutFlow() As Double
            Dim stopline_Next As Cpdm.Cycles.SimulationResults = Me.CurrentStep
            Dim stopline As Cpdm.Cycles.SimulationResults = Me.PreviousStep

            Dim outFlow As Double = 0D

            ' A hold can only start on links that are signal controlled and not give-way; on other
            ' links only the countdown and release below apply.
            If Me.InputData._isSignalControlled And Not Me.InputData._isGiveway Then   'Not inc speed calcs
                If Me.CurrentState.IsReleasing = False Then
                    Dim arrivals As Double = stopline.PotentialFlow
                    Dim goFlow As Double = stopline_Next.ResultGoFlow

                    ' A hold starts only when there were arrivals on the previous step and there
                    ' is go flow now. Its length is arrivals over go flow minus the average cruise
                    ' time, floored at zero.
                    If arrivals > 0 And goFlow > 0 Then 'OK so find if we can or cannot go
                        Me.CurrentState.IsReleasing = True

                        If FeatureToggles.FeatureFlags.EnableFeature1 Then
                            ' With the flag set, the cruise time and the result are both rounded
                            ' half away from zero to whole seconds. For example, arrivals 12 and
                            ' go flow 0.5 give 24; a cruise time of 9.4 s rounds to 9, so the stop
                            ' time is 15 s. Without the flag it is 14.6 s.
                            Dim ct As Duration = New Duration(System.Math.Round(Me._inputData.AverageCruiseTime.second, MidpointRounding.AwayFromZero), Kind.Seconds)
                            Me.CurrentState.StopTime = New Duration(System.Math.Round(arrivals / goFlow - ct.second, MidpointRounding.AwayFromZero), Kind.Seconds)
                            If Me.CurrentState.StopTime.second < 0 Then
                                Me.CurrentState.StopTime = Duration.Zero
                            End If
                        Else
                            Me.CurrentState.StopTime = New Duration(arrivals / goFlow - Me._inputData.AverageCruiseTime.second, Kind.Seconds)
                            If Me.CurrentState.StopTime.second < 0 Then
                                Me.CurrentState.StopTime = Duration.Zero
                            End If
                        End If
                    End If
                End If
            End If

            ' While stop time remains, nothing leaves and the timer drops by one timestep length.
            ' It may end below zero, for example 0.6 s minus 2 s, and the next call then takes the
            ' release branch.
            If CurrentState.StopTime.second > 0 Then
                outFlow = 0D   'This is the only method that can take us from Queue to no Queue

                If FeatureToggles.FeatureFlags.EnableFeature1 Then
                    Me.CurrentState.StopTime = New Duration(System.Math.Round(Duration.Subtract(Me.CurrentState.StopTime, Me._network.InputData.TimestepLength).second, MidpointRounding.AwayFromZero), Kind.Seconds)
                Else

                    Me.CurrentState.StopTime = Duration.Subtract(Me.CurrentState.StopTime, Me._network.InputData.TimestepLength)
                End If
            Else
                ' Ending the hold clears the flag, so a later step with arrivals and go flow can
                ' start a new hold.
                Me.CurrentState.IsReleasing = False
                Dim stop_queueLast As Double = PreviousStep.AccumulatedQueue

                ' By operator precedence, only the accumulated queue is divided by the timestep
                ' seconds. With an initial queue of 5, an accumulated queue of 4 and a 2 s step,
                ' this gives 5 - 2 = 3.
                outFlow = Me.InputData._initialQueue.value - stop_queueLast / _network.InputData.TimestepLength.second
                outFlow = System.Math.Max(0, outFlow)
                ' The cap is the saturation flow per second times the timestep seconds. For
                ' example, 0.5 × 2 = 1, so the 3 above is cut to 1.
                Dim maxOutFlow As Double = Me.InputData._saturationFlow.second * Me._network.InputData.TimestepLength.second
                If outFlow > maxOutFlow Then outFlow = maxOutFlow
            End If

            Return outFlow

        End Function

        Protected Overrides Sub ApplyFlowLimit()
            'Calculate the Link Sfats
            PropagateFlow()
            ' Stamps the state with the clock time once flow has propagated, and Prepare carries
            ' that stamp forward to later steps.
            CurrentState.RecordedTime = Me.Clock.CurrentTime
        End Sub

    End Class
End Namespace
