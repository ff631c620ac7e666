' Searches signal timing plans for a lower performance index by hill climbing, with two global
' searches that perturb the plan at random and then hand it back to the hill climber.
' SignalOptimiser shifts stage start times (splits) or whole-stream offsets one step at a time.
' After each step it re-scores the plan and reverts any step that does not pay, sharing one
' running best score across all its methods. NodeOffset and StageSet bundle the streams or stages
' that a step moves together, and snapshot their start times so a step can be undone.
' ShotgunOptimiser and AnnealingOptimiser share the SignalPlan with an inner SignalOptimiser, so
' their random moves become the starting point that the inner optimiser refines.
Namespace SignalOptimisation

''' <summary>
''' Hill climber over the plan's start times. Each entry in controllerOffsetIncrements is one pass.
''' A negative entry runs split optimisation and a zero or positive entry runs offset optimisation;
''' both are scored by getPI and compared against bestPI.
''' </summary>
Friend Class SignalOptimiser
    ''' <summary>
    ''' Step sizes parsed from the caller's strings, in pass order; positive ones are dropped for a
    ''' single-stream plan.
    ''' </summary>
    Private controllerOffsetIncrements As New List(Of Integer)
    ''' <summary>
    ''' Indexed in parallel with controllerOffsetIncrements, so it needs at least as many entries as
    ''' the kept increments; each value is passed to getPI as its multiplier.
    ''' </summary>
    Private outProfileAccuracies As New List(Of Double)

    Private enableOutProfileAccuracies As Boolean

    Private controllerStreamGroupsToOptimise As New List(Of SignalControl.ControllerGroup)

    ''' <summary>
    ''' Running best score shared by every step method. Each accepted step writes its score here and
    ''' each reverted step leaves or restores it, so between steps it tracks the score of the
    ''' current plan.
    ''' </summary>
    Private bestPI As Double = -1

    Private selectedMode As OptimisationMode

    Private modelNetwork As ModelNetworks.ModelNetworkSet

    Private controllers As SignalControl.SignalPlan

    Public Enum OptimisationMode
        Network = 0
        Controller = 1
    End Enum

    ''' <summary>
    ''' Outcome of one split step. Invalid means the shifted plan failed validation and was rolled
    ''' back without being scored, which tells optimiseGroupUsingExisting to lengthen the pulse.
    ''' </summary>
    Private Enum SplitResult
        Improved = 0
        Reverted = 1
        Invalid = 2
    End Enum

    ''' <summary>
    ''' Parses the step and accuracy strings and picks the groups to work on. In Controller mode
    ''' this calls getPI, which also applies green periods to the plan.
    ''' </summary>
    Public Sub New(signalsIn As SignalControl.SignalPlan, networkIn As ModelNetworks.ModelNetworkSet, incrementsIn As List(Of String), accuracysIn As List(Of String), enableAccuracyParametersIn As Boolean, optimisationModeIn As OptimisationMode)

        modelNetwork = networkIn
        controllers = signalsIn
        selectedMode = optimisationModeIn
        enableOutProfileAccuracies = enableAccuracyParametersIn

        ' A plan with exactly one controller stream keeps only zero and negative increments, so it
        ' gets split passes but no offset passes.
        Dim setupForAimsunNext As Boolean = controllers.ControllerStreams.Count = 1

        For Each increment In incrementsIn
            Dim incrementInt As Integer = App.Serialization.XmlHelpers.UtilXmlIO.ParseInteger(increment)
            If incrementInt > 0 And setupForAimsunNext Then
                'If we are setting up for Aimsun Next, we don't want to optimise offsets.
                Continue For
            End If
            controllerOffsetIncrements.Add(incrementInt)
        Next

        For Each accuracy In accuracysIn
            Dim accuracyDouble As Double = App.Serialization.XmlHelpers.UtilXmlIO.ParseDouble(accuracy)
            outProfileAccuracies.Add(accuracyDouble)
        Next

        ' Network mode always optimises every group. Controller mode leaves the list empty when
        ' the starting score is exactly zero, so Optimise then steps no groups.
        If Not selectedMode = OptimisationMode.Controller OrElse getPI(0) <> 0 Then controllerStreamGroupsToOptimise.AddRange(controllers.ControllerStreamGroups)

    End Sub

    ''' <summary>
    ''' Scores the current plan; lower is better in both modes. Controller mode sums both count
    ''' costs and both green penalties over every stream and ignores multiplier. Network mode passes
    ''' multiplier on to ComputeTotalFlow.
    ''' </summary>
    Private Function getPI(multiplier As Double) As Double

        Select Case selectedMode
            Case OptimisationMode.Controller

                ' Applied before the delay table is built, so the table reads the plan as it
                ' stands after the latest shift.
                controllers.ApplyGreenPeriods()

                Dim transytOutput = New App.Stopline.Timesteps.ControllerDelayTable(controllers)
                Dim totalPI As Double = 0
                For Each group In controllers.ControllerStreams.Values
                    Dim delayTimes = transytOutput.ControllerDelays(group)
                    totalPI += delayTimes.FirstCountCost + delayTimes.SecondCountCost + delayTimes.UnderGreenPenalty + delayTimes.OverGreenPenalty
                Next

                Return totalPI

            Case OptimisationMode.Network
                Return modelNetwork.ComputeTotalFlow(multiplier, True)
        End Select

    End Function

    ''' <summary>
    ''' Runs one pass per kept increment. Each pass snapshots the whole plan, steps every selected
    ''' group and keeps the pass only if it beat the score from before it. The accuracy is zeroed
    ''' when accuracy parameters are disabled.
    ''' </summary>
    Public Sub Optimise(progressTrackerIn As ProgressReporting.IWorkerBase)

        Dim totalGroupCount = controllerOffsetIncrements.Count
        Dim progressTracker = New ProgressReporting.ProgressReporter(progressTrackerIn, totalGroupCount, "")

        bestPI = getPI(0)

        For groupCount = 0 To controllerOffsetIncrements.Count - 1

            Dim currentIncrement = controllerOffsetIncrements(groupCount)
            Dim currentAccuracy = outProfileAccuracies(groupCount)

            If Not enableOutProfileAccuracies Then currentAccuracy = 0

            Dim lastBestPI = bestPI

            'Store the stream start times so we can revert to them.
            Dim startTimes As Dictionary(Of String, Dictionary(Of Integer, Integer)) = controllers.GetStreamStartTimes()

            'Optimise all controllers, either grouped or individual 
            'at the increment currently being used.
            doCommunalOptimisationGroups(currentIncrement, currentAccuracy, progressTracker)

            'Recalculate the best PI value.
            bestPI = getPI(0)

            ' Controller mode undoes a pass that did not strictly lower the score; Network mode
            ' undoes it only if the score rose, so an equal score is kept.
            If selectedMode = OptimisationMode.Controller Then
                'Minimisation case.
                If bestPI >= lastBestPI Then
                    controllers.RestoreStreamStartTimes(startTimes)
                    bestPI = getPI(0)

                End If
            Else
                If bestPI > lastBestPI Then
                    controllers.RestoreStreamStartTimes(startTimes)
                    bestPI = getPI(0)

                End If
            End If

            ' With 4 increments, pass 0 reports 25% and the last pass reports 100%.
            progressTracker.ReportProgress((groupCount + 1) / (totalGroupCount) * 100, String.Format(Localisation.Translator.Translate("Best PI: {0}"), Math.Round(bestPI, 2)))

            If progressTracker.CancellationPending Then
                Exit Sub
            End If

        Next
        ' Recomputed with multiplier 0 so bestPI ends on the plain score, including when the loop
        ' was cancelled.
        bestPI = getPI(0)

    End Sub

    ''' <summary>
    ''' Steps each selected group in list order with the same increment. Progress counts finished
    ''' groups, so the report after the first group reads 0%.
    ''' </summary>
    Private Sub doCommunalOptimisationGroups(increment As Integer, accuracy As Double, progressTrackerIn As ProgressReporting.IWorkerBase)

        Dim groupCount = controllerStreamGroupsToOptimise.Count
        Dim progressTracker = New ProgressReporting.ProgressReporter(progressTrackerIn, groupCount, "")

        Dim controllerCount As Integer = 0
        For Each group In controllerStreamGroupsToOptimise

            doCommunalOptimisationGroup(group, increment, accuracy, progressTracker)
            progressTracker.ReportProgress(controllerCount / (controllerStreamGroupsToOptimise.Count) * 100, String.Format(Localisation.Translator.Translate("Optimising Group {0}{1} Best PI: {2}"), group.ID, vbNewLine, Math.Round(bestPI, 2)))

            If progressTracker.CancellationPending Then
                Exit For
            Else
                controllerCount += 1
            End If

        Next

    End Sub

    ''' <summary>
    ''' Negative increments drive split optimisation, which only Splits groups take. Zero or
    ''' positive increments move the offsets of Splits and Offset2 groups, with offset-grouped
    ''' streams included outside Controller mode. Groups at other levels are left alone.
    ''' </summary>
    Private Sub doCommunalOptimisationGroup(group As SignalControl.ControllerGroup, increment As Integer, accuracy As Double, progressTrackerIn As ProgressReporting.IWorkerBase)

        If increment < 0 Then
            If group.OptimisationLevel = SignalControl.TypeC.Splits Then
                optimiseGroupUsingExisting(progressTrackerIn, increment, accuracy, group)
            End If
        ElseIf group.OptimisationLevel = SignalControl.TypeC.Splits Or group.OptimisationLevel = SignalControl.TypeC.Offset2 Then
            '--- Just optimise using the existing groups.
            optimiseNodeUsingExisting(progressTrackerIn, increment, accuracy, New NodeOffset(group.ControllerStreams, Not selectedMode = OptimisationMode.Controller))
        End If

    End Sub

    ''' <summary>
    ''' For each stage, tries moving a pulse of consecutive stages that starts at it. It starts with
    ''' one stage, trying the increment's direction and then the opposite one. The pulse grows only
    ''' when the opposite direction produced an invalid plan, up to floor(stage count / 2) stages.
    ''' </summary>
    Private Sub optimiseGroupUsingExisting(progressTrackerIn As ProgressReporting.IWorkerBase, increment As Integer, accuracy As Double, group As SignalControl.ControllerGroup)

        ' With 5 stages the largest pulse is 2 stages; with 1 stage it is 0, so no stage is tried
        ' at all.
        Dim minPulseSize As Integer = CInt(Math.Floor(group.Stages.Count / 2))
        Dim totalStageCount = group.Stages.Count
        Dim stageCount = 0

        Dim myProgressTracker = New ProgressReporting.ProgressReporter(progressTrackerIn, totalStageCount, "")

        For Each currentStage In group.Stages.Values

            'Establish a local copy of the increment.
            Dim locIncrement As Integer = increment

            'Boolean to say whether we found a minimum or whether we are at the end point.
            Dim foundMinimumController As Boolean = False
            Dim pulseLength As Integer = 1

            ' Callers only pass negative increments here, so locIncrement is negative at the top
            ' of each iteration and the pulse is built from previous stages.
            While Not foundMinimumController And pulseLength <= minPulseSize

                Dim pulseStages As New List(Of SignalControl.Stage)
                'Add current stage.
                pulseStages.Add(currentStage)
                Dim controllerGroup As StageSet
                ' For a pulse length of 3 this adds the stage before the current one, then the
                ' stage before that.
                For addedStageCount = 2 To pulseLength
                    If locIncrement < 0 Then
                        pulseStages.Add(pulseStages(addedStageCount - 2).PreviousStage)
                    Else
                        pulseStages.Add(pulseStages(addedStageCount - 2).NextStage)
                    End If
                Next
                controllerGroup = New StageSet(pulseStages, Not selectedMode = OptimisationMode.Controller)

                Dim originalStartTime As Integer = currentStage.StartTime
                Dim controllerStateAfterRanOut As SplitResult = optimiseGroupStage(locIncrement, accuracy, controllerGroup)
                Dim firstPointReached As Boolean = controllerStateAfterRanOut = SplitResult.Improved

                If firstPointReached Then
                    'Keep going in this direction while it helps.
                    While firstPointReached And Not currentStage.StartTime = originalStartTime
                        firstPointReached = firstPointReached And optimiseGroupStage(locIncrement, accuracy, controllerGroup) = SplitResult.Improved
                        myProgressTracker.ReportProgress(stageCount / totalStageCount * 100, String.Format(Localisation.Translator.Translate("Optimising Group {0} Pulse {1} Green Split{2} Best PI: {3}"), group.ID, currentStage.Id, vbNewLine, Math.Round(bestPI, 2)))
                    End While
                    'We found something.
                    foundMinimumController = True
                Else
                    'We are at the end of our bound... we can still explore in the other direction unless this is a single pulse. 
                    'If this is a pulse we need to add one stage to pulse and then explore it.
                    locIncrement = locIncrement * -1
                    ' Reached on Reverted or Invalid in the first direction; the same pulse is
                    ' tried once the other way.
                    controllerStateAfterRanOut = optimiseGroupStage(locIncrement, accuracy, controllerGroup)
                    Dim secondPointReached As Boolean = controllerStateAfterRanOut = SplitResult.Improved

                    If secondPointReached Then
                        'Keep going in this direction while it helps.
                        While secondPointReached And Not currentStage.StartTime = originalStartTime
                            secondPointReached = secondPointReached And optimiseGroupStage(locIncrement, accuracy, controllerGroup) = SplitResult.Improved
                            myProgressTracker.ReportProgress(stageCount / totalStageCount * 100, String.Format(Localisation.Translator.Translate("Optimising Group {0} Pulse {1} Green Split{2} Best PI: {3}"), group.ID, currentStage.Id, vbNewLine, Math.Round(bestPI, 2)))
                        End While
                        'Now we found something.
                        foundMinimumController = True

                    ElseIf controllerStateAfterRanOut = SplitResult.Invalid Then
                        ' Restores the original sign before the next, longer pulse is built.
                        locIncrement = locIncrement * -1

                        'Didn't help - increase the pulse length
                        pulseLength = pulseLength + 1

                    Else
                        'We found something.
                        foundMinimumController = True
                    End If
                End If
                myProgressTracker.ReportProgress(stageCount / totalStageCount * 100, String.Format(Localisation.Translator.Translate("Optimising Group {0} Pulse {1} Green Split{2} Best PI: {3}"), group.ID, currentStage.Id, vbNewLine, Math.Round(bestPI, 2)))

                If myProgressTracker.CancellationPending Then
                    Exit Sub
                End If
            End While
            stageCount = stageCount + 1
        Next

    End Sub

    ''' <summary>
    ''' Line search on one node's offset. If the first step forward lowers the score it keeps
    ''' stepping forward; otherwise it keeps stepping backward. It stops when a step fails to
    ''' improve or cancellation is requested.
    ''' </summary>
    Private Sub optimiseNodeUsingExisting(progressTrackerIn As ProgressReporting.IWorkerBase, increment As Integer, accuracy As Double, controllerGroup As NodeOffset)

        'Function that optimises a controller according to its increment value.
        Dim myProgressTracker = New ProgressReporting.ProgressReporter(progressTrackerIn, 1, "")

        Dim improved As Boolean = optimiseNodeUsingExistingSingleIncrement(increment, accuracy, controllerGroup)

        If improved Then
            'Keep moving forward while the PI improves.
            Do
                improved = optimiseNodeUsingExistingSingleIncrement(increment, accuracy, controllerGroup)

                myProgressTracker.ReportProgress(100, String.Format(Localisation.Translator.Translate("Optimising Node {0} Offset{1}Best PI: {2}"), controllerGroup.StreamNames, vbNewLine, Math.Round(bestPI, 2)))

                If myProgressTracker.CancellationPending Then
                    Exit Sub
                End If
            Loop While improved
        Else
            'Otherwise move backward while the PI improves.
            Do
                improved = optimiseNodeUsingExistingSingleIncrement(0 - increment, accuracy, controllerGroup)

                myProgressTracker.ReportProgress(100, String.Format(Localisation.Translator.Translate("Optimising Node {0} Offset{1}Best PI: {2}"), controllerGroup.StreamNames, vbNewLine, Math.Round(bestPI, 2)))

                If myProgressTracker.CancellationPending Then
                    Exit Sub
                End If
            Loop While improved
        End If

        myProgressTracker.ReportProgress(100, String.Format(Localisation.Translator.Translate("Optimising Node {0} Offset{1}Best PI: {2}"), controllerGroup.StreamNames, vbNewLine, Math.Round(bestPI, 2)))
        If myProgressTracker.CancellationPending = True Then Exit Sub

    End Sub

    ''' <summary>
    ''' Shifts every stream in the node by increment and keeps the shift only if the score is
    ''' strictly lower than bestPI, in both modes. On failure it restores the snapshot and rescores.
    ''' Returns whether the shift was kept.
    ''' </summary>
    Private Function optimiseNodeUsingExistingSingleIncrement(increment As Integer, accuracy As Double, controllerGroup As NodeOffset) As Boolean

        Dim valTakePrecedence As Boolean

        Dim lastState = controllerGroup.SaveState()
        controllerGroup.ShiftOffset(increment)
        Dim tempPI = getPI(accuracy)

        If tempPI >= bestPI Then
            'Revert back to the last state.
            'No accuracy improvement.
            controllerGroup.RestoreState(lastState)
            bestPI = getPI(accuracy)

            valTakePrecedence = False
        Else
            'Accuracy improvment.
            'Leave in the new state where a new best value was found.
            bestPI = tempPI
            valTakePrecedence = True
        End If
        Return valTakePrecedence

    End Function

    ''' <summary>
    ''' Moves one stage set by a single step and classifies the result. Increments of 1 or -1 are
    ''' used as they are; any other value is a percentage of the first stream's cycle time. The
    ''' whole plan must pass validation before the step is scored.
    ''' </summary>
    Private Function optimiseGroupStage(increment As Integer, accuracy As Double, group As StageSet) As SplitResult

        Dim valTakePrecedence As SplitResult

        Dim tempPI As Double = -1
        Dim lastState = group.GetStreamStartTimes()

        Dim groupIncrement = increment
        If groupIncrement <> 1 And groupIncrement <> -1 Then
            'Convert increment to absoloute value to get consistent results.
            If FeatureToggles.FeatureFlags.EnableFeature1 Then
                ' For a cycle time of 90 and an increment of -3 the raw value is -2.7: truncation
                ' gives -2, while CInt below rounds to -3.
                groupIncrement = CInt(Math.Truncate(group.ControllerStreams(0).CycleTime * (increment / 100)))
            Else
                'Rounding has changed in 2014.
                groupIncrement = CInt(group.ControllerStreams(0).CycleTime * (increment / 100))

            End If

        End If

        group.ShiftStages(groupIncrement)

        ' Validation covers every stream in the plan, so a step can be refused because of a stream
        ' outside the set.
        If Not controllers.ValidateAllStreams(False) Then
            group.RestoreStartTimes(lastState)
            Return SplitResult.Invalid
        End If

        tempPI = getPI(accuracy)

        If selectedMode = OptimisationMode.Controller Then
            'Minimisation case
            If tempPI >= bestPI Then
                'Revert back to the last state.
                group.RestoreStartTimes(lastState)
                valTakePrecedence = SplitResult.Reverted
            Else
                'Leave in the new state where a new best value was found.
                bestPI = tempPI
                valTakePrecedence = SplitResult.Improved
            End If
        Else
            ' Network mode keeps a step whose score equals bestPI and reports it as Improved; only
            ' a higher score is undone and rescored.
            If tempPI > bestPI Then
                'Revert back to the last state.
                group.RestoreStartTimes(lastState)
                bestPI = getPI(accuracy)

                valTakePrecedence = SplitResult.Reverted
            Else
                'Leave in the new state where a new best value was found.
                bestPI = tempPI
                valTakePrecedence = SplitResult.Improved
            End If
        End If
        Return valTakePrecedence

    End Function

End Class

''' <summary>
''' Set of distinct controller streams whose offsets move together by the same shift, with snapshots
''' keyed by stream Id.
''' </summary>
Friend Class NodeOffset

    Private controllers As New List(Of SignalControl.ControllerStreamModel)

    Public ReadOnly Property StreamNames As String
        Get
            Dim names As String = ""
            For Each controller In controllers
                names = names & controller.Id & ", "
            Next
            ' Streams A and B give "A, B, ", which the two trims turn into "A, B".
            names = names.Trim().Trim(","c)
            Return names
        End Get
    End Property

    Public ReadOnly Property ControllerStreams As List(Of SignalControl.ControllerStreamModel)
        Get
            Return controllers
        End Get
    End Property

    ''' <summary>
    ''' Adds each input stream once. When includeGroupedItems is set, it also adds every stream that
    ''' the plan lists in that stream's offset groups, skipping ones already present.
    ''' </summary>
    Public Sub New(controllerStreamsIn As ICollection(Of SignalControl.ControllerStreamModel), includeGroupedItems As Boolean)

        For Each controller In controllerStreamsIn
            If Not Me.controllers.Contains(controller) Then
                Me.controllers.Add(controller)
            End If

            If includeGroupedItems Then
                For Each groupedController In controller.Signals.ControllerOffsetGroups(controller)
                    If Not Me.controllers.Contains(groupedController) Then
                        Me.controllers.Add(groupedController)
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Stream Ids must be unique within the node, since Dictionary.Add throws on a repeated key.
    ''' </summary>
    Public Function SaveState() As Dictionary(Of String, Dictionary(Of Integer, Integer))
        Dim state As New Dictionary(Of String, Dictionary(Of Integer, Integer))
        For Each controller In controllers
            state.Add(controller.Id, controller.GetStartTimes())
        Next
        Return state
    End Function

    ''' <summary>
    ''' The state must contain every stream's Id, as produced by SaveState on this same node.
    ''' </summary>
    Public Sub RestoreState(state As Dictionary(Of String, Dictionary(Of Integer, Integer)))
        For Each controller In controllers
            controller.RestoreStartTimes(state(controller.Id))
        Next
    End Sub

    ''' <summary>
    ''' Applies the same shift to every stream in the node.
    ''' </summary>
    Public Sub ShiftOffset(increment As Integer)
        For Each controller In controllers
            controller.ShiftStages(increment)
        Next
    End Sub

    ''' <summary>
    ''' Returns False at the first stream that fails its check, without checking the rest.
    ''' </summary>
    Public Function ValidateAll(strictCheck As Boolean) As Boolean
        For Each controller In controllers
            If Not controller.CheckSignals(strictCheck) Then
                Return False
            End If
        Next
        Return True
    End Function

End Class

''' <summary>
''' Multi-start search. It runs one full hill climb first, then a series of runs that scatter
''' offsets and stages at random and hill-climb again. A run is kept only if its network total flow
''' did not rise.
''' </summary>
Friend Class ShotgunOptimiser

    Private bestPI As Double = -1

    Private modelNetwork As ModelNetworks.ModelNetworkSet

    Private controllers As SignalControl.SignalPlan

    Private optimiser As SignalOptimiser

    Private controllerStreamGroups As New List(Of SignalControl.ControllerGroup)

    Private numberOfRuns As Integer = 1

    Private randomSeed As Integer = -1

    Public Sub New(signalsIn As SignalControl.SignalPlan, networkIn As ModelNetworks.ModelNetworkSet, incrementsIn As List(Of String), outProfileAccuraciesIn As List(Of String), enableOutProfileAccuracies As Boolean, numberOfRunsIn As Integer, randomSeedIn As Integer)

        modelNetwork = networkIn
        controllers = signalsIn
        optimiser = New SignalOptimiser(signalsIn, networkIn, incrementsIn, outProfileAccuraciesIn, enableOutProfileAccuracies, SignalOptimiser.OptimisationMode.Network)
        controllerStreamGroups.AddRange(controllers.ControllerStreamGroups)
        numberOfRuns = numberOfRunsIn
        randomSeed = randomSeedIn

    End Sub

    ''' <summary>
    ''' Keeps shifting the stage set by random amounts of 0 to 50 while the plan stays valid. The
    ''' first invalid shift is undone from the snapshot taken just before it, so the set ends at its
    ''' last valid position.
    ''' </summary>
    Private Sub RandomiseStages(randomGenerator As Random, stages As StageSet)

        Dim lastState As Dictionary(Of String, Dictionary(Of Integer, Integer))
        Do
            lastState = stages.GetStreamStartTimes()
            stages.ShiftStages(CInt(randomGenerator.NextDouble() * 50))
        Loop While stages.ValidateStreams(False)
        stages.RestoreStartTimes(lastState)

    End Sub

    ''' <summary>
    ''' Makes one random shift of 0 to 50 for the node, undone if any of its streams fails
    ''' validation.
    ''' </summary>
    Private Sub RandomiseOffset(randomGenerator As Random, node As NodeOffset)

        Dim lastState = node.SaveState()
        node.ShiftOffset(CInt(randomGenerator.NextDouble() * 50))
        If Not node.ValidateAll(False) Then
            node.RestoreState(lastState)
        End If

    End Sub

    ''' <summary>
    ''' The same seed gives the same sequence of random moves. The loop runs numberOfRuns + 1 times,
    ''' and the progress total of numberOfRuns + 2 covers those runs plus the first climb.
    ''' </summary>
    Public Sub Run(progressTrackerIn As ProgressReporting.IWorkerBase)

        Dim randomGenerator As New Random(randomSeed)
        Dim newPI As Double = -1
        Dim progressTracker = New ProgressReporting.ProgressReporter(progressTrackerIn, numberOfRuns + 2, "")

        optimiser.Optimise(progressTracker)
        bestPI = modelNetwork.ComputeTotalFlow(0, True)

        For runCount = 0 To numberOfRuns

            progressTracker.ReportProgress((runCount + 1) / (numberOfRuns + 2) * 100, String.Format(Localisation.Translator.Translate("Running Shotgun Run {0}"), runCount))

            Dim lastState = controllers.GetStreamStartTimes()

            ' For each group, offsets are randomised first, then the stages of every Splits stream
            ' in the plan.
            For Each group In controllerStreamGroups
                If group.OptimisationLevel = SignalControl.TypeC.Splits Or group.OptimisationLevel = SignalControl.TypeC.Offset2 Then
                    RandomiseOffset(randomGenerator, New NodeOffset(group.ControllerStreams, True))
                End If

                For Each controllerStream In controllers.ControllerStreams.Values
                    If controllerStream.OptimisationLevel = SignalControl.TypeC.Splits Then
                        For Each streamStage In controllerStream.TRANSYTStages.Values
                            RandomiseStages(randomGenerator, New StageSet(New List(Of SignalControl.Stage)(New SignalControl.Stage() {streamStage}), True))
                        Next
                    End If
                Next
            Next

            optimiser.Optimise(progressTracker)
            newPI = modelNetwork.ComputeTotalFlow(0, True)

            ' A run is undone only when its score is higher; an equal score replaces bestPI.
            If newPI > bestPI Then
                controllers.RestoreStreamStartTimes(lastState)
            Else
                bestPI = newPI
            End If

            If progressTracker.CancellationPending Then
                Exit For
            End If

        Next

    End Sub

End Class

''' <summary>
''' Simulated annealing over random group moves, scored by network total flow, followed by one full
''' hill climb from wherever the annealing stopped.
''' </summary>
Friend Class AnnealingOptimiser

    Private controllerStreamGroups As New List(Of SignalControl.ControllerGroup)

    Private modelNetwork As ModelNetworks.ModelNetworkSet

    Private controllers As SignalControl.SignalPlan

    Private temperature As Double = 1

    Private coolingFactor As Double = 1

    Private optimiser As SignalOptimiser

    Private randomSeed As Integer = 0

    Public Sub New(signalsIn As SignalControl.SignalPlan, networkIn As ModelNetworks.ModelNetworkSet, incrementsIn As List(Of String), outProfileAccuraciesIn As List(Of String), enableOutProfileAccuraciesIn As Boolean, coolingFactorIn As Double, temperatureIn As Double, randomSeedIn As Integer)

        modelNetwork = networkIn
        controllers = signalsIn
        controllerStreamGroups = New List(Of SignalControl.ControllerGroup)(signalsIn.ControllerStreamGroups)
        coolingFactor = coolingFactorIn
        temperature = temperatureIn
        randomSeed = randomSeedIn
        optimiser = New SignalOptimiser(signalsIn, networkIn, incrementsIn, outProfileAccuraciesIn, enableOutProfileAccuraciesIn, SignalOptimiser.OptimisationMode.Network)

    End Sub

    Public Sub Anneal(progressTrackerIn As ProgressReporting.IWorkerBase)

        If controllerStreamGroups.Count <> 0 Then

            Dim progressTracker = New ProgressReporting.ProgressReporter(progressTrackerIn, 1, "")
            Dim currentPI As Double = modelNetwork.ComputeTotalFlow(0, True)
            Dim randomGenerator As New Random(randomSeed)
            ' A coolingFactor of 100 gives a rate of 0.99; from temperature 1, each loop then runs
            ' 688 steps before reaching 0.001. The counting loop ends only when the rate is below
            ' 1, so coolingFactor must be positive.
            Dim coolingRate As Double = 1 - 1 / coolingFactor
            Dim currentTemperature As Double = temperature
            Dim minimumTemperature As Double = 0.001
            Dim deltaPI As Double

            'Count the steps for the progress display.
            Dim stepCount As Integer = 0
            ' If the starting temperature is at or below 0.001, stepCount stays 0 and neither loop
            ' runs.
            While currentTemperature > minimumTemperature
                currentTemperature *= coolingRate
                stepCount += 1
            End While

            currentTemperature = temperature
            Dim stepIndex As Integer = 0
            While currentTemperature > minimumTemperature

                progressTracker.ReportProgress(stepIndex / stepCount * 100, String.Format(Localisation.Translator.Translate("Current Temperature {0}{1} Best PI: {2}"), Math.Round(currentTemperature, 2), vbNewLine, Math.Round(currentPI, 2)))

                Dim lastState = controllers.GetStreamStartTimes()
                ' Rounds to the nearest integer. With 3 groups, a draw below 0.5 picks index 0, a
                ' draw up to 1.5 picks index 1 and the rest pick index 2; one group always gives
                ' index 0.
                Dim groupIndex As Integer = CInt(randomGenerator.NextDouble() * (controllerStreamGroups.Count - 1))
                Dim selectedGroup = controllerStreamGroups(groupIndex)
                RandomiseGroup(randomGenerator, selectedGroup)

                Dim newPI As Double = modelNetwork.ComputeTotalFlow(0, True)
                deltaPI = newPI - currentPI

                ' A lower score is always kept. A higher one is kept with probability
                ' exp(-delta/T), which is about 0.135 for a delta of 2 at T 1.
                If deltaPI < 0 Then
                    currentPI = newPI
                ElseIf randomGenerator.NextDouble() < Math.Exp(-deltaPI / currentTemperature) Then
                    currentPI = newPI
                Else
                    ' Rejected moves roll back the whole plan, not just the selected group.
                    controllers.RestoreStreamStartTimes(lastState)
                End If

                currentTemperature *= coolingRate

                If progressTracker.CancellationPending Then
                    Exit Sub
                End If

                stepIndex += 1
            End While

            ' The hill climb starts from the plan the annealing ended on, which may score worse
            ' than the best plan seen during annealing.
            optimiser.Optimise(progressTracker)
        End If

    End Sub

    ''' <summary>
    ''' Retries until a move succeeds; only an invalid stage shift makes TryRandomiseGroup fail.
    ''' </summary>
    Private Sub RandomiseGroup(randomGenerator As Random, group As SignalControl.ControllerGroup)

        Do
        Loop Until TryRandomiseGroup(randomGenerator, group)

    End Sub

    ''' <summary>
    ''' Picks an offset move or a stage move with even odds, and an amount of 0 to 50. An offset
    ''' move is not validated. A group whose level does not allow the chosen move is left unchanged
    ''' but still counts as success.
    ''' </summary>
    Private Function TryRandomiseGroup(randomGenerator As Random, group As SignalControl.ControllerGroup) As Boolean

        Dim shiftOffset As Boolean = randomGenerator.NextDouble() > 0.5
        Dim amount As Integer = CInt(randomGenerator.NextDouble() * 50)

        If shiftOffset Then
            If group.OptimisationLevel = SignalControl.TypeC.Splits Or group.OptimisationLevel = SignalControl.TypeC.Offset2 Then
                Dim node As New NodeOffset(group.ControllerStreams, True)
                node.ShiftOffset(amount)
            End If
        ElseIf group.OptimisationLevel = SignalControl.TypeC.Splits Then
            Dim stageIndex As Integer = CInt(randomGenerator.NextDouble() * (group.Stages.Count - 1))
            ' Stages are looked up by stageIndex + 1, so the lookups run from 1 to the stage
            ' count.
            Dim selectedStage = group.Stages(stageIndex + 1)
            Dim selectedStages As New StageSet(New List(Of SignalControl.Stage)(New SignalControl.Stage() {selectedStage}), True)
            Dim lastState = selectedStages.GetStreamStartTimes()
            selectedStages.ShiftStages(amount)
            If Not selectedStages.ValidateStreams(False) Then
                selectedStages.RestoreStartTimes(lastState)
                Return False
            End If
        End If

        Return True

    End Function

End Class

End Namespace
