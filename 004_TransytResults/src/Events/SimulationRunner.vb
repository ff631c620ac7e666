' Runs one trial of the event-driven traffic simulation. It resets the result store, prepares each
' stream's time segments and seeds the queue with time-segment, location, controller-cycle and
' optional logging events. It then repeatedly takes the next event, builds a SimulationStep from
' its time and hands it to the network object the event names. Handlers queue further events: the
' time-segment chain of start, midpoint, end and next start, plus the animation and logging
' events. The loop ends when the period ends, the worker asks to cancel or an exception is thrown.
' A SimulationException becomes a Failed result, and any other exception leaves Run.
Imports Animation
Imports Control
Imports Cpdm.Units
Imports LaneSimulation.Context
Imports LaneSimulationModel.Layout
Imports LaneSimulationModel.Vehicles
Imports Localisation
Imports ProgressReporting

Namespace Events
Class SimulationRunner
    ''' <summary>
    ''' Outcome handed back to the caller; Message carries the exception text for a failed run and
    ''' is empty otherwise.
    ''' </summary>
    Public Class RunResult
        Public Property RunState As RunStatus
        Public Property Message As String

        Public Sub New(runStateIn As RunStatus, Optional messageIn As String = "")
            RunState = runStateIn
            Message = messageIn
        End Sub
    End Class

    Public Enum RunStatus
        Completed
        Cancelled
        Failed
    End Enum

    'Runs to the simulation and generates the animation files

    Public Shared Function Run(BackgroundWorker As IWorkerBase, simulationRun As SimulationContext, trial As Integer, roadNetwork As Network) As RunResult
        ' Ends up as minus twice the longest controller cycle time, or zero when there are no
        ' controller streams. Controller cycles are started at this negative time, ahead of time
        ' zero.
        Dim VehicleGeneratingWindowInterval As Duration = Duration.Zero
        For Each sc In roadNetwork.ControllerStreams
            ' The comparison negates the stored value, so this keeps the maximum cycle time as a
            ' negative Duration. Example: cycle times of 60 and 90 s give 0, then -60, then -90,
            ' and -180 s after the doubling below.
            If sc.CycleTime > VehicleGeneratingWindowInterval.second * -1 Then
                VehicleGeneratingWindowInterval = New Duration(sc.CycleTime * -1, Kind.Seconds)
            End If
        Next
        'multiply by 2 to ensure there's no gaps in the time for vehicles to be generated, given that this
        'will happen at different times for different vehicles, (due to different speeds and desired last-moved times)
        VehicleGeneratingWindowInterval = VehicleGeneratingWindowInterval * 2
        ' The first step sits at the negative start time, so the queued startCycle events at that
        ' time pass the in-the-past check.
        Dim ve As New SimulationStep(simulationRun, trial, VehicleGeneratingWindowInterval)

        ' Clears results from any previous trial before new events are queued into them.
        simulationRun.Results.Reset()

        For Each stream In roadNetwork.TrafficStreams
            stream.PrepareTimeSegments(simulationRun, False)
        Next

        ScheduleTimeSegmentEvents(simulationRun)
        ' This is called before the Try, so the SimulationException thrown for a network with no
        ' traffic streams leaves Run instead of becoming a Failed result.
        ScheduleInitialEvents(simulationRun, roadNetwork, VehicleGeneratingWindowInterval)

        Dim prev As SimulationEvent = Nothing

        Try
            Do
                If BackgroundWorker.CancellationPending Then
                    Exit Do
                End If
                Dim [ev] = simulationRun.Results.GetAndRemoveNextEvent()
                ' A SimulationException is not raised here, so an empty queue is not turned into a
                ' Failed result.
                If [ev] Is Nothing Then Throw New Exception("Error")

                ' An event earlier than the current step would move simulated time backwards, so
                ' the run stops with a diagnostic. The message names the previous and current
                ' events and their times.
                If ve.Time > [ev]._time Then
                    Dim s = "The current simulation event cannot be processed as it occurs in the past. "
                    If TypeOf [ev] Is SignalEvent Then
                        ' Only an effective-green start gets the stage-overlap hint, because start
                        ' and end displacements move that time away from the stage boundary.
                        If DirectCast([ev], SignalEvent)._type = StateD.effectiveGreenBegins Then
                            s = s + "This might be due to start/end displacements causing stages to overlap." + vbCrLf + vbCrLf
                        Else
                            s = s + "This might indicate a problem with the network configuration." + vbCrLf + vbCrLf
                        End If
                    Else
                        s = s + "This might indicate a problem with the network configuration." + vbCrLf + vbCrLf
                    End If
                    s = s + "Previous event:   " & If(prev IsNot Nothing, prev.ToString, "event doesn't exist") & " (occurs at " & prev._timeSeconds & "s)" & vbCrLf + vbCrLf
                    s = s + "Current event: " & [ev].ToString() & " (occurs at " & [ev]._timeSeconds & "s)"

                    Throw New Exception(s)
                End If
                ' Every handler below receives this step, so the trial, time and segment index
                ' seen by a handler always come from the current event.
                ve = New SimulationStep(simulationRun, trial, [ev]._time)
                ' A step in a segment at or past the count falls beyond the last time segment.
                ' Only time-segment events are still handled there, so the chain can reach
                ' timePeriodEnds. Skipped events do not become prev, and logging events skipped
                ' here are not requeued.
                If (ve.TimeSegment + 1) > simulationRun.Options.TimesegmentCount Then
                    If Not TypeOf [ev] Is TimeSegmentEvent Then
                        Continue Do
                    End If
                End If
                If SimulationLog.IsActive Then
                    SimulationLog.CurrentTrial = trial
                    SimulationLog.CurrentTime = ve
                End If

                If TypeOf [ev] Is RemoveFromWindowEvent Then
                    With CType([ev], RemoveFromWindowEvent)
                        DirectCast(._window, IFlowSource).ApplyQueue(simulationRun, ve, CType([ev], RemoveFromWindowEvent))
                    End With
                End If

                ' Only vehicleEnters is accepted and nothing is done with it; any other kind
                ' throws.
                If TypeOf [ev] Is StreamVehicleEvent Then
                    With CType([ev], StreamVehicleEvent)
                        Select Case ._type
                            Case StateG.vehicleEnters
                            Case Else
                                Throw New Exception("Unknown Vehicle Event Type")
                        End Select
                    End With
                End If

                If TypeOf [ev] Is LocationEvent Then
                    With CType([ev], LocationEvent)
                        Select Case ._type
                            Case StateA.generateVehicles
                                ' The third argument is True only for the StateA.start event
                                ' queued at time zero.
                                ._location.GenerateVehicles(simulationRun, ve, False)
                            Case StateA.start
                                ._location.GenerateVehicles(simulationRun, ve, True)
                            Case Else
                                Throw New Exception("Unknown Location Event Type")
                        End Select

                    End With
                End If

                If TypeOf [ev] Is VehicleEvent Then
                    With CType([ev], VehicleEvent)
                        Select Case ._type
                            Case StateE.arrive
                                ._lane.AddArrivingVehicle(simulationRun, ve, ._vehicle)
                            Case StateE.signalsGoGreen
                                ._lane.ScheduleNextDeparture(simulationRun, ve)
                            Case StateE.depart
                                ._lane.DepartVehicle(simulationRun, ve, ._vehicle)
                            Case Else
                                Throw New Exception("Unknown Vehicle Event Type")
                        End Select
                    End With
                End If

                ' The mapping is actual green begins to Activate, effective green begins to Block,
                ' actual green ends to Deactivate and effective green ends to Unblock.
                If TypeOf [ev] Is SignalEvent Then
                    With CType([ev], SignalEvent)
                        Select Case ._type
                            Case StateD.actualGreenBegins
                                ._itemWithSignals.Signals.Activate(simulationRun, ve)
                            Case StateD.effectiveGreenBegins
                                ._itemWithSignals.Signals.Block(simulationRun, ve)
                            Case StateD.actualGreenEnds
                                ._itemWithSignals.Signals.Deactivate(simulationRun, ve)
                            Case StateD.effectiveGreenEnds
                                ._itemWithSignals.Signals.Unblock(simulationRun, ve)
                            Case Else
                                Throw New Exception("Unknown Pedestrian Event Type")
                        End Select
                    End With
                End If

                ' noteStartOfMethodOfControlStage has no case here and reaches the throw.
                If TypeOf [ev] Is JunctionStageEvent Then
                    With CType([ev], JunctionStageEvent)
                        Select Case ._type
                            Case StateC.stageStarts
                                ._stage.Run(simulationRun, ve)
                            Case StateC.stageEnds
                                ._stage.Finish(simulationRun, ve)
                            Case StateC.startCycle
                                ._stage.Controller.ScheduleStage(simulationRun, ve)
                            Case Else
                                Throw New Exception("Unknown Pedestrian Event Type")
                        End Select
                    End With
                End If

                If TypeOf [ev] Is TimeSegmentEvent Then
                    With CType([ev], TimeSegmentEvent)
                        Select Case ._type
                            Case StateF.timePeriodEnds
                                ' This is the normal exit: occupancy is finalised and Completed is
                                ' returned.
                                FinishTimePeriod(simulationRun, roadNetwork.TrafficStreams, ve)
                                Return New RunResult(RunStatus.Completed)
                            Case StateF.animationResults
                                ' Snapshot slots per segment, and the slot this time falls into
                                ' within the segment. Example: a 60 s segment with a 5 s capture
                                ' interval gives 12 slots, and t = 67 s gives index 13, which is
                                ' slot 1.
                                Dim numSegmentsInALightCycle As Integer = CInt(Duration.Divide(simulationRun.Options.TimeSegmentLength, simulationRun.Options.captureInterval))
                                Dim timeIndex As Integer = CInt(Math.Floor(Duration.Divide(ve.Time, simulationRun.Options.captureInterval)))
                                Dim timeIndexInCurrentLightCycle = timeIndex Mod numSegmentsInALightCycle
                                For Each ts In roadNetwork.TrafficStreams
                                    ts.UpdateFlows(simulationRun, ve, timeIndexInCurrentLightCycle)
                                Next
                                ' The next snapshot is queued only while it is before the end of
                                ' the last segment. Example: four 60 s segments with 5 s capture
                                ' give a total of 240 s, so index 47 queues nothing more. The 1 µs
                                ' offset places the event just past the slot boundary, so the
                                ' floor above yields the new index.
                                If (timeIndex + 1) * simulationRun.Options.captureInterval < simulationRun.Options.TimeSegmentLength * simulationRun.Options.TimesegmentCount Then
                                    simulationRun.Results.AddEvent(New TimeSegmentEvent((timeIndex + 1) * simulationRun.Options.captureInterval + New Duration(0.000001, Kind.Seconds), StateF.animationResults))
                                End If
                            Case StateF.timeSegmentStart
                                For Each ts In roadNetwork.TrafficStreams
                                    ts.ProcessDepartures(simulationRun, ve)
                                Next
                                ' Schedules this segment's midpoint and end, each 1 µs past the
                                ' exact time. Example: a 60 s segment starting at 0 gives a
                                ' midpoint at 30 s and an end at 60 s, each plus 1 µs.
                                simulationRun.Results.AddEvent(New TimeSegmentEvent(ve.TimeSegment * simulationRun.Options.TimeSegmentLength + simulationRun.Options.TimeSegmentLength / 2.0 + New Duration(0.000001, Kind.Seconds), StateF.timeSegmentMidpoint))
                                simulationRun.Results.AddEvent(New TimeSegmentEvent((ve.TimeSegment + 1) * simulationRun.Options.TimeSegmentLength + New Duration(0.000001, Kind.Seconds), StateF.timeSegmentEnd))
                            Case StateF.timeSegmentEnd
                                For Each ts In roadNetwork.TrafficStreams
                                    ' The end event lies just past the boundary, so ve already
                                    ' reports the following segment; one is subtracted to
                                    ' accumulate the segment that has finished.
                                    ts.AccumulateDelays(simulationRun, New SimulationStep(ve.Trial, ve.Time, ve.TimeSegment - 1))
                                Next
                                ' Example with two 60 s segments: the end at 60 s plus 1 µs has
                                ' segment 1 and starts the next segment at the same time. The end
                                ' at 120 s plus 1 µs has segment 2 and ends the period.
                                If ve.TimeSegment >= simulationRun.Options.TimesegmentCount Then
                                    simulationRun.Results.AddReadyEvent(New TimeSegmentEvent(ve.Time, StateF.timePeriodEnds))
                                Else
                                    simulationRun.Results.AddReadyEvent(New TimeSegmentEvent(ve.Time, StateF.timeSegmentStart))
                                End If
                            Case StateF.timeSegmentMidpoint
                                For Each ts In roadNetwork.TrafficStreams
                                    ' Arrivals use the same one-less segment index as the delay
                                    ' accumulation at the segment end.
                                    ts.ProcessArrivals(simulationRun, New SimulationStep(ve.Trial, ve.Time, ve.TimeSegment - 1))
                                Next
                            Case Else
                                Throw New Exception("Unknown System Event Type")
                        End Select
                    End With
                End If

                If TypeOf [ev] Is WindowPauseEvent Then
                    With CType([ev], WindowPauseEvent)
                        ' Only pause requests act; an unpause has no case and is ignored without
                        ' error.
                        Select Case ._type
                            Case StateB.pause
                                ._lane.DepartingVehsWindowForControllingFlow.AddPath(ve, ._path)
                        End Select
                    End With
                End If

                If TypeOf [ev] Is LoggingEvent Then
                    With CType([ev], LoggingEvent)
                        LogFlows(ve, CType([ev], LoggingEvent), simulationRun, roadNetwork.TrafficStreams)
                        ' The sampling tick requeues itself, so logging repeats every _interval
                        ' seconds until events beyond the last segment are skipped. Example: the
                        ' first tick at 0 s with interval 1 gives ticks at 1, 2, 3 s and so on.
                        simulationRun.Results.AddEvent(New LoggingEvent(New Duration(ve.Time.second + ._interval, Kind.Seconds), ._interval, ._trafficStreamId))
                    End With
                End If

                ' Kept only for the in-the-past error message.
                prev = [ev]
            Loop While True
        Catch ex As SimulationException
            ' Occupancy is still finalised for the partial run before the failure is reported.
            FinishTimePeriod(simulationRun, roadNetwork.TrafficStreams, ve)
            Return New RunResult(RunStatus.Failed, ex.Message)
        End Try

        ' Reached only when the loop exits on a cancellation request.
        Return New RunResult(RunStatus.Cancelled)
    End Function

    Private Shared Sub FinishTimePeriod(simulationRun As SimulationContext, trafficStreams As List(Of TrafficStream), t As SimulationStep)
        For Each ts In trafficStreams
            ts.UpdateOccupancy(simulationRun, t)
        Next
        SimulationLog.WriteEntry("TimePeriod finished", True)
    End Sub

    ''' <summary>
    ''' Writes a flow sample only when an animation log exists and for trials after the first. Only
    ''' movements listed in FlowSamplingMovements are sampled, and each sample is summed over all
    ''' lanes of its stream. Lanes whose controlling window is not a VehicleWindow add to the total
    ''' flow only. The Adjusted, Capped and Raw selections go into the variables named ped,
    ''' uncleared and cleared, and FlowEvent receives them in the order cleared, ped, uncleared and
    ''' then the total.
    ''' </summary>
    Private Shared Sub LogFlows(ve As SimulationStep, loggingEvent As LoggingEvent, simulationRun As SimulationContext, trafficStreams As List(Of TrafficStream))
        If Not (simulationRun.CurrentAnimationLog Is Nothing) Then
            If ve.Trial > 1 Then
                For Each ts In trafficStreams
                    For Each dest In ts.Movements
                        If simulationRun.Options.FlowSamplingMovements.Contains(dest.ToKey) Then
                            Dim timeSeriesFlows = New FlowRate
                            Dim controllingFlowPedFlow = New FlowRate
                            Dim controllingFlowUnclearedFlow = New FlowRate
                            Dim controllingFlowClearedFlow = New FlowRate
                            For Each currentLane In ts.Lanes
                                timeSeriesFlows += currentLane.DepartingVehsWindow.TotalFlow
                                If TypeOf currentLane.DepartingVehsWindowForControllingFlow Is VehicleWindow Then
                                    With CType(currentLane.DepartingVehsWindowForControllingFlow, VehicleWindow)
                                        controllingFlowPedFlow += .FlowInternal(dest, ve, VehicleWindow.FlowSelection.Adjusted)
                                        controllingFlowUnclearedFlow += .FlowInternal(dest, ve, VehicleWindow.FlowSelection.Capped)
                                        controllingFlowClearedFlow += .FlowInternal(dest, ve, VehicleWindow.FlowSelection.Raw)
                                    End With
                                End If
                            Next
                            simulationRun.CurrentAnimationLog.Add(New FlowEvent(ve.Time, ts.Name, dest.ToKey, controllingFlowClearedFlow, controllingFlowPedFlow, controllingFlowUnclearedFlow, timeSeriesFlows))
                        End If
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Location start events are queued at time zero only for locations that generate traffic. Each
    ''' non-null controller starts its cycle from its first stage at the negative generating-window
    ''' time. A one-second sampling tick is added when sampling is enabled. The empty-network check
    ''' comes after the events are queued.
    ''' </summary>
    Private Shared Sub ScheduleInitialEvents(simulationRun As SimulationContext, roadNetwork As Network, VehicleGeneratingWindowInterval As Duration)

        For Each loc As OdMatrixLocation In roadNetwork.Locations
            If loc.GenerateTraffic Then
                simulationRun.Results.AddEvent(New LocationEvent(Duration.Zero, StateA.start, loc))
            End If
        Next

        For Each cont In roadNetwork.ControllerStreams
            If Not cont Is Nothing Then
                simulationRun.Results.AddEvent(New JunctionStageEvent(VehicleGeneratingWindowInterval, StateC.startCycle, cont.Stages.First))
            End If
        Next

        If simulationRun.Options.DoSampling Then
            simulationRun.Results.AddEvent(New LoggingEvent(Duration.Zero, 1, ""))
        End If

        If roadNetwork.TrafficStreams.Count = 0 Then Throw New SimulationException(Translator.Translate("Network does not contain any traffic streams."))
    End Sub

    ''' <summary>
    ''' Seeds the segment chain with the first segment start and the first animation snapshot, both
    ''' at time zero.
    ''' </summary>
    Private Shared Sub ScheduleTimeSegmentEvents(simulationRun As SimulationContext)
        simulationRun.Results.AddEvent(New TimeSegmentEvent(Duration.Zero, StateF.timeSegmentStart))
        simulationRun.Results.AddEvent(New TimeSegmentEvent(Duration.Zero, StateF.animationResults))
    End Sub

End Class
End Namespace
