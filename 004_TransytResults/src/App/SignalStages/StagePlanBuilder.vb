' Derives a resultant stage plan from a controller's phase green periods and reconciles it with a
' previous plan, so existing stage objects and library stage IDs are reused. CreatePlan wraps
' green times into the cycle and cuts the cycle into stages. It links each green period to a start
' and end stage and computes gaining and losing delays. BuildPlan maps every fresh library stage
' and stage onto an existing one where it can, moves the green period links and delay stage IDs
' across, and returns the reconciled plan. Both methods mutate shared state: the controller's
' green periods, and the caller's existing collections, from which matched entries are removed.
Imports SignalModel
Imports TransytSignals.Model

Namespace App.SignalStages
Friend Class StagePlanBuilder

    ''' <summary>
    ''' The result's library stages are all the existing ones plus new ones for phase sets that no
    ''' existing stage covers. Its stages are existing objects updated in place where a match is
    ''' found, and its delays use the reconciled library stage IDs. Matched entries are removed from
    ''' existingLibraryStages and existingStages, so afterwards the caller's collections hold only
    ''' unmatched items.
    ''' </summary>
    Public Shared Function BuildPlan(controller As SignalControllerModel, existingLibraryStages As Dictionary(Of String, PlanLibraryStage), existingStages As List(Of GuiResultantStage)) As StagePlan
        Dim newPlan As StagePlan = CreatePlan(controller)
        Dim libraryStageMap As New Dictionary(Of PlanLibraryStage, PlanLibraryStage)
        Dim libraryStages As New Dictionary(Of String, PlanLibraryStage)
        Dim stages As New List(Of GuiResultantStage)
        Dim stagesByLibraryId As Dictionary(Of String, GuiResultantStage)
        Dim stageMap As Dictionary(Of GuiResultantStage, GuiResultantStage)
        Dim delays As List(Of PhaseDelayBase)

        ' Every existing library stage stays in the result, matched or not, and its ID is excluded
        ' when new IDs are picked below.
        For Each libraryStage In existingLibraryStages.Values
            libraryStages.Add(libraryStage.Id, libraryStage)
        Next

        For Each newLibraryStage In newPlan.LibraryStages.Values
            Dim matchingStage As PlanLibraryStage = FindMatchingLibraryStage(newLibraryStage, existingLibraryStages)
            If matchingStage Is Nothing Then
                ' A new ID is the smallest positive integer not yet used. With existing IDs 1, 2
                ' and 4, the first new stage gets 3 and the next gets 5.
                Dim index As Integer = 1
                Dim id As String = "1"
                While libraryStages.ContainsKey(id)
                    index += 1
                    id = CStr(index)
                End While
                matchingStage = New PlanLibraryStage(controller, id, 0, New List(Of String)(newLibraryStage.PhaseIds), False)
                libraryStages.Add(matchingStage.Id, matchingStage)
            Else
                ' Removing the match means no two fresh library stages can claim the same existing
                ' one.
                existingLibraryStages.Remove(matchingStage.Id)
            End If
            libraryStageMap.Add(newLibraryStage, matchingStage)
        Next

        ' This map is built before SetLibraryStage runs, so its keys are the IDs CreatePlan
        ' numbered, which its delays also use for FromStage and ToStage. Add would throw on a
        ' repeated ID, but CreatePlan gives each stage its own library stage number.
        stagesByLibraryId = New Dictionary(Of String, GuiResultantStage)
        For Each stage In newPlan.Stages
            stagesByLibraryId.Add(stage.LibraryStageID, stage)
        Next

        For Each stage In newPlan.Stages
            stage.SetLibraryStage(libraryStageMap(stage.LibraryStage))
        Next

        'First match on the stage times, then on the library stage
        stageMap = New Dictionary(Of GuiResultantStage, GuiResultantStage)
        ' Time matches are taken for every stage before any library stage match. That way a
        ' library stage match cannot take an existing stage that another fresh stage matches by
        ' time. Each match is removed from existingStages so it is used once.
        For Each stage In newPlan.Stages
            Dim existingStage As GuiResultantStage = FindMatchingStage(stage, existingStages, True, False)
            If existingStage IsNot Nothing Then
                stageMap.Add(stage, existingStage)
                existingStages.Remove(existingStage)
            End If
        Next

        For Each stage In newPlan.Stages
            If Not stageMap.ContainsKey(stage) Then
                ' A fresh stage still unmatched falls back to a remaining candidate with the same
                ' base flag and library stage. If there is none, the fresh stage itself becomes
                ' the target.
                Dim existingStage As GuiResultantStage = FindMatchingStage(stage, existingStages, True, True)
                If existingStage IsNot Nothing Then
                    existingStages.Remove(existingStage)
                Else
                    existingStage = stage
                End If
                stageMap.Add(stage, existingStage)
            End If
        Next

        For Each stage In newPlan.Stages
            ' The target takes the fresh stage's reconciled library stage and times. Any green
            ' period still pointing at the fresh stage is repointed to the target, so the links
            ' CreatePlan set survive the swap. Stages come back in the fresh plan's sorted order.
            Dim targetStage As GuiResultantStage = stageMap(stage)
            targetStage.SetLibraryStage(stage.LibraryStage)
            targetStage.StartTime = stage.StartTime
            targetStage.EndTime = stage.EndTime
            For Each phase In controller.Phases.Values
                For Each greenPeriod In phase.GreenPeriods
                    If stage.Equals(greenPeriod.EndStage) Then
                        greenPeriod.SetEndStage(targetStage)
                    End If
                    If stage.Equals(greenPeriod.StartStage) Then
                        greenPeriod.SetStartStage(targetStage)
                    End If
                Next
            Next
            stages.Add(targetStage)
        Next

        delays = New List(Of PhaseDelayBase)
        ' Each delay's IDs are translated from the fresh ID to the fresh stage, then its target
        ' stage, then the target's LibraryStageID. For example, fresh FromStage 2 whose stage maps
        ' to an existing stage with library ID 4 becomes 4. Only GainingDelay and LosingDelay
        ' instances are carried over.
        For Each delay As PhaseDelayBase In newPlan.Delays
            If TypeOf delay Is GainingDelay Then
                Dim gaining As GainingDelay = DirectCast(delay, GainingDelay)
                delays.Add(New GainingDelay(delay.Phase, gaining.LengthRelative, gaining.LengthAbsolute, stageMap(stagesByLibraryId(delay.FromStage)).LibraryStageID, stageMap(stagesByLibraryId(delay.ToStage)).LibraryStageID))
            End If
            If TypeOf delay Is LosingDelay Then
                Dim losing As LosingDelay = DirectCast(delay, LosingDelay)
                delays.Add(New LosingDelay(delay.Phase, losing.Length, stageMap(stagesByLibraryId(delay.FromStage)).LibraryStageID, stageMap(stagesByLibraryId(delay.ToStage)).LibraryStageID))
            End If
        Next

        Return New StagePlan(libraryStages, stages, delays)
    End Function

    ''' <summary>
    ''' Returns the first existing library stage, in dictionary order, whose phase set equals the
    ''' fresh one's, or Nothing.
    ''' </summary>
    Private Shared Function FindMatchingLibraryStage(libraryStage As PlanLibraryStage, existingLibraryStages As Dictionary(Of String, PlanLibraryStage)) As PlanLibraryStage
        For Each existingStage In existingLibraryStages.Values
            If SamePhases(existingStage.PhaseIds, libraryStage.PhaseIds) Then
                Return existingStage
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares as sets: order is ignored and the counts must agree, but repeats are not tallied,
    ''' so A,A,B and A,B,B compare equal.
    ''' </summary>
    Private Shared Function SamePhases(firstPhases As IList(Of String), secondPhases As IList(Of String)) As Boolean
        If firstPhases.Count <> secondPhases.Count Then
            Return False
        End If
        For Each phase In firstPhases
            If Not secondPhases.Contains(phase) Then
                Return False
            End If
        Next
        For Each phase In secondPhases
            If Not firstPhases.Contains(phase) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Only candidates with the same IsBaseStage flag are considered. With matchTimes, an equal
    ''' start or an equal end time is enough; with matchLibraryStage, equal library stages are
    ''' enough. The first candidate passing either test is returned.
    ''' </summary>
    Private Shared Function FindMatchingStage(stage As GuiResultantStage, candidates As List(Of GuiResultantStage), matchTimes As Boolean, matchLibraryStage As Boolean) As GuiResultantStage
        For Each candidate In candidates
            If stage.IsBaseStage = candidate.IsBaseStage Then
                If matchTimes AndAlso (stage.StartTime = candidate.StartTime Or stage.EndTime = candidate.EndTime) Then
                    Return candidate
                End If
                If matchLibraryStage AndAlso stage.LibraryStage.Equals(candidate.LibraryStage) Then
                    Return candidate
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a plan from the controller's green periods alone, numbering library stage IDs 1, 2
    ''' and so on in boundary order. It also rewrites the green periods' times and their start and
    ''' end stages.
    ''' </summary>
    Private Shared Function CreatePlan(controller As SignalControllerModel) As StagePlan
        Dim boundaries As List(Of IntervalBoundary)
        Dim libraryStages As Dictionary(Of String, PlanLibraryStage)
        Dim stages As List(Of GuiResultantStage)
        Dim greenPeriodsByStage As Dictionary(Of GuiResultantStage, List(Of PhaseGreenPeriod))
        Dim stageNumber As Integer
        Dim delays As List(Of PhaseDelayBase)

        For Each phase In controller.Phases.Values
            For Each greenPeriod In phase.GreenPeriods
                ' Times are wrapped before the boundaries are built, so the boundaries and the
                ' time differences below all work on cycle-wrapped values.
                greenPeriod.StartTime = controller.WrapToCycle(greenPeriod.StartTime)
                greenPeriod.EndTime = controller.WrapToCycle(greenPeriod.EndTime)
            Next
        Next

        boundaries = IntervalBoundary.BuildBoundaries(controller)
        libraryStages = New Dictionary(Of String, PlanLibraryStage)
        stages = New List(Of GuiResultantStage)

        ' With no boundaries there is nothing to split on, so the plan is a single base stage with
        ' no phases, from 0 to 1, and no delays.
        If boundaries.Count = 0 Then
            Dim id As String = "1"
            Dim libraryStage As New PlanLibraryStage(controller, id, 0, New List(Of String), False)
            libraryStages.Add(id, libraryStage)
            Dim stage As New GuiResultantStage(controller, libraryStage, 0, 1, True)
            stages.Add(stage)
            Return New StagePlan(libraryStages, stages, New List(Of PhaseDelayBase))
        End If

        greenPeriodsByStage = New Dictionary(Of GuiResultantStage, List(Of PhaseGreenPeriod))
        stageNumber = 1
        For index As Integer = 0 To boundaries.Count - 1
            ' The Mod pairs the last boundary with the first, so a stage can span the end of the
            ' cycle.
            Dim nextIndex As Integer = (index + 1) Mod boundaries.Count
            Dim current As IntervalBoundary = boundaries(index)
            Dim following As IntervalBoundary = boundaries(nextIndex)
            ' A stage is an interval where a rising boundary is directly followed by a falling
            ' one. For example, rising 10, rising 15, falling 20, falling 40 give one stage, from
            ' 15 to 20.
            If current.BoundaryType = Polarity.Rising And following.BoundaryType = Polarity.Falling Then
                Dim activeGreenPeriods As List(Of PhaseGreenPeriod) = GetActiveGreenPeriods(boundaries, following)
                Dim phaseIds As New List(Of String)
                For Each greenPeriod In activeGreenPeriods
                    If Not phaseIds.Contains(greenPeriod.Phase) Then
                        phaseIds.Add(greenPeriod.Phase)
                    End If
                Next
                ' The base flag comes from the green period whose start opens the stage, and
                ' defaults to True when that boundary has none.
                Dim isBase As Boolean = True
                If current.GreenPeriod IsNot Nothing Then
                    isBase = current.GreenPeriod.IsBaseGreenPeriod
                End If
                Dim libraryStage As New PlanLibraryStage(controller, CStr(stageNumber), 0, phaseIds, False)
                libraryStages.Add(CStr(stageNumber), libraryStage)
                Dim stage As New GuiResultantStage(controller, libraryStage, current.Time, following.Time, isBase)
                stages.Add(stage)
                greenPeriodsByStage.Add(stage, activeGreenPeriods)
                stageNumber += 1
            End If
        Next

        ' Stages are sorted by start before the linking and delay passes, which find neighbours
        ' through FindPreviousStage and FindNextStage on this list.
        stages.Sort(New StageStartComparer(controller))

        ' A green period absent from the previous stage starts in this stage. One absent from the
        ' next stage gets that next stage as its end stage, not the last stage it is green in.
        For Each stage In stages
            Dim previousStage As GuiResultantStage = stage.FindPreviousStage(stages)
            Dim nextStage As GuiResultantStage = stage.FindNextStage(stages)
            Dim previousGreenPeriods As List(Of PhaseGreenPeriod) = greenPeriodsByStage(previousStage)
            Dim nextGreenPeriods As List(Of PhaseGreenPeriod) = greenPeriodsByStage(nextStage)
            For Each greenPeriod In greenPeriodsByStage(stage)
                If Not previousGreenPeriods.Contains(greenPeriod) Then
                    greenPeriod.SetStartStage(stage)
                End If
                If Not nextGreenPeriods.Contains(greenPeriod) Then
                    greenPeriod.SetEndStage(nextStage)
                End If
            Next
        Next

        ' A green period whose StartStage or EndStage is still Nothing, such as one green in every
        ' stage, takes the earliest sorted stage that contains it.
        For Each stage In stages
            For Each greenPeriod In greenPeriodsByStage(stage)
                If greenPeriod.EndStage Is Nothing Then
                    greenPeriod.SetEndStage(stage)
                End If
                If greenPeriod.StartStage Is Nothing Then
                    greenPeriod.SetStartStage(stage)
                End If
            Next
        Next

        delays = New List(Of PhaseDelayBase)
        For Each stage In stages
            Dim previousStage As GuiResultantStage = stage.FindPreviousStage(stages)
            Dim nextStage As GuiResultantStage = stage.FindNextStage(stages)
            Dim previousGreenPeriods As List(Of PhaseGreenPeriod) = greenPeriodsByStage(previousStage)
            Dim nextGreenPeriods As List(Of PhaseGreenPeriod) = greenPeriodsByStage(nextStage)
            For Each greenPeriod In greenPeriodsByStage(stage)
                If Not previousGreenPeriods.Contains(greenPeriod) Then
                    ' absoluteDelay is the time from the previous stage's end to this green's
                    ' start. relativeDelay subtracts what each previous green with a non-negative
                    ' intergreen needs: its overrun past that end plus the intergreen, keeping the
                    ' smallest result. For example, previous stage ends at 30, green starts at 38
                    ' (absolute 8), and a previous green ends at 32 with intergreen 5: 8 − (2 + 5)
                    ' = 1.
                    Dim absoluteDelay As Integer = controller.WrapToCycle(greenPeriod.StartTime - previousStage.EndTime)
                    Dim relativeDelay As Integer = absoluteDelay
                    For Each previousGreenPeriod In previousGreenPeriods
                        Dim intergreen As Integer = controller.Intergreens(controller.Phases(previousGreenPeriod.Phase))(controller.Phases(greenPeriod.Phase))
                        If intergreen >= 0 Then
                            Dim previousEnd As Integer = controller.WrapToCycle(previousGreenPeriod.EndTime - previousStage.EndTime)
                            relativeDelay = Math.Min(relativeDelay, absoluteDelay - (previousEnd + intergreen))
                        End If
                    Next
                    ' A green starting exactly at the previous stage's end, or exactly when the
                    ' intergreen allows, gets no gaining delay.
                    If absoluteDelay <> 0 And relativeDelay <> 0 Then
                        delays.Add(New GainingDelay(greenPeriod.Phase, relativeDelay, absoluteDelay, previousStage.LibraryStageID, stage.LibraryStageID))
                    End If
                End If
                If Not nextGreenPeriods.Contains(greenPeriod) Then
                    ' The lost time is how long the green runs past this stage's end. For example,
                    ' a stage ending at 50 with green ending at 53 gives 3, and zero records
                    ' nothing.
                    Dim lostTime As Integer = controller.WrapToCycle(greenPeriod.EndTime - stage.EndTime)
                    If lostTime > 0 Then
                        delays.Add(New LosingDelay(greenPeriod.Phase, lostTime, stage.LibraryStageID, nextStage.LibraryStageID))
                    End If
                End If
            Next
        Next

        Return New StagePlan(libraryStages, stages, delays)
    End Function

    ''' <summary>
    ''' Walks once round the cycle from startBoundary. A green period reached at its falling
    ''' boundary before its rising one was already green there. The result is therefore every period
    ''' active just before startBoundary, including the one ending at it. Boundaries without a green
    ''' period are ignored.
    ''' </summary>
    Private Shared Function GetActiveGreenPeriods(boundaries As List(Of IntervalBoundary), startBoundary As IntervalBoundary) As List(Of PhaseGreenPeriod)
        Dim current As IntervalBoundary = startBoundary
        Dim activeGreenPeriods As New List(Of PhaseGreenPeriod)
        Dim startedGreenPeriods As New List(Of PhaseGreenPeriod)
        Do
            If current.BoundaryType = Polarity.Rising Then
                If Not startedGreenPeriods.Contains(current.GreenPeriod) AndAlso current.GreenPeriod IsNot Nothing Then
                    startedGreenPeriods.Add(current.GreenPeriod)
                End If
            End If
            If current.BoundaryType = Polarity.Falling AndAlso Not startedGreenPeriods.Contains(current.GreenPeriod) AndAlso current.GreenPeriod IsNot Nothing Then
                activeGreenPeriods.Add(current.GreenPeriod)
            End If
            current = current.GetNext(boundaries)
        Loop Until current.Equals(startBoundary)
        Return activeGreenPeriods
    End Function

End Class
End Namespace
