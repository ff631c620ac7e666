' Runs the model for every included pair of analysis set and demand set behind a progress dialog,
' then puts the originally selected sets back. Unless quiet, RunAllSets asks whether slow
' simulation sets should be included and logs the run. It then turns off auto-recalculation and
' shows the progress form, whose RunCalculate handler passes the stored RunContext to RunSets.
' RunSets selects each pair in turn, refreshes the file and calls the supplied run delegate,
' reporting progress and checking cancellation through the worker. The shared RunHasBeenCancelled
' flag is reset at the start of each RunAllSets call and set when a cancellation is seen.
Imports Framework.DataFileNS
Imports Framework.FrameworkData
Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Animation
Imports AuditTrail
Imports ProgressReporting
Imports FrameworkGui.Forms
Imports App.Base
Imports App.Utilities

Namespace TRANSYT.ModelRunning
Public Class RunAllSetsTransyt

    ''' <summary>
    ''' Set by RunSets whenever a pending cancellation is seen, so callers can read it after the run
    ''' returns.
    ''' </summary>
    Public Shared Property RunHasBeenCancelled As Boolean

    ''' <summary>
    ''' Returns False when there is no file or the user cancels the simulation prompt, and True once
    ''' the dialog closes otherwise. Quiet skips both the prompt and the event log entry and leaves
    ''' simulation sets included.
    ''' </summary>
    Public Shared Function RunAllSets(dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt, quiet As Boolean, mode As ModelRunner.RunMode) As Boolean


        RunHasBeenCancelled = False
        If (dataFileTransyt Is Nothing) Then
            Return False
        End If

        Dim includeSimulation = True
        If Not quiet Then
            ' The prompt appears only when some analysis set both uses entry lane simulation and
            ' is included in the report.
            Dim hasSimulation = dataFileTransyt.TransytData.AnalysisSets.AnalysisSets.Where(Function(eachSet) eachSet.UseEntryLaneSimulation.Value And eachSet.IncludeInReport.Value).Select(Function(eachSet) eachSet).Count() > 0
            If hasSimulation Then
                Dim response = MsgBox(
                    String.Format(Translator.Translate("Some Analysis Sets use Simulation mode, which can be slow to run, especially if there are multiple Demand Sets in the file.{0}{0}Would you like to include these sets in the run?{0}{0}(Note: you can limit the time taken by Simulation runs by setting Options>Simulation Options>Stop Criteria Time.)"), vbCrLf),
                             MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question,
                             Translator.Translate("Run all Sets"))

                If (response = MsgBoxResult.Cancel) Then
                    Return False
                End If

                ' Answering No keeps the run going but makes RunSets skip every analysis set that
                ' uses entry lane simulation.
                If (response = MsgBoxResult.No) Then
                    includeSimulation = False
                End If
            End If
        End If

        If (Not quiet) Then
            Dim Msg As String = Translator.Translate("Run Model for all sets")
            Dim Section As String = Translator.Translate("Analysis")
            EventLogHelper.LogEvent(dataFileTransyt, Msg, Section, Framework.DataFileNS.EventLogging.EnumEventType.Run)
        End If

        Dim param As New RunContext(dataFileTransyt, mode, includeSimulation)
        ' Auto-recalculation stays off while the sets are switched and run, and it is turned back
        ' on, followed by a refresh, once the dialog has closed.
        dataFileTransyt.AutoRecalculate = False

        ' ShowDialog blocks until the worker finishes or is stopped, and the handler is removed
        ' before the form is disposed.
        Dim frm As New frmCalcProgress(Of RunContext, Object, Boolean)(param) With {.StopEnabled = True}
        AddHandler frm.RunCalculate, AddressOf RunCalculate
        frm.StartPosition = FormStartPosition.CenterParent
        frm.ShowDialog()
        RemoveHandler frm.RunCalculate, AddressOf RunCalculate
        Dim result = frm.Result
        frm.Dispose()

        dataFileTransyt.AutoRecalculate = True
        dataFileTransyt.RaiseRefresh(True, Nothing)

        Return True

    End Function

    ''' <summary>
    ''' Carries the file, run mode and simulation choice from RunAllSets to the progress worker as a
    ''' single argument.
    ''' </summary>
    Private Class RunContext
        Public ReadOnly DataFile As TRANSYT.DataFileNS.DataFileTransyt
        Public ReadOnly Mode As ModelRunner.RunMode
        Public ReadOnly IncludeSimulation As Boolean

        Public Sub New(dataFileIn As TRANSYT.DataFileNS.DataFileTransyt, modeIn As ModelRunner.RunMode, includeSimulationIn As Boolean)
            DataFile = dataFileIn
            Mode = modeIn
            IncludeSimulation = includeSimulationIn
        End Sub
    End Class

    Private Shared Sub RunCalculate([Object] As IWorker(Of RunContext, Object, Boolean), param As WorkPayload(Of RunContext, Boolean))
        ' Runs each pair through the file's runner with the requested mode, passing the worker's
        ' status on for progress.
        RunSets(param.Argument.DataFile, param.Argument.IncludeSimulation, param.Argument.Mode, [Object], Function(file, mode, status) file.Runner.Execute(True, mode, False, status, False))
    End Sub

    ''' <summary>The runs of every pair of sets with the run made for each pair given.</summary>
    Public Shared Sub RunSets(dataFile As TRANSYT.DataFileNS.DataFileTransyt, includeSimulation As Boolean, mode As ModelRunner.RunMode, [Object] As IWorkerBase, run As Func(Of TRANSYT.DataFileNS.DataFileTransyt, ModelRunner.RunMode, IWorkerBase, Boolean))

        ' The current selections are saved here and reselected at the end, because the loop below
        ' changes them for each pair.
        Dim AnalysisSet As IFrameworkAnalysisSet = dataFile.AnalysisSetManager.CurrentDataSet
        Dim DemandSet As IFrameworkDemandSet = dataFile.DemandSetManager.CurrentDataSet

        ' Counts the pairs that will run, using the same skip and ShouldIncludeSet tests as the
        ' run loop, so progress steps match. For example, one simulation set skipped and another
        ' set with three included demand sets gives 3, making AllCount 4.
        Dim SimSets = 0
        For Each eachSet In dataFile.Data.AnalysisSets.AnalysisSet
            If (DirectCast(eachSet, TRANSYTDataModel.TRANSYTData.AnalysisSet).UseEntryLaneSimulation.Value = True And Not includeSimulation) Then
                Continue For
            Else
                For Each eachDemandSet In dataFile.Data.DemandSets.DemandSet
                    If UtilityRegistry.UtilReport.ShouldIncludeSet(eachSet, eachDemandSet) Then
                        SimSets = SimSets + 1
                    End If
                Next
            End If
        Next

        Dim AllCount = SimSets + 1

        Dim status As New ProgressReporter([Object], AllCount, "")


        For Each eachAnalysisSet In dataFile.Data.AnalysisSets.AnalysisSet
            ' Cancellation is checked before each analysis set and before each demand set. The
            ' inner Exit For only leaves the demand loop, so this check is what ends the outer
            ' one.
            If status.CancellationPending Then
                RunHasBeenCancelled = True
                Exit For
            End If
            Dim anAnalysisSet = DirectCast(eachAnalysisSet, TRANSYTDataModel.TRANSYTData.AnalysisSet)
            Dim DemandSetsOnCurrentWorklist As New List(Of IFrameworkDemandSet)
            Dim DemandSetsNotOnCurrentWorkList As New List(Of IFrameworkDemandSet)
            If (anAnalysisSet.UseEntryLaneSimulation.Value = True And Not includeSimulation) Then
                Continue For
            Else
                For Each eachDemandSet In dataFile.Data.DemandSets.DemandSet
                    ' When the analysis set optimises specific demand sets, a demand set joins the
                    ' worklist only if its ID prefixed with D appears in the comma separated list;
                    ' otherwise every demand set joins.
                    If anAnalysisSet.OptimiseSpecificDemandSet.IsTrue Then
                        Dim SelectedDemandSetsToOptimise = New CommaSeparatedList(anAnalysisSet.DemandSetToOptimise.Value, False)
                        If SelectedDemandSetsToOptimise.ListItems.Contains("D" & eachDemandSet.ID.Value) Then
                            DemandSetsOnCurrentWorklist.Add(eachDemandSet)
                        End If
                    Else
                        DemandSetsOnCurrentWorklist.Add(eachDemandSet)
                    End If
                Next

                For Each eachDemandSet In dataFile.Data.DemandSets.DemandSet
                    If Not DemandSetsOnCurrentWorklist.Contains(eachDemandSet) Then
                        DemandSetsNotOnCurrentWorkList.Add(eachDemandSet)
                    End If
                Next

                ' Worklist sets run first in their original order, then the rest. For example,
                ' list D2 with demand sets 1, 2 and 3 runs 2, then 1 and 3.
                For Each eachDemandSet In DemandSetsOnCurrentWorklist.Concat(DemandSetsNotOnCurrentWorkList)
                    If status.CancellationPending Then
                        RunHasBeenCancelled = True
                        Exit For
                    End If
                    If UtilityRegistry.UtilReport.ShouldIncludeSet(eachAnalysisSet, eachDemandSet) Then

                        ' Selecting the pair and refreshing the system makes the file's current
                        ' data reflect this pair before the run delegate executes.
                        dataFile.AnalysisSetManager.SelectAnalysisSet(eachAnalysisSet, True, False)
                        dataFile.DemandSetManager.SelectDemandSet(eachDemandSet, True, False)

                        dataFile.RefreshSystem(True, Nothing, False)

                        Dim Msg As String = eachAnalysisSet.ID.Value
                        Dim DSId As String = eachDemandSet.ID.Value
                        status.Start(String.Format(Translator.Translate("Run all Data Sets: A{0}, D{1}"), Msg, DSId), False)

                        ' Demand sets not on the worklist run in Background mode instead of the
                        ' requested mode.
                        Dim RunMode As ModelRunner.RunMode = mode
                        If Not DemandSetsOnCurrentWorklist.Contains(eachDemandSet) Then
                            RunMode = ModelRunner.RunMode.Background
                        End If
                        run(dataFile, RunMode, status)


                    End If
                Next
            End If
        Next

        ' Also catches a cancellation requested while the last pair was running.
        If Not [Object].CancellationPending Then
            ' nothing necessary

        Else
            RunHasBeenCancelled = True
        End If

        ' re-set the current run to what it was
        If dataFile.AnalysisSetManager.CurrentDataSet.Index.Value <> AnalysisSet.Index.Value Then
            ' Indexes are compared so the original set is reselected only when the loop left a
            ' different one current.
            dataFile.AnalysisSetManager.SelectAnalysisSet(AnalysisSet, True, False)
        End If

        If dataFile.DemandSetManager.CurrentDataSet.Index.Value <> DemandSet.Index.Value Then
            dataFile.DemandSetManager.SelectDemandSet(DemandSet, True, False)
        End If

    End Sub

End Class

End Namespace
