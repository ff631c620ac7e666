' Runs a lane simulation either on the calling thread or on a background task, and reports results
' through the single ResultsRecieved event. RunAsync hands the simulation to the task, OnDoWork
' runs it, OnProgressChanged forwards intermediate results, and OnCompleted forwards the final
' results, or Nothing after an error. Each run first calls CancelAndWait, so at most one
' background run is active at a time.
Namespace Transyt.Simulation
Friend Class SimulationRunner
#Region "Fields"
    Public Event ResultsRecieved As ResultsReadyHandler
    Private WithEvents _bw As New ProgressReporting.BackgroundTask(Of LaneSimulation.Context.SimulationRunner, LaneSimulation.Context.SimulationProgressArgs, App.Traffic.Analysis.SimulationResults)(1)
    ''' <summary>
    ''' Set by RunAsync and cleared by CancelAndWait and by OnCompleted before the final event is
    ''' raised, so handlers already see Running as False.
    ''' </summary>
    Private isRunning As Boolean = False
#End Region
#Region "Properties"
    Public ReadOnly Property Running As Boolean
        Get
            Return isRunning
        End Get
    End Property
#End Region
#Region "Methods"
#Region "Methods - Public"
    Public Sub Dispose()
        CancelAndWait()
        _bw = Nothing
    End Sub


    ''' <summary>
    ''' Runs on the caller's thread with progress sent to the given worker, then raises one event
    ''' with finalResults True and triggerRefresh False; Running is not changed.
    ''' </summary>
    Public Sub RunBlocking(simulation As LaneSimulation.Context.SimulationRunner, worker As ProgressReporting.IWorkerBase)
        CancelAndWait()

        Dim results As App.Traffic.Analysis.SimulationResults = simulation.Run(New ProgressReporting.ProgressReporter(worker, 100, ""))
        RaiseEvent ResultsRecieved(results, True, False)
    End Sub


    Public Sub RunAsync(simulation As LaneSimulation.Context.SimulationRunner)
        CancelAndWait()
        _bw.Start(simulation)
        isRunning = True
    End Sub


    Public Sub CancelAndWait()
        If _bw.IsBusy Then
            _bw.Cancel()

            ' Spins until IsBusy reports False, pumping the message loop meanwhile so queued
            ' UI-thread events can still be handled; any exception thrown while pumping is
            ' discarded and the wait goes on.
            While _bw.IsBusy
                Try
                    Application.DoEvents()
                Catch
                End Try
            End While
        End If
        isRunning = False
    End Sub
#End Region
#Region "Methods - Private"
    Private Sub OnDoWork(
     sender As Object,
     e As ProgressReporting.WorkPayload(Of LaneSimulation.Context.SimulationRunner, App.Traffic.Analysis.SimulationResults)
    ) Handles _bw.DoWork
        ' e.Argument is the simulation passed to Start in RunAsync; the task itself is given to
        ' Run as its progress reporter.
        Dim results As App.Traffic.Analysis.SimulationResults = e.Argument.Run(
            _bw
        )
        e.Result = results
    End Sub


    Private Sub OnProgressChanged(
     sender As Object,
     e As ProgressReporting.ProgressState(Of LaneSimulation.Context.SimulationProgressArgs)
    ) Handles _bw.ProgressChangedWithState
        Dim results As LaneSimulation.Context.SimulationProgressArgs = e.State
        ' Ready is held False while listeners handle the intermediate results and is set back to
        ' True once they return; the flag object comes with the progress arguments.
        results.GuiReadyForRefresh.Ready = False

        RaiseEvent ResultsRecieved(
            results.Results, False, True
        )

        results.GuiReadyForRefresh.Ready = True
    End Sub


    Private Sub OnCompleted(
     sender As Object,
     e As ProgressReporting.CompletionResult(Of App.Traffic.Analysis.SimulationResults)
    ) Handles _bw.RunWorkerCompleted
        If e.Error Is Nothing Then
            Dim results As App.Traffic.Analysis.SimulationResults = e.Result

            ' The warning is shown, but the partial results are still raised below as final; {0}
            ' is the message and {1} is a line break.
            If Not String.IsNullOrEmpty(results.SimulationMessage) Then
                MsgBox(String.Format(Localisation.Translator.Translate("Simulation didn't run to completion. Cause of error shown below.{1}{1}{0}{1}{1}Partial results may be available."), results.SimulationMessage, vbCrLf), MsgBoxStyle.Exclamation)
            End If

            isRunning = False

            RaiseEvent ResultsRecieved(
                results, True, True
            )
        Else
            MsgBox(Localisation.Translator.Translate("Unable to run simulation.") + vbCrLf +
             vbCrLf +
             e.Error.Message,
             MsgBoxStyle.Critical
            )

            isRunning = False

            RaiseEvent ResultsRecieved(
                Nothing, True, True
            )
        End If
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Progress events pass (False, True), RunBlocking passes (True, False) and OnCompleted passes
    ''' (True, True).
    ''' </summary>
    Public Delegate Sub ResultsReadyHandler(results As App.Traffic.Analysis.SimulationResults, finalResults As Boolean, triggerRefresh As Boolean)
End Class
End Namespace
