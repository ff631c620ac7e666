' Runs a TRANSYT analysis on a data file and post-processes its results. Run may re-select the
' current analysis set and revalidate. Calculate then stamps each network and collection result as
' failed, records the master controller's stage 1 start, and runs the engine either directly or
' inside a modal progress form. On success it calculates totals and may shift all controller
' stages, stoplines and link results so the master controller's stage 1 lands on zero or on its
' recorded pre-run start. Finally it may run the engine once more in background mode for HELM
' values.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Localisation
Imports ProgressReporting
Imports RunMode = Animation.ModelRunner.RunMode
Imports OffsetAfterRun = TransytResults.OffsetAfterRunSetting.OffsetAfterRun

Namespace TransytRunners
Friend Class TransytAnalysisRunner
    Inherits FileRunnerProviders.ModelRunnerBase

    ''' <summary>
    ''' Returns False when revalidation after a changed set fails; otherwise it returns Calculate's
    ''' result.
    ''' </summary>
    Public Overrides Function Run(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal silentIn As Boolean, ByVal calculationMode As RunMode, ByVal reportProgress As IWorkerBase, ByVal preventDoubleAnalysisSetRun As Boolean) As Boolean
        ' Both current sets are captured first, so the indices after re-selection can be compared
        ' against them and the analysis set restored at the end.
        Dim analyisSetSelected As Framework.FrameworkData.IFrameworkAnalysisSet = dataFile.AnalysisSetManager.CurrentDataSet
        Dim demandSetSelected As Framework.FrameworkData.IFrameworkDemandSet = dataFile.DemandSetManager.CurrentDataSet

        'Run Preparatory Analysis
        'Make sure demand is updated (MM-258)
        If preventDoubleAnalysisSetRun Then
            dataFile.AnalysisSetManager.SelectAnalysisSet(analyisSetSelected, True, False)
            ' Or evaluates both index comparisons; a change in either triggers a refresh and
            ' revalidation before anything runs.
            If dataFile.AnalysisSetManager.CurrentDataSet.Index.Value <> analyisSetSelected.Index.Value Or _
                dataFile.DemandSetManager.CurrentDataSet.Index.Value <> demandSetSelected.Index.Value Then
                dataFile.RaiseRefresh(True, Me)
                dataFile.Validator.Revalidate(True, Me)
                ' A failed validation returns here, before the status message and before the
                ' restore below.
                If Not dataFile.Validator.Run(silentIn) Then
                    Return False
                End If
            End If
        End If

        App.Common.AppState.StatusManager.ShowStatus(Translator.Translate("Running Analysis"), True)
        ' DirectCast throws InvalidCastException for any data file that is not a DataFileTransyt.
        Dim transytDataFile As DataFileTransyt = DirectCast(dataFile, DataFileTransyt)
        Dim result As Boolean = Calculate(transytDataFile, silentIn, calculationMode, reportProgress)

        'Restore AS/DS incase it was changed before running
        If preventDoubleAnalysisSetRun Then
            ' Re-selects the analysis set captured at the start, after the engine has run,
            ' including any HELM rerun.
            dataFile.AnalysisSetManager.SelectAnalysisSet(analyisSetSelected, True, False)
        End If
        Return result

    End Function

    ''' <summary>
    ''' Entry lane simulation forces Background mode. The modal progress form is used only when
    ''' there is no progress reporter, the run is not silent and entry lane simulation is off.
    ''' Results are initialised before any run, offsets are applied only on success, and the HELM
    ''' check runs whatever the outcome.
    ''' </summary>
    Private Function Calculate(transytDataFile As DataFileTransyt, silentIn As Boolean, calculationMode As RunMode, reportProgress As IWorkerBase) As Boolean
        InitialiseDatafileNetworkResults(transytDataFile)
        Dim result As Boolean
        If reportProgress IsNot Nothing Or silentIn Then
            If transytDataFile.UseEntryLaneSimulation Then
                ' calculationMode is a ByVal copy, so this override also reaches
                ' UpdateViaHELMServer, where Background mode stops the RestorePrevious rerun.
                calculationMode = RunMode.Background
            End If

            result = TryRunCore(transytDataFile, silentIn, calculationMode, reportProgress)
        Else
            If transytDataFile.UseEntryLaneSimulation Then
                ' This path runs directly, without the progress window.
                calculationMode = RunMode.Background
                result = TryRunCore(transytDataFile, silentIn, calculationMode, reportProgress)
            Else

            ' The progress form raises RunCalculate to do the work. The handler is attached only
            ' while the dialog is shown, and Result is read before Dispose.
            Dim runCalculateParams = New RunParameters(transytDataFile, silentIn, calculationMode)
            Dim progressForm = New FrameworkGui.Forms.frmCalcProgress(Of RunParameters, Object, Boolean)(runCalculateParams)
            progressForm.StopEnabled = True
            AddHandler progressForm.RunCalculate, AddressOf RunCalculate
            progressForm.StartPosition = FormStartPosition.CenterParent

            progressForm.ShowDialog()

            RemoveHandler progressForm.RunCalculate, AddressOf RunCalculate
            Dim resultIn As Boolean = progressForm.Result
            progressForm.Dispose()

            result = resultIn
            End If
        End If

        ' Totals and offsets are skipped when the run failed.
        If result Then
            PerformOffsets(transytDataFile)
        End If

        UpdateViaHELMServer(transytDataFile, silentIn, calculationMode)
        Return result
    End Function

    ''' <summary>
    ''' Worker callback for the progress form. It unpacks RunParameters, passes the worker itself as
    ''' the progress reporter and stores TryRunCore's Boolean as the payload result.
    ''' </summary>
    Private Sub RunCalculate(errList As IWorker(Of RunParameters, Object, Boolean), runCalculateParams As WorkPayload(Of RunParameters, Boolean))
        Dim params As RunParameters = runCalculateParams.Argument
        runCalculateParams.Result = TryRunCore(params.DataFile, params.Silent, params.Mode, errList)
    End Sub

    ''' <summary>
    ''' Runs the TRANSYT calculation engine
    ''' </summary>
    Protected Function TryRunCore(ByVal transytDataFile As DataFileTransyt, ByVal silentIn As Boolean, ByVal calculationMode As RunMode, ByVal reportProgress As IWorkerBase) As Boolean
        ' _success is never changed, so the function returns True unless the Catch block returns
        ' False or rethrows.
        Dim _success As Boolean = True


        Try
            DecideCalculatorAndCalculate(transytDataFile, calculationMode, reportProgress)

        Catch excep As Exception

            Dim ErrMsg As String

            ErrMsg = ""
            ErrMsg = String.Format(Translator.Translate("An unexpected error has occurred running TRANSYT."))
            ErrMsg = ErrMsg & vbNewLine & excep.Message

            App.Common.AppHost.ElvitroApplication.Log.LogException(excep, False)
            ' Silent runs only log the error and return False. Non-silent runs show a
            ' ModelException in a message box and return False. Any other exception is wrapped and
            ' rethrown, so it escapes this method.
            If silentIn = True Then
                App.FileLoading.Logger.Log("TRANSYT ANALYSIS ERROR - " & ErrMsg)

            Else
                If (TypeOf excep Is Aimsun.Session.ModelException) Then
                    App.FileLoading.Logger.Log("TRANSYT ANALYSIS ERROR - " & ErrMsg)
                    MsgBox(ErrMsg, MsgBoxStyle.Critical, Translator.Translate("TRANSYT Error"))
                Else
                    Throw New Exception("TRANSYT Analysis Error", excep)
                End If
            End If
            Return False
        End Try


        Return _success

    End Function

    ''' <summary>
    ''' Determine which calculator tactic to be used for calculation and run calculator.
    ''' </summary>
    Private Sub DecideCalculatorAndCalculate(transytDataFile As DataFileTransyt, calculationMode As RunMode, reportProgress As IWorkerBase)
        ' Path segments are built from the traffic streams before either engine call, in every
        ' mode.
        TRANSYT.Model.TrafficStreams.ConvertTrafficStreamsToPathSegments.BuildPathSegments(transytDataFile)
        ' Only Background uses RunEvaluation; every other RunMode value goes to RunModel.
        Select Case calculationMode
            Case RunMode.Background
                PerformanceCalculation.OptimisationRunner.RunEvaluation(transytDataFile, reportProgress)
            Case Else
                PerformanceCalculation.OptimisationRunner.RunModel(transytDataFile, reportProgress)
        End Select
    End Sub

    ''' <summary>
    ''' Clears the stored network model. Each network and collection result gets the current
    ''' analysis set heading, one shared start time, "RUN FAILED" and zero duration; these stand
    ''' unless later code overwrites them. The method then records the master controller's stage 1
    ''' start for OffsetResultsFromOffsets.
    ''' </summary>
    Private Sub InitialiseDatafileNetworkResults(transytDataFile As DataFileTransyt)

        'Voids Results
        transytDataFile.StoreNetworkModel(Nothing)
        Dim Time As Date
        Time = Now()
        Dim formattedDateString As String = Time.ToString()
        For Each NetworkResult In transytDataFile.TransytData.Network.NetworkResultss
            NetworkResult.AnalysisSetUsed.Value = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(transytDataFile, transytDataFile.AnalysisSetManager.CurrentDataSet).Heading
            NetworkResult.RunStartTime.Value = formattedDateString
            NetworkResult.RunFinishTime.Value = "RUN FAILED"
            NetworkResult.RunDuration.Value = 0
        Next
        For Each CollectionIn As TRANSYTDataModel.TRANSYTData.Collection In transytDataFile.TransytData.Network.Collections.Collections
            For Each CollectionResult In CollectionIn.Resultss
                CollectionResult.AnalysisSetUsed.Value = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(transytDataFile, transytDataFile.AnalysisSetManager.CurrentDataSet).Heading
                CollectionResult.RunStartTime.Value = formattedDateString
                CollectionResult.RunFinishTime.Value = "RUN FAILED"
                CollectionResult.RunDuration.Value = 0
            Next
        Next

        'When Saving Phases record the offset for the master controller before running the series of runs.
        'This way the phases can be put back according the the setting of the offset after each run
        'Set Master Controller for Offset
        Dim masterControllerOffsetBeforeRuns As Integer = 0
        ' If the name matches no stream, or the stream has no stage 1, 0 is stored as the pre-run
        ' offset.
        Dim masterControllerName As String = transytDataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.MasterController.Value
        Dim masterControllerController As ControllerStream = transytDataFile.TransytData.Network.GetControllerStream(masterControllerName)
        If Not masterControllerController Is Nothing Then
            Dim masterControllerStage1 As ResultantStage = masterControllerController.getResultantStageObjByIndex(1)
            If (Not masterControllerStage1 Is Nothing) Then
                masterControllerOffsetBeforeRuns = masterControllerStage1.StageStart.Value
            End If
        End If
        transytDataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.MasterControllerOffsetBeforeRun.Value = masterControllerOffsetBeforeRuns
    End Sub

    ''' <summary>
    ''' Totals are calculated and the system refreshed before offsetting, and each offsetting branch
    ''' refreshes again after shifting.
    ''' </summary>
    Private Sub PerformOffsets(transytDataFile As DataFileTransyt)
        App.Common.AppState.StatusManager.ShowStatus(Translator.Translate("Calculating Totals.."), True)
        App.Results.ResultsCalculator.Calculate(transytDataFile)
        transytDataFile.RefreshSystem(True, Me, True)

        'Offset Entities if required
        Select Case transytDataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.MasterControllerOffsetAfterEachRun.Value
            Case OffsetAfterRun.DoNothing
                'Don't do any offsetting
            Case OffsetAfterRun.SetToZero
                'Offset leaving all of the entities aligned with the master controller as optimised
                OffsetResultsFromOffsets(transytDataFile, OffsetRestoreMode.Reset)
                transytDataFile.RefreshSystem(True, Me, True)
            Case OffsetAfterRun.RestorePrevious
                'Offset all of the entities to stages back to the state before running dataset 
                OffsetResultsFromOffsets(transytDataFile, OffsetRestoreMode.Restore)
                transytDataFile.RefreshSystem(True, Me, True)
        End Select

    End Sub

    ''' <summary>
    ''' Restore targets the recorded pre-run stage 1 start; Reset targets zero.
    ''' </summary>
    Private Enum OffsetRestoreMode
        Restore
        Reset
    End Enum

    ''' <summary>
    ''' Read-only bundle of the data file, silent flag and mode, handed to the progress form and
    ''' read back in RunCalculate.
    ''' </summary>
    Private Class RunParameters
        Private _dataFile As DataFileTransyt
        Private _silent As Boolean
        Private _mode As RunMode

        Public ReadOnly Property DataFile As DataFileTransyt
            Get
                Return _dataFile
            End Get
        End Property

        Public ReadOnly Property Silent As Boolean
            Get
                Return _silent
            End Get
        End Property

        Public ReadOnly Property Mode As RunMode
            Get
                Return _mode
            End Get
        End Property

        Public Sub New(datafileIn As DataFileTransyt, silentIn As Boolean, modeIn As RunMode)
            _dataFile = datafileIn
            _silent = silentIn
            _mode = modeIn
        End Sub
    End Class

    ''' <summary>
    ''' Offsets all results stages from the offsets recorded in the datafile
    ''' </summary>
    Private Sub OffsetResultsFromOffsets(ByVal transytDataFile As DataFileTransyt, ByVal restoreMode As OffsetRestoreMode)
        ' Shifts everything by offsetReversalAmount, which is the target minus the master
        ' controller's current stage 1 start. Example: a recorded start of 10 and a current start
        ' of 25 under Restore give 10 - 25 = -15, so ShiftAllStages gets -15 while stoplines and
        ' link results get +15. Reset with a current start of 25 gives -25. If stage 1 is missing,
        ' the current start stays 0 and the amount equals the target.
        Dim masterControllerName As String = transytDataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.MasterController.Value
        Dim masterControllerStream As ControllerStream = transytDataFile.TransytData.Network.GetControllerStream(masterControllerName)
        ' With no master controller stream, nothing is shifted.
        If Not masterControllerStream Is Nothing Then

            Dim offset As Integer
            Select Case restoreMode
                Case OffsetRestoreMode.Restore
                    offset = transytDataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.MasterControllerOffsetBeforeRun.Value
                Case OffsetRestoreMode.Reset
                    offset = 0
                Case Else
                    Throw New Exception("Unknown offset restore type")
            End Select

            Dim masterControllerCurrentStageStart1 As Integer
            Dim masterControllerStage1 As ResultantStage = masterControllerStream.getResultantStageObjByIndex(1)
            If (Not masterControllerStage1 Is Nothing) Then
                masterControllerCurrentStageStart1 = masterControllerStage1.StageStart.Value
            End If

            Dim offsetReversalAmount As Integer = offset - masterControllerCurrentStageStart1
            'If no offset necessary then return
            If offsetReversalAmount = 0 Then
                Exit Sub
            End If

            'Offset Controller Stream Stages
            For Each controllerStreamIn As ControllerStream In transytDataFile.TransytData.Network.ControllerStreams.ControllerStreams
                ' ApplyFirstStageSequence runs on each controller's model before the shift, and
                ' SaveToModel writes the shifted timings back to the stream.
                Dim controllerModel As New SignalModel.SignalControllerModel(transytDataFile, controllerStreamIn)
                controllerModel.ApplyFirstStageSequence()
                App.SignalDefaults.StageTimingTools.ShiftAllStages(controllerModel, offsetReversalAmount)
                controllerModel.SaveToModel()
            Next

            'Offset Stoplines and Links
            For timeSegmentIndex As Integer = 1 To transytDataFile.TimeSegmentManager.NumberOfTimeSegments
                Dim timeSegmentNetwork As App.NetworkSimulation.INetwork = transytDataFile(timeSegmentIndex)
                For Each stopline As NetworkModel.CtmLink In timeSegmentNetwork.InputData.stoplines
                    ' Stopline timesteps and results take the negated amount, the opposite sign to
                    ' the stage shift above.
                    stopline.RotateTimesteps(-offsetReversalAmount)
                    timeSegmentNetwork.Stoplines(stopline).results.offset(-offsetReversalAmount)
                Next
                For Each approachIn As NetworkModel.Approach In timeSegmentNetwork.InputData.links
                    timeSegmentNetwork(approachIn).Results.offset(-offsetReversalAmount)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' A rerun happens only when ShowTxValues is on and a master controller is named. The after-run
    ''' setting must also be SetToZero, or RestorePrevious with a non-Background mode. For example,
    ''' when entry lane simulation forced Background in Calculate, RestorePrevious causes no rerun.
    ''' </summary>
    Private Sub UpdateViaHELMServer(transytDataFile As DataFileTransyt, silentIn As Boolean, calculationMode As RunMode)

        'UPDATE VIA CALL TO HELM server to CALCULATE USER BENEFITS
        Dim HELMApp As Boolean = False

        If AppGlobals.GlobalSettings.settings.ShowTxValues = True Then
            If Not transytDataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.MasterController.Value = "" Then
                Select Case transytDataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.MasterControllerOffsetAfterEachRun.Value
                    Case OffsetAfterRun.DoNothing
                        'Don't do any offsetting
                    Case OffsetAfterRun.SetToZero
                        HELMApp = True
                    Case OffsetAfterRun.RestorePrevious
                        If calculationMode = RunMode.Background Then
                            'Already went through HELM as part of Modeling
                        Else
                            HELMApp = True
                        End If
                End Select
            End If
        End If

        'If calling HELM we must re-run the model as we have possibly reset things to before all runs rather than optimised
        If HELMApp = True Then
            ' The rerun uses Background mode with no reporter. It does not reinitialise results or
            ' repeat offsetting, and its Boolean is discarded.
            TryRunCore(transytDataFile, silentIn, RunMode.Background, Nothing)
        End If
    End Sub

End Class
End Namespace
