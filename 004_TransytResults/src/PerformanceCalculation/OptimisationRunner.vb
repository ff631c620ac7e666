' Runs a TRANSYT data file through either a plain evaluation or a signal-timing optimisation, and
' then writes the results back. RunModel sends runs with optimisation switched off to
' RunEvaluation. Otherwise it builds a SignalPlan and wraps it in a simplified model set with
' BuildModelRuns. RunOptimiser then tunes the plan against that set. The tuned plan is scored
' again on fresh simplified and full sets, and the full set goes to WriteResults. WriteResults
' either stores the model set on the data file or disposes of it, so a caller must not use a set
' after passing it there.
Imports App.Base
Imports App.NetworkSimulation
Imports Aimsun.Session
Imports ModelNetworks
Imports NetworkModel
Imports ProgressReporting
Imports SignalControl
Imports SignalOptimisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports TransytModel.TrafficModel.Results.Utilities
Imports Vissim.Results

Namespace PerformanceCalculation
    Friend Class OptimisationRunner

        ''' <summary>
        '''     Creates the set of network models to run
        ''' </summary>
        ''' <param name="dataFileTransyt"></param>
        ''' <param name="signalPlan">A mutable link flows representation.</param>
        ''' <param name="simplify">Whether or not to use faster (less accurate) evaluation</param>
        ''' <returns>The set of network models</returns>
        Public Shared Function BuildModelRuns(dataFileTransyt As DataFileTransyt, signalPlan As SignalPlan,
            simplify As Boolean) As ModelNetworkSet
            ' Runners are keyed by an integer index. The external simulators get a single entry
            ' with key 1, while the built-in model gets keys 1 to the number of time segments.
            Dim runners As New Dictionary(Of Integer, ISimulationRunner)

            ' The configured traffic model picks the kind of runner. AIMSUN and VISSIM each get
            ' one session, and every other value falls through to the built-in per-segment
            ' NetworkGroup path.
            Select Case dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value
                Case MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN
                    ' For the external simulators the simplify flag is not passed on: the plan is
                    ' always built with False and segment index 0.
                    Dim advancedTrafficData = New NetworkPlan(dataFileTransyt.TransytData, signalPlan, False, 0)
                    runners.Add(1,
                        New TransytAimsunSession(advancedTrafficData, dataFileTransyt.AimsunConnector, dataFileTransyt.TransytData))
                    Exit Select
                Case MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM
                    Dim advancedTrafficData = New NetworkPlan(dataFileTransyt.TransytData, signalPlan, False, 0)
                    runners.Add(1,
                        New VissimSession(advancedTrafficData, dataFileTransyt.VissimConnector, dataFileTransyt.TransytData))
                    Exit Select

                Case Else
                    ' One NetworkPlan is built per time segment with the caller's simplify flag.
                    ' If the segment count is 0 or less the loop does not run, and the returned
                    ' set has no runners.
                    Dim num = dataFileTransyt.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value
                    For index = 1 To num
                        Dim advancedTrafficData = New NetworkPlan(dataFileTransyt.TransytData, signalPlan, simplify, index)
                        runners.Add(index, New NetworkGroup(advancedTrafficData))
                    Next
                    Exit Select
            End Select

            Return New ModelNetworkSet(runners)
        End Function


#Region "Optimisation and Evaluation Runners"

        Public Shared Sub RunModel(dataFileTransyt As DataFileTransyt, pFprogress As IWorkerBase)
            ' With optimisation disabled, the whole run is delegated to RunEvaluation, which does
            ' its own model building and result writing.
            If Not dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.EnableOptimisation.Value Then
                ' no optimisation performed
                RunEvaluation(dataFileTransyt, pFprogress)
                Return
            End If

            Dim optimisationType =
                    dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationType.Value

            Dim useEnhancedOptimisation =
                    dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.
                        UseEnhancedOptimisation.Value

            ' 1. Entry to TRANSYT models
            Dim signalPlan As SignalPlan = TransytModelBuilder.BuildNetwork(dataFileTransyt.TransytData)
            ' The plan's own optimisation and the stream start times are set up around the first
            ' scoring. The optimisers below then start from this state rather than from the raw
            ' built network.
            signalPlan.RunOptimisation()
            Dim performanceIndexSimplify As Double = -1.0
            ' The optimisers use this simplified set (True) for speed. The accurate full-network
            ' figure is only produced after optimisation finishes.
            Dim networkSet = BuildModelRuns(dataFileTransyt, signalPlan, True)
            ' Despite its name, this first value is scored on the simplified set. It only seeds
            ' performanceIndexCurrent for the enhanced loop and is overwritten before any output.
            Dim performanceIndexAccurate = networkSet.ComputeTotalFlow(0.0, False)
            signalPlan.GetStreamStartTimes()
            If useEnhancedOptimisation Then

                Dim performanceIndexCurrent = performanceIndexAccurate

                Dim performanceIndexLast = 0.0

                ' The enhanced loop runs the optimiser at most three times. It repeats only while
                ' the new total flow is lower than the one before it. For example, if 500 drops to
                ' 480, then to 470, a third pass runs and the loop stops because kk reaches 0. If
                ' 500 rises to 505, it stops after one pass.
                Dim kk = 3 ' Max 3 for number of Iterations in enhanced hillclimb optimisation
                ' looop until no improvement has been acheived
                Do
                    ' Optimisation
                    RunOptimiser(True, optimisationType, signalPlan, networkSet, dataFileTransyt, pFprogress)

                    kk -= 1
                    performanceIndexLast = performanceIndexCurrent
                    performanceIndexCurrent = networkSet.ComputeTotalFlow(0.0, False)

                Loop While (useEnhancedOptimisation And performanceIndexLast > performanceIndexCurrent And kk > 0)

            Else
                ' Optimisation
                RunOptimiser(True, optimisationType, signalPlan, networkSet, dataFileTransyt, pFprogress)
            End If

            ' The optimised plan is re-scored on a freshly built simplified set. That gives a
            ' simplified figure comparable with the full-network figure below.
            networkSet.Dispose()
            networkSet = BuildModelRuns(dataFileTransyt, signalPlan, True)
            performanceIndexSimplify = networkSet.ComputeTotalFlow(0.0, False)
            networkSet.Dispose()

            ' Evaluate full network (rather than simplified at this point)
            Dim fullNetworkSet = BuildModelRuns(dataFileTransyt, signalPlan, False)
            ' This full set is not disposed of here; WriteResults takes it over and either stores
            ' it or disposes of it.
            performanceIndexAccurate = fullNetworkSet.ComputeTotalFlow(0.0, False)

            ' This warns when the two scores differ by more than 10% of the simplified one. With a
            ' simplified value of 100, an accurate 110 gives exactly 0.1 and no message, while 111
            ' gives 0.11 and shows it. A simplified value of 0 makes the Double division Infinity
            ' or NaN; only Infinity passes the test.
            If Math.Abs(performanceIndexAccurate - performanceIndexSimplify) / performanceIndexSimplify > 0.1 Then
                MsgBox(
                    $"Performance Index Results do not match simplified network results! (Normal PI: {performanceIndexAccurate} Simplified PI: {performanceIndexSimplify}")
            End If

            WriteResults(dataFileTransyt, signalPlan, fullNetworkSet, performanceIndexAccurate)
        End Sub

        ''' <summary>
        ''' Reads the optimiser settings from the data file and runs the chosen optimiser, which
        ''' modifies signalPlan in place, scoring with networkSet. A telemetry event is recorded
        ''' once the optimiser returns.
        ''' </summary>
        Private Shared Sub RunOptimiser(optimise As Boolean,
            optimisationType As MetaEnumerationOptimisationType.MetaEnumOptimisationType,
            signalPlan As SignalPlan, networkSet As ModelNetworkSet, dataFileTransyt As DataFileTransyt,
            pFprogress As IWorkerBase)

            ' These settings are taken as their CSV text form and handed unchanged to whichever
            ' optimiser is built.
            Dim optimisationOrder =
                    dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.
                        ValueCsv
            Dim increments =
                    dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.HillClimbIncrements.
                        ValueCsv
            Dim outProfileAccuracy =
                    dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.
                        ValueCsv
            Dim enableOutProfileAccuracy =
                    dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.EnableOutProfileAccuracy.Value

            If Not optimise Then
                networkSet.ComputeTotalFlow(0.0, False)
            Else
                ' Telemetry properties are filled before the optimiser runs, but they are only
                ' sent at the end of this branch.
                Dim properties = UtilityRegistry.UtilUsageTracking.GetDefaultProperties()
                properties(FrameworkGui.Utilities.TelemetryProperty.Run_TrafficModel) =
                    dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value.ToString()
                properties(FrameworkGui.Utilities.TelemetryProperty.Run_Type) = "Optimisation"
                properties(FrameworkGui.Utilities.TelemetryProperty.Run_Optimisation) = optimisationType.ToString()

                ' Select and use optimisation method
                Select Case optimisationType

                    ' The three hill-climb variants here each build the same SignalOptimiser, with
                    ' identical arguments in Network mode.
                    Case MetaEnumerationOptimisationType.MetaEnumOptimisationType.QuickerHillClimb
                        Dim hillClimber = New SignalOptimiser(signalPlan, networkSet, increments, outProfileAccuracy,
                            enableOutProfileAccuracy,
                            SignalOptimiser.OptimisationMode.Network)
                        hillClimber.Optimise(pFprogress)

                    Case MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb
                        Dim hillClimber = New SignalOptimiser(signalPlan, networkSet, increments, outProfileAccuracy,
                            enableOutProfileAccuracy, SignalOptimiser.OptimisationMode.Network)
                        hillClimber.Optimise(pFprogress)

                    Case MetaEnumerationOptimisationType.MetaEnumOptimisationType.MoreAccurateHillClimb
                        Dim hillClimber = New SignalOptimiser(signalPlan, networkSet, increments, outProfileAccuracy,
                            enableOutProfileAccuracy,
                            SignalOptimiser.OptimisationMode.Network)
                        hillClimber.Optimise(pFprogress)

                    Case MetaEnumerationOptimisationType.MetaEnumOptimisationType.ShotgunHillClimb
                        ' The shotgun optimiser also takes a run count and a random seed, so
                        ' repeated runs with the same seed can be compared.
                        Dim numberOfRuns =
                                dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.
                                    ShotgunNumberOfRuns.Value
                        Dim randomNumberSeed =
                                dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.
                                    RandomSeed.Value
                        Dim hillClimber = New ShotgunOptimiser(signalPlan, networkSet, increments, outProfileAccuracy,
                            enableOutProfileAccuracy,
                            numberOfRuns, randomNumberSeed)
                        hillClimber.Run(pFprogress)

                    Case MetaEnumerationOptimisationType.MetaEnumOptimisationType.SimulatedAnnealing
                        ' Simulated annealing reads the cooling factor, start temperature and the
                        ' same shared random seed that the shotgun option uses.
                        Dim coolingFactor =
                                dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.
                                    SACoolingFactor.Value
                        Dim startingTemperature =
                                dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.
                                    SAStartTemperature.Value
                        Dim randomNumberSeed =
                                dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.
                                    RandomSeed.Value
                        Dim hillClimber = New AnnealingOptimiser(signalPlan, networkSet, increments, outProfileAccuracy,
                            enableOutProfileAccuracy,
                            coolingFactor, startingTemperature, randomNumberSeed)
                        hillClimber.Anneal(pFprogress)

                    Case Else
                        ' An unrecognised type throws before the telemetry event, so no "Model
                        ' run" event is recorded for it.
                        Throw New NotImplementedException("Unknown Optimiser!")
                End Select

                ' This is reached only when the selected optimiser returns without an exception.
                UtilityRegistry.UtilUsageTracking.TrackEvent("Model run", properties, Nothing)
            End If
        End Sub

        ''' <summary>
        '''     Performs a formal evaluation run of the model
        ''' </summary>
        ''' <param name="dataFileTransyt"></param>
        ''' <param name="pFprogress"></param>
        Public Shared Sub RunEvaluation(dataFileTransyt As DataFileTransyt, pFprogress As IWorkerBase)
            ' Property holder for future tracking
            Dim properties = UtilityRegistry.UtilUsageTracking.GetDefaultProperties()
            ' Model Run with no Optimisation.     - Can be either a formal evaluation run of the model,
            '  - or a parameter that is being modified to create a response curve (evaluation by definition!)

            ' If entry lane simulation is used then run the lane based model i.e. QSIM
            If dataFileTransyt.UseEntryLaneSimulation() Then
                ' The lane-based path hands the whole run to LaneAnalysisRunner. No SignalPlan or
                ' model set is built, and WriteResults is not called here.
                properties(FrameworkGui.Utilities.TelemetryProperty.Run_TrafficModel) = "QSIM"
                properties(FrameworkGui.Utilities.TelemetryProperty.Run_Type) = "Evaluation"
                ' The event is sent before the run starts, so it is recorded even if the run then
                ' fails.
                UtilityRegistry.UtilUsageTracking.TrackEvent("Model run", properties, Nothing)
                dataFileTransyt.LaneAnalysisRunner.Run(pFprogress)
            Else
                properties(FrameworkGui.Utilities.TelemetryProperty.Run_TrafficModel) =
                    dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value.ToString()
                properties(FrameworkGui.Utilities.TelemetryProperty.Run_Type) = "Evaluation"
                UtilityRegistry.UtilUsageTracking.TrackEvent("Model run", properties, Nothing)
                ' Otherwise run the network based models - i.e. AIMSUN, VISSIM etc.
                Dim signalPlan As SignalPlan = TransytModelBuilder.BuildNetwork(dataFileTransyt.TransytData)
                ' Evaluation always uses the full, unsimplified models and scores the network
                ' once, with no optimisation.
                Dim networkSet = BuildModelRuns(dataFileTransyt, signalPlan, False)
                Dim performanceIndex = networkSet.ComputeTotalFlow(0.0, False)
                ' Ownership of networkSet passes to WriteResults, which releases or stores it.
                WriteResults(dataFileTransyt, signalPlan, networkSet, performanceIndex)
            End If
        End Sub

        ''' <summary>
        '''     Post any required outputs
        ''' </summary>
        ''' <param name="dataFileTransyt"></param>
        ''' <param name="signalPlan"></param>
        ''' <param name="networkSet"></param>
        ''' <param name="performanceIndex"></param>
        Private Shared Sub WriteResults(dataFileTransyt As DataFileTransyt, signalPlan As SignalPlan,
            networkSet As ModelNetworkSet, performanceIndex As Double)
            ' The flag is read before the Try so that the Finally block knows whether the set was
            ' handed to the data file or must be disposed of here.
            Dim storeSet As Boolean = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.GeneratePDMProfileData.Value
            Try
                ' The signal plan is written back into the data model before the per-segment
                ' results are written.
                TransytModelBuilder.WriteResultsBack(signalPlan, dataFileTransyt.TransytData)
                ResultWriter.WriteTimeSegments(networkSet, dataFileTransyt.TransytData, performanceIndex)

                If storeSet Then
                    ' The models are reset before being stored, so the stored set does not carry
                    ' the state left by the scoring run.
                    networkSet.ResetAll()
                    dataFileTransyt.StoreNetworkModel(networkSet)
                End If

                ' This clear runs only when all the writes above succeed; an exception skips it
                ' and goes straight to the Finally block.
                dataFileTransyt.ClearPathSegmentResults()
            Finally
                ' A set that is not stored is released, also when writing fails.
                If Not storeSet Then networkSet.Dispose()
            End Try
        End Sub

#End Region

    End Class
End Namespace
