' Runs repeated lane simulation trials over one network and packages the per-stream, per-lane and
' per-time-segment state into SimulationResults snapshots. SimulationRunner.Run prepares the
' streams and reports an empty snapshot. It then loops trials through
' Global.Events.SimulationRunner.Run, keeping an event log only for the early trials and sending
' throttled snapshots to the worker as SimulationProgressArgs. It returns a final snapshot once a
' stop condition is met. The ReadyFlag instance travels inside each progress argument, and Run
' polls that same flag to restart its refresh timer.
Imports Animation
Imports App.Traffic.Analysis
Imports Control
Imports DelayCalculation
Imports LaneSimulationModel.Vehicles
Imports ProgressReporting

Namespace LaneSimulation.Context
    Friend Class SimulationRunner
        Private network As LaneSimulationModel.Layout.Network
        Private stopwatch As New Stopwatch
        Private guiReady As New ReadyFlag

        ''' <summary>
        ''' Holds the options and the current animation log; every trial and every snapshot reads
        ''' from this one context.
        ''' </summary>
        Private processorVariables As SimulationContext

        Public Enum TrialStage
            Idle
            Active
        End Enum


        Sub New(optionsIn As SimulationOptions, networkIn As LaneSimulationModel.Layout.Network)
            processorVariables = New SimulationContext(optionsIn)
            network = networkIn
        End Sub


        ''' <summary>
        ''' Returns on the first of these: a trial run with a nonzero RunState (carrying its
        ''' message), all time segments able to stop, wall time past stopCriteriaTime.second,
        ''' cancellation, or StopCriteriaTrials trials completed.
        ''' </summary>
        Public Function Run(worker As IWorkerBase) As SimulationResults

            Dim trial = 1

            Dim simulationResult As EventLogView

            For Each ts In network.TrafficStreams
                ' Done once for all trials, before the first snapshot is built from these streams.
                ts.PrepareTimeSegments(processorVariables, True)
            Next

            Dim progressMessage = $"Running Simulation. (Trial: {trial})"

            If worker IsNot Nothing Then
                worker.ReportProgress(0, progressMessage)

                ' Only workers of this generic shape receive snapshots; other workers get just the
                ' percentage and the message.
                If TypeOf (worker) Is IWorker(Of SimulationRunner, SimulationProgressArgs, SimulationResults) Then

                    ' The initial snapshot has no event log and zero elapsed time.
                    DirectCast(worker, IWorker(Of SimulationRunner, SimulationProgressArgs, SimulationResults)).Process(New SimulationProgressArgs(guiReady, getLogString(trial, Nothing, 0)))

                End If

            End If

            ' Started here so the first refresh waits refreshSpeed seconds from the start of the
            ' run.
            stopwatch.Start()

            Dim timerStartTime = DateTime.Now

            Dim logString As SimulationResults = getLogString(trial, simulationResult, (DateTime.Now.Subtract(timerStartTime).TotalSeconds))

            Do

                ' Only trials 1 and 2 record an event log; from trial 3 on the log is cleared, so
                ' the captured view stays the one from trial 2.
                If trial - 1 > 1 Then
                    processorVariables.SetAnimationLog(Nothing)
                Else
                    processorVariables.SetAnimationLog(New EventLog)
                End If

                Vehicle.ResetIdCounter()

                ' Global forces the Events runner rather than this class, which has the same name.
                Dim executionRESULT = Global.Events.SimulationRunner.Run(worker, processorVariables, trial, network)

                If executionRESULT.RunState = 0 Then
                    ' With a single trial, the trial-1 log is kept; otherwise trial 1's log is
                    ' passed over and trial 2's log is wrapped.
                    If processorVariables.Options.StopCriteriaTrials = 1 OrElse trial >= 2 Then


                        If processorVariables.CurrentAnimationLog IsNot Nothing Then
                            simulationResult = New EventLogView(processorVariables.CurrentAnimationLog)
                        End If


                    End If
                Else

                    ' A nonzero RunState ends all trials: the log so far is wrapped, and the
                    ' returned snapshot carries the run's message.
                    If processorVariables.CurrentAnimationLog IsNot Nothing Then
                        simulationResult = New EventLogView(processorVariables.CurrentAnimationLog)
                    End If

                    logString = getLogString(trial, simulationResult, (DateTime.Now.Subtract(timerStartTime).TotalSeconds), executionRESULT.Message)
                    Return logString


                End If

                ' After a refresh the stopwatch is reset and stopped; it restarts only once the
                ' shared flag reports ready, so refreshes never outpace the receiver.
                If Not stopwatch.IsRunning AndAlso guiReady.Ready Then
                    stopwatch.Start()
                End If


                ' For example, refreshSpeed.second = 2 sends a snapshot once more than 2000 ms
                ' have passed since the timer last started.
                If stopwatch.ElapsedMilliseconds > processorVariables.Options.refreshSpeed.second * 1000 Then

                    logString = getLogString(trial, simulationResult, (DateTime.Now.Subtract(timerStartTime).TotalSeconds))


                    stopwatch.Reset()

                    If worker IsNot Nothing Then
                        worker.ReportProgress(33, $"Running Simulation. (Trial: {trial})")

                        If TypeOf (worker) Is IWorker(Of SimulationRunner, SimulationProgressArgs, SimulationResults) Then
                            DirectCast(worker, IWorker(Of SimulationRunner, SimulationProgressArgs, SimulationResults)).Process(New SimulationProgressArgs(guiReady, logString))
                        End If
                    End If


                End If

                ' Checked after every trial, before the time and trial limits.
                If allSimulationsComplete_RESULT(processorVariables) Then

                    Return getLogString(trial, simulationResult, (DateTime.Now.Subtract(timerStartTime).TotalSeconds))

                End If

                ' Compared in seconds against wall time since the loop began, so a long trial can
                ' run past the limit before this check sees it.
                If (DateTime.Now.Subtract(timerStartTime).TotalSeconds > processorVariables.Options.stopCriteriaTime.second) Then
                    Return getLogString(trial, simulationResult, (DateTime.Now.Subtract(timerStartTime).TotalSeconds))

                End If

                ' Cancellation is polled only when another trial would follow; the last trial
                ' returns through the Else branch regardless.
                If trial < processorVariables.Options.StopCriteriaTrials Then

                    If worker IsNot Nothing Then
                        If worker.CancellationPending Then
                            Return getLogString(trial, simulationResult, (DateTime.Now.Subtract(timerStartTime).TotalSeconds))
                        End If
                    End If


                    trial += 1
                Else


                    Return getLogString(trial, simulationResult, (DateTime.Now.Subtract(timerStartTime).TotalSeconds))

                End If

            Loop

        End Function

        ''' <summary>
        ''' Builds a full snapshot from the network's current state. For each stream it creates
        ''' TimesegmentCount TimesegmentResult entries. For each lane it creates one LaneQueueSeries
        ''' per time segment, built from AnimationSnapshot copies of that segment's inner entries.
        ''' </summary>
        Private Function getLogString(trial As Integer, simulationResult As EventLogView, elapsedTime As Double, Optional exceptionMessage As String = "") As SimulationResults
            Dim numberOfIntervals = processorVariables.Options.TimesegmentCount
            Dim tss As New List(Of TrafficStreamResult)

            For Each ts In network.TrafficStreams

                ' Sized by TimesegmentCount; a count of 0 gives empty arrays.
                Dim vehicleGenerationData(numberOfIntervals - 1) As TimesegmentResult

                For i = 0 To numberOfIntervals - 1
                    vehicleGenerationData(i) = New TimesegmentResult(ts, i, processorVariables.Options)
                Next

                Dim ldds As New Dictionary(Of String, LaneResult)

                For Each ld In ts.Lanes

                    Dim vehicleStatisticsData(numberOfIntervals - 1) As LaneQueueSeries

                    For i = 0 To numberOfIntervals - 1

                        ' Inner entry counts can differ from one time segment to the next, so each
                        ' array is sized separately.
                        Dim lastIndex = ld.Timesegments(i).TimeSegments.Length - 1

                        Dim vehicleLogData(lastIndex) As AnimationSnapshot

                        For j = 0 To lastIndex

                            vehicleLogData(j) = New AnimationSnapshot(ld.Timesegments(i).TimeSegments(j))

                        Next

                        vehicleStatisticsData(i) = New LaneQueueSeries(ld.Timesegments(i), vehicleLogData, processorVariables.Options)

                    Next

                    ' Keyed by lane Id; two lanes with the same Id in one stream make Add throw.
                    ldds.Add(ld.Id, New LaneResult(ld.Id, vehicleStatisticsData))


                Next

                tss.Add(New TrafficStreamResult(ts.Name, vehicleGenerationData, ldds))

            Next

            ' The elapsed seconds become a TimeSpan inside ResultOptions, together with the trial
            ' number reached.
            Return New SimulationResults(tss, New ResultOptions(processorVariables.Options, trial, TimeSpan.FromSeconds(elapsedTime)), simulationResult, exceptionMessage)


        End Function

        Private Function allSimulationsComplete_RESULT(processorVariablesIn As SimulationContext) As Boolean
            Return StopChecker.AllTimesegmentsCanStop(processorVariablesIn, network)
        End Function
    End Class

    ''' <summary>
    ''' Progress payload handed to IWorker.Process: the same ReadyFlag instance that Run polls, plus
    ''' the snapshot to display.
    ''' </summary>
    Friend Class SimulationProgressArgs

        Private guiReadyForRefreshPrivate As ReadyFlag
        Private resultsPrivate As SimulationResults

        Public ReadOnly Property GuiReadyForRefresh As ReadyFlag
            Get
                Return guiReadyForRefreshPrivate
            End Get
        End Property

        Public ReadOnly Property Results As SimulationResults
            Get
                Return resultsPrivate
            End Get
        End Property

        Public Sub New(guiReadyForRefreshIn As ReadyFlag, resultsIn As SimulationResults)
            guiReadyForRefreshPrivate = guiReadyForRefreshIn
            resultsPrivate = resultsIn
        End Sub

    End Class
End Namespace
