' Edits a signal controller's timing plan when stages, green periods and phase delays are dragged,
' inserted, toggled or removed, and lays stage timings out across the cycle. Every routine works
' on the SignalControllerModel passed in. In ManipulationMode.On it moves green periods directly
' and then calls RefreshBannedStageChanges. In ManipulationMode.Off it changes stages, library
' stage phase lists or the Delays collection, and then calls UpdateStartTimes and, where used,
' UpdatePhaseGreenPeriods. ApplyStageTimings takes its lock from GetStageConstraint, spreads spare
' frames through DistributeExtraFrames and rebases stage times onto the lock.
Imports SignalModel
Imports BendContracts
Imports App.FileLoading
Imports TRANSYTDataModel.TRANSYTData
Imports TransytSignals.Model
Namespace App.SignalDefaults

    ''' <summary>
    ''' Holds only shared routines and the nested StageConstraint type, so it keeps no state of its
    ''' own. Any routine that calls both UpdateStartTimes and UpdatePhaseGreenPeriods calls them in
    ''' that order.
    ''' </summary>
    Friend Class StageTimingTools


        ''' <summary>
        ''' Read-only record of a lock on one resultant stage, built by GetStageConstraint and read
        ''' by ApplyStageTimings. A side that is not locked has its Has flag False and its times
        ''' left at -1.
        ''' </summary>
        Public Class StageConstraint

            ''' <summary>
            ''' For each side the time without offset comes before the offset time, and
            ''' GetStageConstraint passes its values in that order. Swapping two arguments of the
            ''' same type would quietly swap the two times.
            ''' </summary>
            Public Sub New(hasStartConstraintIn As Boolean, startConstraintTimeWithoutOffsetIn As Integer, startConstraintTimeIn As Integer, hasEndConstraintIn As Boolean, endConstraintTimeWithoutOffsetIn As Integer, endConstraintTimeIn As Integer, stageWithConstraintIn As TransytSignals.Model.GuiResultantStage)
                HasStartConstraint = hasStartConstraintIn
                StartConstraintTime = startConstraintTimeIn
                StartConstraintTimeWithoutOffset = startConstraintTimeWithoutOffsetIn
                HasEndConstraint = hasEndConstraintIn
                EndConstraintTime = endConstraintTimeIn
                EndConstraintTimeWithoutOffset = endConstraintTimeWithoutOffsetIn
                StageWithConstraint = stageWithConstraintIn
            End Sub

            ''' <summary>
            ''' These initialisers are always overwritten by the constructor. The -1 defaults match
            ''' the values GetStageConstraint passes for a side that has no lock.
            ''' </summary>
            Public ReadOnly HasStartConstraint As Boolean = False
            ''' <summary>
            ''' Lock time with the configured LockedStartOffset already added and wrapped into the
            ''' cycle. ApplyStageTimings shifts every stage so that the locked stage starts here.
            ''' </summary>
            Public ReadOnly StartConstraintTime As Integer = -1
            Public ReadOnly StartConstraintTimeWithoutOffset As Integer = -1
            Public ReadOnly HasEndConstraint As Boolean = False
            ''' <summary>
            ''' Lock time for the stage end, with LockedEndOffset added and wrapped.
            ''' ApplyStageTimings shifts every stage so that the locked stage ends here.
            ''' </summary>
            Public ReadOnly EndConstraintTime As Integer = -1
            Public ReadOnly EndConstraintTimeWithoutOffset As Integer = -1
            ''' <summary>
            ''' The resultant stage in this controller whose library stage id matched LibraryStage1.
            ''' ApplyStageTimings finds it again by calling Equals on each resultant stage.
            ''' </summary>
            Public ReadOnly StageWithConstraint As TransytSignals.Model.GuiResultantStage = Nothing
        End Class

        ''' <summary>
        ''' In On mode this moves the green start by changeAmount. In Off mode changeAmount is not
        ''' used. The absolute frame changeFrame becomes a gaining delay for the phase on the change
        ''' from the previous stage into the green's start stage.
        ''' </summary>
        Public Shared Sub AdjustStageStartDelay(ByVal signalManip As SignalControllerModel, greenPeriodGui As PhaseGreenPeriod, ByVal changeAmount As Integer, ByVal changeFrame As Integer)

            If signalManip.SignalsManipulationMode = StreamSettingsConverter.ManipulationMode.On Then
                greenPeriodGui.StartTime = signalManip.WrapToCycle(greenPeriodGui.StartTime + changeAmount)
                signalManip.RefreshBannedStageChanges()
            End If

            If signalManip.SignalsManipulationMode = StreamSettingsConverter.ManipulationMode.Off Then
                ' The green period's Phase value is the key into the Phases dictionary, so it must
                ' name a phase that exists.
                Dim phase As PlanPhase = signalManip.Phases.Item(greenPeriodGui.Phase)
                Dim newStage As TransytSignals.Model.GuiResultantStage = greenPeriodGui.StartStage
                ' The delay belongs to the transition from oldStage into newStage, so both library
                ' stage ids identify it.
                Dim oldStage As TransytSignals.Model.GuiResultantStage = newStage.FindPreviousStage(signalManip.ResultantStages)

                'Get the length of the intergreen between these two stages
                Dim intergreen As Integer = DelayCalculator.CalculatePhaseTransitionTime(signalManip, oldStage.LibraryStage, newStage.LibraryStage, phase, False)
                Dim frameDifference As Integer = changeFrame

                ' Counts frames from the end of oldStage to the dropped frame. With a 60-frame
                ' cycle, oldStage ending at 20, changeFrame 27 and an intergreen of 5, gainAmount
                ' is 7 and the relative gain is 2.
                Dim gainAmount As Integer = signalManip.WrapToCycle(frameDifference - oldStage.EndTime)
                Dim gainAmountRelative As Integer = gainAmount - intergreen

                ' A drop inside the intergreen gives a negative relative gain, and this clamp
                ' turns it into zero, which removes the delay further down.
                If gainAmount < 0 Then gainAmount = 0
                If gainAmountRelative < 0 Then gainAmountRelative = 0

                ' max is the last frame of newStage, counted from the end of oldStage. With
                ' oldStage ending at 20 and newStage running from 25 to 40, startOffset is 5,
                ' stageLength is 15 and max is 19.
                Dim startOffset As Integer = signalManip.WrapToCycle(newStage.StartTime - oldStage.EndTime)
                Dim stageLength As Integer = signalManip.WrapToCycle(newStage.EndTime - newStage.StartTime)
                Dim max As Integer = startOffset + stageLength - 1

                ' A gain beyond the last frame of newStage is taken as a drop before oldStage ends
                ' if it exceeds half the cycle, and so it becomes zero. Otherwise it is clamped to
                ' max. In the example above a gain of 55 becomes 0 and a gain of 25 becomes 19.
                If gainAmount > max Then
                    If gainAmount > (signalManip.Cycletime / 2) Then
                        gainAmount = 0
                    Else
                        gainAmount = max
                    End If
                    ' The relative gain is worked out again from the clamped absolute gain. With
                    ' the clamp to 19 and an intergreen of 5 it becomes 14.
                    gainAmountRelative = Math.Max(0, gainAmount - intergreen)
                End If

                ' An existing gaining delay for this phase and stage pair is reused, so later
                ' edits change its length in place. A newly built delay is not yet in Delays, so
                ' the Contains checks below decide whether it gets added.
                Dim phaseDelay As GainingDelay = DelayCalculator.FindGainingDelay(signalManip, phase.Id, oldStage.LibraryStageID, newStage.LibraryStageID)
                If (phaseDelay Is Nothing) Then phaseDelay = New GainingDelay(phase.Id, gainAmountRelative, gainAmount, oldStage.LibraryStageID, newStage.LibraryStageID)


                ' Writes the absolute gain and the intergreen to the console on every Off-mode
                ' call.
                Console.WriteLine(gainAmount & ", " & intergreen)

                ' Flag.Absolute stores the absolute gain and Flag.Relative stores the gain beyond
                ' the intergreen. A zero length removes the delay instead of keeping an empty one.
                If signalManip.GainingDelayType = Flag.Absolute Then
                    If gainAmount = 0 Then
                        If signalManip.Delays.Contains(phaseDelay) Then signalManip.Delays.Remove(phaseDelay)
                    Else
                        If Not signalManip.Delays.Contains(phaseDelay) Then signalManip.Delays.Add(phaseDelay)
                        phaseDelay.LengthAbsolute = gainAmount
                    End If
                End If


                ' Only the length that matches GainingDelayType is written. The other length keeps
                ' whatever the delay was built with or last set to.
                If signalManip.GainingDelayType = Flag.Relative Then
                    If gainAmountRelative = 0 Then
                        If signalManip.Delays.Contains(phaseDelay) Then signalManip.Delays.Remove(phaseDelay)
                    Else
                        If Not signalManip.Delays.Contains(phaseDelay) Then signalManip.Delays.Add(phaseDelay)
                        phaseDelay.LengthRelative = gainAmountRelative
                    End If
                End If

                ' This is the only routine here that also calls UpdateDelayLengths, and it does so
                ' between the start time and green period refreshes.
                signalManip.UpdateStartTimes()
                signalManip.UpdateDelayLengths()
                signalManip.UpdatePhaseGreenPeriods()
            End If
        End Sub
        ''' <summary>
        ''' In On mode this moves the green end by changeAmount. In Off mode changeFrame becomes a
        ''' losing delay that keeps the phase green past the end of the stage before its end stage.
        ''' That delay is stored against the pair from newStage to oldStage.
        ''' </summary>
        Public Shared Sub AdjustStageEndDelay(ByVal signalManip As SignalControllerModel, greenPeriodGui As PhaseGreenPeriod, ByVal changeAmount As Integer, ByVal changeFrame As Integer)

            If signalManip.SignalsManipulationMode = StreamSettingsConverter.ManipulationMode.On Then
                greenPeriodGui.EndTime = signalManip.WrapToCycle(greenPeriodGui.EndTime + changeAmount)
                signalManip.RefreshBannedStageChanges()
            End If


            If signalManip.SignalsManipulationMode = StreamSettingsConverter.ManipulationMode.Off Then
                Dim phase As PlanPhase = signalManip.Phases.Item(greenPeriodGui.Phase)
                Dim newStage As TransytSignals.Model.GuiResultantStage = greenPeriodGui.EndStage.FindPreviousStage(signalManip.ResultantStages)
                Dim oldStage As TransytSignals.Model.GuiResultantStage = greenPeriodGui.EndStage

                ' frameDifference is the number of frames from the end of newStage to the dropped
                ' frame. frameDifference2 is how long the green has already run when newStage
                ' ends.
                Dim gainAmount As Integer = changeFrame
                Dim frameDifference As Integer = signalManip.WrapToCycle(gainAmount - newStage.EndTime)
                Dim frameDifference2 As Integer = signalManip.WrapToCycle(newStage.EndTime - greenPeriodGui.StartTime)

                ' Cycletime minus frameDifference2 is the room left before the extended green
                ' reaches its own start again. With a 60-frame cycle, green starting at 10 and
                ' newStage ending at 30, the room is 40. A drop at 12 gives 42. The comparison is
                ' then 18 against 58, so the result is zero and any delay is removed.
                If frameDifference > (signalManip.Cycletime - frameDifference2) Then
                    If signalManip.WrapToCycle(newStage.EndTime - changeFrame) > (signalManip.WrapToCycle((newStage.EndTime + (signalManip.Cycletime - frameDifference2)) - changeFrame)) Then
                        frameDifference = signalManip.Cycletime - frameDifference2
                    Else

                        frameDifference = 0
                    End If
                End If

                ' An existing losing delay for this phase and stage pair is reused. Otherwise a
                ' new one is built with the computed length.
                Dim delayStage As LosingDelay = DelayCalculator.FindClearanceDelay(signalManip, phase.Id, newStage.LibraryStageID, oldStage.LibraryStageID)
                If (delayStage Is Nothing) Then delayStage = New LosingDelay(phase.Id, frameDifference, newStage.LibraryStageID, oldStage.LibraryStageID)


                ' A zero length removes the delay rather than keeping an empty one, the same rule
                ' used for gaining delays.
                If frameDifference = 0 Then
                    If signalManip.Delays.Contains(delayStage) Then signalManip.Delays.Remove(delayStage)
                Else
                    If Not signalManip.Delays.Contains(delayStage) Then signalManip.Delays.Add(delayStage)
                    delayStage.Length = frameDifference
                End If

                ' Unlike the start-side routine, this one does not call UpdateDelayLengths.
                signalManip.UpdateStartTimes()
                signalManip.UpdatePhaseGreenPeriods()
            End If
        End Sub
        ''' <summary>
        ''' Acts only in On mode. Both ends move by the same amount, so the green length stays the
        ''' same. In Off mode the call changes nothing.
        ''' </summary>
        Public Shared Sub ShiftGreenPeriod(ByVal signalManip As SignalControllerModel, greenPeriodGui As PhaseGreenPeriod, ByVal changeAmount As Integer, ByVal changeFrame As Integer)
            If signalManip.SignalsManipulationMode = StreamSettingsConverter.ManipulationMode.On Then
                greenPeriodGui.StartTime = signalManip.WrapToCycle(greenPeriodGui.StartTime + changeAmount)
                greenPeriodGui.EndTime = signalManip.WrapToCycle(greenPeriodGui.EndTime + changeAmount)
                signalManip.RefreshBannedStageChanges()
            End If
        End Sub

        ''' <summary>
        ''' Moves the end of this stage and the end of the previous stage by the same amount.
        ''' changeFrame is not used.
        ''' </summary>
        Public Shared Sub ShiftResultantStageEndAndPrevious(ByVal signalManip As SignalControllerModel, ByVal guistage As TransytSignals.Model.GuiResultantStage, ByVal changeAmount As Integer, ByVal changeFrame As Integer)
            Dim s1 As TransytSignals.Model.GuiResultantStage = guistage.FindPreviousStage(signalManip.ResultantStages)
            Dim s2 As TransytSignals.Model.GuiResultantStage = guistage.FindNextStage(signalManip.ResultantStages)

            ' Each bound is a neighbour's length minus one, so a shift never shrinks the previous
            ' or next stage below one frame.
            Dim maxNext As Integer = signalManip.WrapToCycle(s2.EndTime - s2.StartTime) - 1
            Dim maxPrevious As Integer = signalManip.WrapToCycle(s1.EndTime - s1.StartTime) - 1
            ' Folds the change onto the shorter way round the cycle before clamping. Cycletime / 2
            ' is a floating division, so an odd cycle such as 61 uses 30.5. With a 60-frame cycle
            ' a change of 50 becomes -10, and a previous stage of length 8 then limits it to -7.
            If changeAmount > signalManip.Cycletime / 2 Then changeAmount -= signalManip.Cycletime
            If changeAmount < -(signalManip.Cycletime / 2) Then changeAmount += signalManip.Cycletime
            changeAmount = Math.Max(-maxPrevious, changeAmount)
            changeAmount = Math.Min(maxNext, changeAmount)

            guistage.EndTime = signalManip.WrapToCycle(guistage.EndTime + changeAmount)
            s1.EndTime = signalManip.WrapToCycle(s1.EndTime + changeAmount)

            signalManip.UpdateStartTimes()
            signalManip.UpdatePhaseGreenPeriods()
        End Sub
        ''' <summary>
        ''' The incoming changeAmount is replaced by the distance from the stage start to
        ''' changeFrame. Only the previous stage's end is written here; this stage's StartTime is
        ''' not set directly.
        ''' </summary>
        Public Shared Sub ShiftStageStart(ByVal signalManip As SignalControllerModel, ByVal guistage As TransytSignals.Model.GuiResultantStage, ByVal changeAmount As Integer, ByVal changeFrame As Integer)

            Dim s1 As TransytSignals.Model.GuiResultantStage = guistage.FindPreviousStage(signalManip.ResultantStages)
            Dim max3 As Integer = signalManip.WrapToCycle(s1.EndTime - s1.StartTime) - 1
            Dim max4 As Integer = signalManip.WrapToCycle(guistage.EndTime - guistage.StartTime) - 1

            ' With the start at 20 and a drop at 17 the change is -3. If the previous stage is 2
            ' frames long, max3 is 1 and the change is clamped to -1. The upper clamp keeps at
            ' least one frame of this stage.
            changeAmount = changeFrame - guistage.StartTime
            If changeAmount > signalManip.Cycletime / 2 Then changeAmount -= signalManip.Cycletime
            If changeAmount < -(signalManip.Cycletime / 2) Then changeAmount += signalManip.Cycletime
            changeAmount = Math.Max(-max3, changeAmount)
            changeAmount = Math.Min(max4, changeAmount)

            s1.EndTime = signalManip.WrapToCycle(s1.EndTime + changeAmount)

            signalManip.UpdateStartTimes()
            signalManip.UpdatePhaseGreenPeriods()
        End Sub
        ''' <summary>
        ''' Same pattern as ShiftStageStart, applied to the end. The change is measured from the
        ''' current end to changeFrame. It is capped by the next stage's length minus one and by
        ''' this stage's length minus one.
        ''' </summary>
        Public Shared Sub ShiftStageEnd(ByVal signalManip As SignalControllerModel, ByVal guistage As TransytSignals.Model.GuiResultantStage, ByVal changeAmount As Integer, ByVal changeFrame As Integer)
            Dim s1 As TransytSignals.Model.GuiResultantStage = guistage.FindNextStage(signalManip.ResultantStages)
            Dim max3 As Integer = signalManip.WrapToCycle(s1.EndTime - s1.StartTime) - 1
            Dim max4 As Integer = signalManip.WrapToCycle(guistage.EndTime - guistage.StartTime) - 1

            changeAmount = changeFrame - guistage.EndTime
            If changeAmount > signalManip.Cycletime / 2 Then changeAmount -= signalManip.Cycletime
            If changeAmount < -(signalManip.Cycletime / 2) Then changeAmount += signalManip.Cycletime
            ' The Min limits growth into the next stage, and the Max that follows limits shrinking
            ' this stage. With a next stage 6 frames long, a change of 9 becomes 5.
            changeAmount = Math.Min(max3, changeAmount)
            changeAmount = Math.Max(-max4, changeAmount)

            guistage.EndTime = signalManip.WrapToCycle(guistage.EndTime + changeAmount)

            signalManip.UpdateStartTimes()
            signalManip.UpdatePhaseGreenPeriods()
        End Sub

        ''' <summary>
        ''' Rotates every stage by changeAmount, which may be negative, and wraps each time into the
        ''' cycle. Stage lengths and the gaps between stages stay the same.
        ''' </summary>
        Public Shared Sub ShiftAllStages(ByVal signalManip As SignalControllerModel, ByVal changeAmount As Integer)
            For Each guistage As TransytSignals.Model.GuiResultantStage In signalManip.ResultantStages
                guistage.StartTime = signalManip.WrapToCycle(guistage.StartTime + changeAmount)
                guistage.EndTime = signalManip.WrapToCycle(guistage.EndTime + changeAmount)
            Next
            signalManip.UpdateStartTimes()
            signalManip.UpdatePhaseGreenPeriods()
        End Sub


        ''' <summary>
        ''' Changes the phase list on the library stage, not on the resultant stage, so every
        ''' resultant stage that holds this library stage sees the change.
        ''' </summary>
        Public Shared Sub ToggleStagePhase(ByVal signalManip As SignalControllerModel, ByVal phase As PlanPhase, ByVal stage As TransytSignals.Model.GuiResultantStage)
            If stage.LibraryStage.PhaseIds.Contains(phase.Id) Then
                stage.LibraryStage.PhaseIds.Remove(phase.Id)
            Else
                stage.LibraryStage.PhaseIds.Add(phase.Id)
            End If
            signalManip.UpdateStartTimes()
            signalManip.UpdatePhaseGreenPeriods()
        End Sub

        ''' <summary>
        ''' Finds the stage whose span holds frame, or the stage that follows a gap holding frame.
        ''' Spans are tested with CircularRangeMath.IsBetweenWrapping. The loop does not stop early,
        ''' so the last match wins. If nothing matches, tmpNextStage stays Nothing and InsertStage
        ''' appends at the end.
        ''' </summary>
        Public Shared Sub InsertStageAtTime(ByVal signalManip As SignalControllerModel, ByVal frame As Integer, ByVal relatedLibraryStage As PlanLibraryStage)
            Dim tmpNextStage As TransytSignals.Model.GuiResultantStage = Nothing
            For Each tmpGuistage As TransytSignals.Model.GuiResultantStage In signalManip.ResultantStages
                Dim tmpNextStage2 As TransytSignals.Model.GuiResultantStage = tmpGuistage.FindNextStage(signalManip.ResultantStages)

                If CircularRangeMath.IsBetweenWrapping(frame, tmpGuistage.StartTime, tmpGuistage.EndTime) Then
                    tmpNextStage = tmpGuistage
                End If

                ' Gaps are checked only when a stage's end differs from the next stage's start,
                ' that is, where an interstage period lies between them.
                If Not tmpGuistage.EndTime = tmpNextStage2.StartTime Then
                    If CircularRangeMath.IsBetweenWrapping(frame, tmpGuistage.EndTime, tmpNextStage2.StartTime) Then
                        tmpNextStage = tmpNextStage2
                    End If
                End If
            Next
            InsertStage(signalManip, frame, tmpNextStage, relatedLibraryStage)
        End Sub
        ''' <summary>
        ''' The new resultant stage goes in at the index of stage, so it comes directly before
        ''' stage, or at the end when stage is Nothing. Then the model is saved, the first stage
        ''' sequence is applied again and times are refreshed.
        ''' </summary>
        Public Shared Sub InsertStage(ByVal signalManip As SignalControllerModel, ByVal frame As Integer, ByVal stage As TransytSignals.Model.GuiResultantStage, ByVal relatedLibraryStage As PlanLibraryStage)
            Dim libStage As PlanLibraryStage = relatedLibraryStage
            If libStage Is Nothing Then

                ' Picks the lowest free numeric id counting up from "1". With keys "1", "2" and
                ' "4" the new library stage gets "3".
                Dim newIndex As Integer = 1
                Dim newId As String = "1"
                While signalManip.LibraryStages.ContainsKey(newId)
                    newIndex += 1
                    newId = CStr(newIndex)
                End While
                ' A library stage built here starts with an empty phase list, so the inserted
                ' stage shows no greens until phases are toggled into it.
                libStage = New PlanLibraryStage(signalManip, newId, 0, New List(Of String), False)
                signalManip.LibraryStages.Add(newId, libStage)
            End If
            Dim newStage As New TransytSignals.Model.GuiResultantStage(signalManip, libStage, frame, True)
            If stage Is Nothing Then
                signalManip.ResultantStages.Add(newStage)
            Else
                signalManip.ResultantStages.Insert(signalManip.ResultantStages.IndexOf(stage), newStage)
            End If
            signalManip.SaveToModel()
            signalManip.ApplyFirstStageSequence()
            signalManip.UpdateStartTimes()
            signalManip.UpdatePhaseGreenPeriods()
        End Sub
        ''' <summary>
        ''' Removes only the resultant stage. Its library stage stays in LibraryStages.
        ''' UpdateStartTimes is not called here.
        ''' </summary>
        Public Shared Sub RemoveStage(ByVal signalManip As SignalControllerModel, ByVal stage As TransytSignals.Model.GuiResultantStage)
            signalManip.ResultantStages.Remove(stage)
            signalManip.SaveToModel()
            signalManip.ApplyFirstStageSequence()
            signalManip.UpdatePhaseGreenPeriods()
        End Sub
        ''' <summary>
        ''' Removes one delay of either kind, then refreshes start times and green periods so the
        ''' removal takes effect in the layout.
        ''' </summary>
        Public Shared Sub RemoveDelay(ByVal signalManip As SignalControllerModel, ByVal PhaseDelay As PhaseDelayBase)
            signalManip.Delays.Remove(PhaseDelay)
            signalManip.UpdateStartTimes()
            signalManip.UpdatePhaseGreenPeriods()
        End Sub

        ''' <summary>
        ''' For each stage change with a gap before it, each green that ends at that change is
        ''' extended with a losing delay. The extension is as long as the phases entering at that
        ''' change still allow.
        ''' </summary>
        Public Shared Sub ResolveGreenConflicts(signalManip As SignalControllerModel)
            ' 9999 marks that no entering green has set a limit yet. If baseLimit is still 9999
            ' after the scan, that green period is left as it is.
            Dim baseCircuit As Integer = 9999
            For Each gStage As TransytSignals.Model.GuiResultantStage In signalManip.ResultantStages
                Dim pStage As TransytSignals.Model.GuiResultantStage = gStage.FindPreviousStage(signalManip.ResultantStages)
                Dim gap As Integer = signalManip.WrapToCycle(gStage.StartTime - pStage.EndTime)
                If gap > 0 Then
                    'We can test for delayed dependancies for gaps larger than 0 frames as they don't impact phases not shown in the gap
                    Dim phases As List(Of PlanPhase) = DelayCalculator.GetPhasesLeaving(signalManip, pStage.LibraryStage, gStage.LibraryStage)
                    For Each phase As PlanPhase In phases
                        ' A phase that is green for the whole cycle has no end to extend, so it is
                        ' skipped.
                        If phase.GreenPeriods.Count = 1 And (phase.GreenPeriods.First.Length = signalManip.Cycletime) Then
                            ' ignore cases where phase has full cycle green
                            Continue For
                        End If
                        For Each greenPeriod As PhaseGreenPeriod In phase.GreenPeriods
                            If greenPeriod.EndStage.Equals(gStage) Then
                                Dim baseLimit As Integer = baseCircuit
                                For Each phase2 As PlanPhase In DelayCalculator.GetPhasesEntering(signalManip, pStage.LibraryStage, gStage.LibraryStage)
                                    Dim phaseDelay As GainingDelay = DelayCalculator.FindGainingDelay(signalManip, phase2.Id, pStage.LibraryStageID, gStage.LibraryStageID)
                                    For Each green As PhaseGreenPeriod In phase2.GreenPeriods
                                        If green.StartStage.Equals(gStage) Then
                                            ' Intergreen from the leaving phase to the entering
                                            ' phase. -1 marks a pair that has no intergreen, as
                                            ' UpdateIntergreens sets it.
                                            Dim requiredIntergreen As Integer = signalManip.Intergreens(phase).Item(phase2)
                                            ' If the leaving green ends at 30, the entering green
                                            ' starts at 38 and the required intergreen is 5,
                                            ' maxGains is 3. With no intergreen, the whole stage
                                            ' gap is allowed instead.
                                            Dim gap2 As Integer = signalManip.WrapToCycle(green.StartTime - greenPeriod.EndTime)
                                            Dim maxGains As Integer
                                            If requiredIntergreen <> -1 Then
                                                maxGains = gap2 - Math.Max(0, requiredIntergreen)
                                            Else
                                                maxGains = gap
                                            End If
                                            Dim delayStage As LosingDelay = DelayCalculator.FindClearanceDelay(signalManip, phase.Id, pStage.LibraryStage.Id, gStage.LibraryStage.Id)
                                            'If we are delaying the current stage by the phase we are checking then we must take into account that delay
                                            If delayStage IsNot Nothing AndAlso maxGains >= delayStage.Length Then
                                                maxGains -= delayStage.Length
                                            End If
                                            ' When the entering phase has its own gaining delay,
                                            ' the limit is reset to the whole gap between the
                                            ' stages.
                                            If phaseDelay IsNot Nothing Then
                                                maxGains = gap
                                            End If
                                            ' The smallest room across all entering phases wins,
                                            ' so no entering green is pushed below its intergreen.
                                            If maxGains < baseLimit Then baseLimit = maxGains
                                        End If
                                    Next green
                                Next phase2
                                If baseLimit <> baseCircuit Then
                                    ' The new end is passed to UpdateDelayEnd as an absolute
                                    ' frame, because that routine works from changeFrame in Off
                                    ' mode.
                                    Dim newFrame As Integer = signalManip.WrapToCycle(greenPeriod.EndTime + baseLimit)
                                    StageTimingTools.UpdateDelayEnd(signalManip, greenPeriod, baseLimit, newFrame)
                                End If
                            End If
                        Next greenPeriod
                    Next phase
                End If
            Next gStage
        End Sub

        ''' <summary>
        ''' Same calculation as AdjustStageEndDelay, but without calling UpdateStartTimes or
        ''' UpdatePhaseGreenPeriods. When ResolveGreenConflicts calls it, the green periods it reads
        ''' later in the same pass keep their earlier times.
        ''' </summary>
        Public Shared Sub UpdateDelayEnd(ByVal signalManip As SignalControllerModel, gpGui As PhaseGreenPeriod, ByVal changeAmount As Integer, ByVal changeFrame As Integer)
            If signalManip.SignalsManipulationMode = StreamSettingsConverter.ManipulationMode.On Then

                gpGui.EndTime = signalManip.WrapToCycle(gpGui.EndTime + changeAmount)
                signalManip.RefreshBannedStageChanges()
            End If

            If signalManip.SignalsManipulationMode = StreamSettingsConverter.ManipulationMode.Off Then
                Dim phase As PlanPhase = signalManip.Phases.Item(gpGui.Phase)
                Dim newStage As TransytSignals.Model.GuiResultantStage = gpGui.EndStage.FindPreviousStage(signalManip.ResultantStages)
                Dim oldStage As TransytSignals.Model.GuiResultantStage = gpGui.EndStage

                Dim gainAmount As Integer = changeFrame
                Dim frameDifference As Integer = signalManip.WrapToCycle(gainAmount - newStage.EndTime)
                Dim frameDifference2 As Integer = signalManip.WrapToCycle(newStage.EndTime - gpGui.StartTime)

                ' Uses the same room check as AdjustStageEndDelay. A drop past the room either
                ' fills the room or gives zero, depending on the comparison of the two wrapped
                ' distances.
                If frameDifference > (signalManip.Cycletime - frameDifference2) Then
                    If signalManip.WrapToCycle(newStage.EndTime - changeFrame) > (signalManip.WrapToCycle((newStage.EndTime + (signalManip.Cycletime - frameDifference2)) - changeFrame)) Then
                        frameDifference = signalManip.Cycletime - frameDifference2
                    Else

                        frameDifference = 0
                    End If
                End If

                Dim delayStage As LosingDelay = DelayCalculator.FindClearanceDelay(signalManip, phase.Id, newStage.LibraryStageID, oldStage.LibraryStageID)
                If (delayStage Is Nothing) Then delayStage = New LosingDelay(phase.Id, frameDifference, newStage.LibraryStageID, oldStage.LibraryStageID)


                If frameDifference = 0 Then
                    ' The Exit Sub is part of the single-line If, so it runs only when a delay was
                    ' actually removed.
                    If signalManip.Delays.Contains(delayStage) Then signalManip.Delays.Remove(delayStage) : Exit Sub
                Else
                    If Not signalManip.Delays.Contains(delayStage) Then signalManip.Delays.Add(delayStage)
                    delayStage.Length = frameDifference
                End If
            End If

        End Sub
        ''' <summary>
        ''' In On mode the green period is dropped from its phase. In Off mode the phase is taken
        ''' out of each stage from StartStage onward, and the loop stops on reaching EndStage, so
        ''' EndStage keeps the phase. The loop body runs at least once.
        ''' </summary>
        Public Shared Sub RemoveGreenPeriod(ByVal signalManip As SignalControllerModel, ByVal gpl As PhaseGreenPeriod)
            If signalManip.SignalsManipulationMode = StreamSettingsConverter.ManipulationMode.On Then
                signalManip.Phases.Item(gpl.Phase).GreenPeriods.Remove(gpl)
                signalManip.RefreshBannedStageChanges()
            End If

            If signalManip.SignalsManipulationMode = StreamSettingsConverter.ManipulationMode.Off Then
                Dim resStage As TransytSignals.Model.GuiResultantStage = gpl.StartStage
                Do
                    resStage.LibraryStage.PhaseIds.Remove(gpl.Phase)
                    resStage = resStage.FindNextStage(signalManip.ResultantStages)
                Loop Until resStage.Equals(gpl.EndStage)

                signalManip.UpdateStartTimes()
                signalManip.UpdatePhaseGreenPeriods()
            End If
        End Sub

        ''' <summary>
        ''' Throws if either stage is not in ResultantStages, and does nothing for a stage swapped
        ''' with itself. It works on the comma-separated id list of the stage sequence, not on the
        ''' resultant stage objects.
        ''' </summary>
        Public Shared Sub SwapStages(ByVal stage As TransytSignals.Model.GuiResultantStage, ByVal nextStage As TransytSignals.Model.GuiResultantStage, ByVal signalManip As SignalControllerModel)

            If Not signalManip.ResultantStages.Contains(stage) Or Not signalManip.ResultantStages.Contains(nextStage) Then
                Throw New ApplicationException("Stage is not a member of this set of signals")
            End If

            If stage.Equals(nextStage) Then Exit Sub
            Dim xsequence As TRANSYTDataModel.TRANSYTData.StageSequence = signalManip.XSequence
            Dim Ids As List(Of String) = xsequence.StageIDs.ValueCsv
            Dim stageEnds As List(Of String) = xsequence.StageEnds.ValueCsv
            Dim cyclingIds As List(Of String) = xsequence.MultipleCyclingStageIDs.ValueCsv
            Dim cyclingEnds As List(Of String) = xsequence.MultipleCyclingStageEnds.ValueCsv

            ' This copy lets the code find nextStage's index once stage has been taken out, while
            ' ResultantStages still gives the original positions.
            Dim resultantStageList As List(Of TransytSignals.Model.GuiResultantStage) = New List(Of TransytSignals.Model.GuiResultantStage)(signalManip.ResultantStages)
            ' The id is read by the stage's position in ResultantStages, so the StageIDs list is
            ' expected to line up with ResultantStages index for index.
            Dim stageIdTemp As String = Ids(signalManip.ResultantStages.IndexOf(stage))
            Ids.RemoveAt(signalManip.ResultantStages.IndexOf(stage))
            resultantStageList.Remove(stage)

            ' The id is reinserted at the index nextStage holds once stage is removed, which
            ' places it directly before nextStage, or directly after it when nextStage directly
            ' followed stage. Only StageIDs is written back.
            Ids.Insert(resultantStageList.IndexOf(nextStage) + If(resultantStageList.IndexOf(nextStage) = signalManip.ResultantStages.IndexOf(stage), 1, 0), stageIdTemp)

            ' After the ids are written back, ApplyStageSequence rebuilds the stages from the
            ' sequence, and only then does SaveToModel store the result.
            xsequence.StageIDs.ValueCsv = Ids
            signalManip.ApplyStageSequence(xsequence)
            signalManip.SaveToModel()
        End Sub

        ''' <summary>
        ''' Resets every phase pair to -1, then records the smallest gap seen from one phase's green
        ''' end to another's green start at the same stage. That gap is 0 when
        ''' setAllAbsentToCloselyPacked is set. After PruneStaleDelays, each reverse pair still at
        ''' -1 is set to 0 wherever the forward pair has a value.
        ''' </summary>
        Public Shared Sub UpdateIntergreens(signalManip As SignalControllerModel, setAllAbsentToCloselyPacked As Boolean)
            'Set all intergreens to absent
            For Each p1 As PlanPhase In signalManip.Phases.Values
                For Each p2 As PlanPhase In signalManip.Phases.Values
                    ' Intergreens is a matrix keyed first by the phase whose green ends and then
                    ' by the phase whose green starts.
                    signalManip.Intergreens(p1).Item(p2) = -1
                Next
            Next


            'Work out the correct intergreens
            'LOOP THROUGH EVERY RESULTANT STAGE
            For Each stage As TransytSignals.Model.GuiResultantStage In signalManip.ResultantStages
                For Each endingPhase As PlanPhase In signalManip.Phases.Values
                    For Each endingGreen As PhaseGreenPeriod In endingPhase.GreenPeriods
                        ' endingPhase is the phase whose green starts at this stage, and
                        ' startingPhase below is the one whose green ends here. The names are used
                        ' as they stand.
                        If endingGreen.StartStage.Equals(stage) Then
                            'LOOP THROUGH EACH PHASE
                            For Each startingPhase As PlanPhase In signalManip.Phases.Values
                                'LOOP THROUGH EACH GREEN PERIOD
                                For Each startingGreen As PhaseGreenPeriod In startingPhase.GreenPeriods
                                    If startingGreen.EndStage.Equals(stage) Then
                                        'We want to ingore cases where an earlier resultant stage ends at the same point in time during multiple cycling
                                        'eg two stages may end at the same time, but only the second ends that point in time
                                        Dim multipleCyclingInstance As Boolean = False
                                        For Each resStage2 As TransytSignals.Model.GuiResultantStage In signalManip.ResultantStages
                                            ' Any pair of phases that share a library stage
                                            ' anywhere in the sequence is skipped, not only in
                                            ' stages that repeat.
                                            If resStage2.LibraryStage.PhaseIds.Contains(startingPhase.Id) And resStage2.LibraryStage.PhaseIds.Contains(endingPhase.Id) Then multipleCyclingInstance = True
                                        Next
                                        If Not multipleCyclingInstance Then
                                            ' frame1 is where the startingPhase green ends and
                                            ' frame2 is where the endingPhase green starts. An end
                                            ' at 30 and a start at 35 give a gap of 5.
                                            Dim frame1 As Integer = startingGreen.EndTime
                                            Dim frame2 As Integer = endingGreen.StartTime
                                            Dim frameDifference As Integer = -1
                                            If setAllAbsentToCloselyPacked Then
                                                frameDifference = 0
                                            Else
                                                frameDifference = signalManip.WrapToCycle(frame2 - frame1)
                                            End If
                                            Dim previousIntergreen As Integer = signalManip.Intergreens.Item(startingPhase).Item(endingPhase)
                                            ' Keeps the smallest gap found. A value still at -1
                                            ' counts as unset and is always replaced.
                                            If previousIntergreen < 0 Or previousIntergreen > frameDifference Then signalManip.Intergreens.Item(startingPhase).Item(endingPhase) = frameDifference
                                        End If
                                    End If
                                Next
                            Next
                        End If
                    Next
                Next
            Next

            ' Runs between the two passes, so PruneStaleDelays sees the new intergreens before the
            ' reverse pairs are filled in.
            PruneStaleDelays(signalManip)

            'UPDATE ANY INTER GREEN WITH NO VALUE
            For Each p1 As PlanPhase In signalManip.Phases.Values
                For Each p2 As PlanPhase In signalManip.Phases.Values
                    ' If A to B is 5 and B to A is still -1, B to A becomes 0. Pairs where neither
                    ' direction has a value stay at -1.
                    If signalManip.Intergreens(p1).Item(p2) >= 0 Then
                        If signalManip.Intergreens(p2).Item(p1) < 0 Then
                            signalManip.Intergreens(p2).Item(p1) = 0
                        End If
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Keeps base stages as they are and replaces every other stage with a new base stage on
        ''' the same library stage, placed at the old stage's EndTime. Then multiple cycling is set
        ''' back to Single.
        ''' </summary>
        Public Shared Sub RebuildStages(ByVal signalManip As SignalControllerModel)

            Dim resultantStageList As List(Of TransytSignals.Model.GuiResultantStage) = New List(Of TransytSignals.Model.GuiResultantStage)(signalManip.ResultantStages)

            signalManip.ResultantStages.Clear()
            For Each stage As TransytSignals.Model.GuiResultantStage In resultantStageList
                If stage.IsBaseStage = True Then
                    signalManip.ResultantStages.Add(stage)
                Else
                    signalManip.ResultantStages.Add(New TransytSignals.Model.GuiResultantStage(signalManip, stage.LibraryStage, stage.EndTime, True))
                End If
            Next

            signalManip.XSequence.MultipleCycling.Value = CyclingMultiplicity.CyclingMultiplicityValue.[Single]
        End Sub

        'Updates the Delays collection for this signal controller
        Public Shared Sub PruneStaleDelays(signalManip As SignalControllerModel)
            'We need to check to see if intergreens/delays have changed for any offset to see if a delay dependency has been added/updated/removed
            'Create a Lookup table for intergreens as we may have to check a lot of intergreens if there are a lot of stage to delay
            Dim intergreensCopy As New Dictionary(Of PlanLibraryStage, Dictionary(Of PlanLibraryStage, Integer))
            ' Snapshot of the interstage time for every ordered pair of library stages, taken
            ' before the delays are checked.
            For Each stage1 As PlanLibraryStage In signalManip.LibraryStages.Values
                Dim tempDictionary As New Dictionary(Of PlanLibraryStage, Integer)
                For Each stage2 As PlanLibraryStage In signalManip.LibraryStages.Values
                    tempDictionary.Add(stage2, DelayCalculator.CalculateInterstageTime(signalManip, stage1, stage2))
                Next
                intergreensCopy.Add(stage1, tempDictionary)
            Next

            'Also create a similar lookup for table for delay.stages as this also may be required
            Dim stageDelaysCopy As New Dictionary(Of PlanLibraryStage, Dictionary(Of PlanLibraryStage, Dictionary(Of PlanPhase, Integer)))
            ' Snapshot of phase transition times, kept only for phases that are in the target
            ' stage. The later lookup uses the same PhaseIds test, so each key it reads exists.
            For Each stage1 As PlanLibraryStage In signalManip.LibraryStages.Values
                Dim tempDictionary As New Dictionary(Of PlanLibraryStage, Dictionary(Of PlanPhase, Integer))
                For Each stage2 As PlanLibraryStage In signalManip.LibraryStages.Values
                    Dim tempDictionary2 As New Dictionary(Of PlanPhase, Integer)
                    For Each phase As PlanPhase In signalManip.Phases.Values
                        If stage2.PhaseIds.Contains(phase.Id) Then
                            tempDictionary2.Add(phase, DelayCalculator.CalculatePhaseTransitionTime(signalManip, stage1, stage2, phase, True))
                        End If
                    Next
                    tempDictionary.Add(stage2, tempDictionary2)
                Next
                stageDelaysCopy.Add(stage1, tempDictionary)
            Next

            'loop through delays so we can see if the relevant intergreen has changed value, this if any values have changed then ensure that the delay is removed (it is then readded if it is still applicable)
            For Each delay As PhaseDelayBase In New List(Of PhaseDelayBase)(signalManip.Delays)
                ' Only gaining delays are checked. Losing delays stay in Delays untouched.
                If TypeOf delay Is GainingDelay Then
                    Dim delayStartStage As GainingDelay = CType(delay, GainingDelay)
                    ' Each gaining delay is taken out first and added back only if a recomputed
                    ' value differs from its snapshot. The order in which delays are added back
                    ' follows the order of the copy.
                    signalManip.Delays.Remove(delayStartStage)
                    Dim hasChanged As Boolean = False

                    'First see if any intergreens have changed for gtdelay
                    For Each s1 As PlanLibraryStage In signalManip.LibraryStages.Values
                        For Each s2 As PlanLibraryStage In signalManip.LibraryStages.Values
                            ' Every ordered stage pair is recomputed for each gaining delay, so
                            ' the work grows with the number of delays times the square of the
                            ' number of stages.
                            Dim intergreen As Integer = DelayCalculator.CalculateInterstageTime(signalManip, s1, s2)
                            If intergreensCopy.Item(s1).Item(s2) <> intergreen Then hasChanged = True
                        Next
                    Next

                    'Now see if any stage delayed have changed
                    For Each s1 As PlanLibraryStage In signalManip.LibraryStages.Values
                        For Each s2 As PlanLibraryStage In signalManip.LibraryStages.Values
                            For Each p As PlanPhase In signalManip.Phases.Values
                                If s2.PhaseIds.Contains(p.Id) Then
                                    'update only if phase in stage s2
                                    Dim lengthOfDelay As Integer = DelayCalculator.CalculatePhaseTransitionTime(signalManip, s1, s2, p, True)
                                    If stageDelaysCopy.Item(s1).Item(s2).Item(p) <> lengthOfDelay Then
                                        hasChanged = True
                                    End If
                                End If
                            Next
                        Next
                    Next
                    If hasChanged Then signalManip.Delays.Add(delayStartStage)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns Nothing when the lock is disabled or cannot be resolved. That happens when no
        ''' stage here matches LibraryStage1, when no controller stream in the data file is named
        ''' ControllerStream2, or when that stream has no stage matching LibraryStage2. A lock type
        ''' outside the three known values throws.
        ''' </summary>
        Public Shared Function GetStageConstraint(signalManip As SignalControllerModel) As StageConstraint

            If Not signalManip.XSignalController.Optimisation.EnableStageConstraint.Value Then Return Nothing

            Dim targetStage As TransytSignals.Model.GuiResultantStage = Nothing
            For Each guiStage As TransytSignals.Model.GuiResultantStage In signalManip.ResultantStages
                If guiStage.LibraryStage.Id = signalManip.XSignalController.Optimisation.LibraryStage1.Value Then
                    targetStage = guiStage
                    Exit For
                End If
            Next

            If targetStage Is Nothing Then Return Nothing

            Dim dataController As TRANSYTDataModel.TRANSYTData.ControllerStream = signalManip.DataFile.FindByName(signalManip.XSignalController.Optimisation.ControllerStream2.Value)
            If dataController Is Nothing Then Return Nothing

            Dim resultantStage As TRANSYTDataModel.TRANSYTData.ResultantStage = Nothing
            For Each stage As TRANSYTDataModel.TRANSYTData.ResultantStage In dataController.Stages.Stages
                If stage.LibraryStageID.Value = signalManip.XSignalController.Optimisation.LibraryStage2.Value Then
                    resultantStage = stage
                    Exit For
                End If
            Next

            If resultantStage Is Nothing Then Return Nothing

            Dim hasStartConstraint As Boolean = False
            Dim hasEndConstraint As Boolean = False

            ' StartTime locks only the start, EndTime locks only the end, and StartAndEndTime
            ' locks both.
            Select Case signalManip.XSignalController.Optimisation.LockType.Value
                Case LockType.LockTypeValue.StartTime
                    hasStartConstraint = True : hasEndConstraint = False
                Case LockType.LockTypeValue.EndTime
                    hasStartConstraint = False : hasEndConstraint = True
                Case LockType.LockTypeValue.StartAndEndTime
                    hasStartConstraint = True : hasEndConstraint = True
                Case Else
                    Throw New NotImplementedException("Unknown Lock Type")
            End Select

            Dim start As Integer = -1
            Dim [end] As Integer = -1
            Dim startOffset As Integer = signalManip.XSignalController.Optimisation.LockedStartOffset.Value
            Dim endOffset As Integer = signalManip.XSignalController.Optimisation.LockedEndOffset.Value
            ' Times come from the other controller's stored stage start and end plus the
            ' configured offset, wrapped into this controller's cycle. A start of 50 with an
            ' offset of 15 in a 60-frame cycle gives 5.
            If hasStartConstraint Then start = signalManip.WrapToCycle(resultantStage.StageStart.Value + startOffset)
            If hasEndConstraint Then [end] = signalManip.WrapToCycle(resultantStage.StageEnd.Value + endOffset)

            Dim startWithoutOffset As Integer = -1
            Dim endWithoutOffset As Integer = -1
            If hasStartConstraint Then startWithoutOffset = signalManip.WrapToCycle(resultantStage.StageStart.Value)
            If hasEndConstraint Then endWithoutOffset = signalManip.WrapToCycle(resultantStage.StageEnd.Value)

            Return New StageConstraint(hasStartConstraint, startWithoutOffset, start, hasEndConstraint, endWithoutOffset, [end], targetStage)

        End Function
        ''' <summary>
        ''' Lays the stages end to end from FirstStageStart. Each stage's length is its base value
        ''' plus its share of spare frames, and the lost time after each stage, or one frame,
        ''' separates them. When minimumFrames is 0 the current Cycletime is used; otherwise it
        ''' first becomes the new cycle time.
        ''' </summary>
        Public Shared Sub ApplyStageTimings(signalManip As SignalControllerModel, constrainLengthByCycletime As Boolean, Optional minimumFrames As Integer = 0)
            Dim DataSequence As TRANSYTDataModel.TRANSYTData.StageSequence = signalManip.XSequence
            If DataSequence Is Nothing Then Exit Sub

            If minimumFrames = 0 Then
                minimumFrames = signalManip.Cycletime
            Else
                signalManip.SetCycleTime(minimumFrames)
            End If

            ' SetCycleTime has already run by this point, so a controller with no stages still
            ' gets the new cycle time.
            If signalManip.ResultantStages.Count < 1 Then Exit Sub
            ' These represent the current set of lock constraints applied to the signals
            Dim constraint As StageConstraint = GetStageConstraint(signalManip)
            'Get the current minimum gap that is permitted for every resultant stage
            Dim minimums As New Dictionary(Of TransytSignals.Model.GuiResultantStage, Integer)
            Dim fixedStages As New List(Of TransytSignals.Model.GuiResultantStage)
            For Each resultantStage As TransytSignals.Model.GuiResultantStage In signalManip.ResultantStages
                Dim stageMinimum As Integer = resultantStage.StageMinimum
                ' If this stage has a start and end constraint defined on it, then its length is fixed by the constraint
                If constraint IsNot Nothing Then
                    ' A stage locked at both ends gets the span between the two locks as its
                    ' minimum and is left out when spare frames are handed out.
                    If constraint.StageWithConstraint.Equals(resultantStage) Then
                        If constraint.HasStartConstraint And constraint.HasEndConstraint Then
                            stageMinimum = signalManip.WrapToCycle(constraint.EndConstraintTime - constraint.StartConstraintTime)
                            fixedStages.Add(resultantStage)
                        End If
                    End If
                End If
                minimums.Add(resultantStage, stageMinimum)
            Next

            'How many frames do we have to distribute
            Dim totalExcessFrames As Integer = 0
            Dim totalAvailableRoom As Integer = 0
            ' The names are used as they stand: totalAvailableRoom adds up the stage minimums, and
            ' totalExcessFrames adds up the lost time between stages.
            For Each resultantStage As TransytSignals.Model.GuiResultantStage In signalManip.ResultantStages
                totalAvailableRoom += minimums(resultantStage)
                totalExcessFrames += DelayCalculator.GetLostTimeFromPrevious(signalManip, resultantStage)
            Next
            Dim destributedEvenly As Boolean = False

            Dim extraFrames As Integer = minimumFrames
            Dim subtractEvenly As Boolean = False
            ' With a 90-frame cycle, 20 frames of lost time and minimums totalling 50, 20 spare
            ' frames are handed out. With minimums of 80, each stage starts from one frame and the
            ' 70 frames left after lost time are handed out. With a cycle of 15, each stage gets
            ' one frame plus a share of all 15, and the gaps become one frame.
            If extraFrames >= totalExcessFrames Then
                extraFrames -= totalExcessFrames
                If extraFrames >= totalAvailableRoom Then
                    extraFrames -= totalAvailableRoom
                Else
                    subtractEvenly = True
                End If
            Else
                destributedEvenly = True
                subtractEvenly = True
            End If

            ' Without the cycle-length constraint no spare frames are handed out, and each stage
            ' keeps only its base length.
            If Not constrainLengthByCycletime Then
                extraFrames = 0
            End If

            'Base case of being less than the current total cycle
            extraFrames = Math.Max(extraFrames, 0)

            'We have extra or less frames to distrubute between every stage, but cannot distribute to the nearest frame given the differing current stage lengths

            'To determine this create a Dict(Resultant Stage, number of accumulative added frames)
            Dim toAdd As New Dictionary(Of TransytSignals.Model.GuiResultantStage, Integer)
            ' The base length is one frame when subtracting evenly, and the stage's minimum
            ' otherwise. DistributeExtraFrames then adds to these values.
            For Each resStage As TransytSignals.Model.GuiResultantStage In signalManip.ResultantStages
                If subtractEvenly Then
                    toAdd.Add(resStage, 1)
                Else
                    toAdd.Add(resStage, minimums.Item(resStage))
                End If
            Next
            ' Only equal-length multiple cycling splits the stages into blocks. Double, Triple and
            ' Quadruple give 2, 3 and 4 blocks, and any other setting keeps a single block.
            Dim isBaseStage As Boolean = DataSequence.EqualLengthMultipleCycling.Value
            Dim multipleCycleFactor As Integer = 1
            If isBaseStage Then
                If DataSequence.MultipleCycling.Value = CyclingMultiplicity.CyclingMultiplicityValue.[Double] Then multipleCycleFactor = 2
                If DataSequence.MultipleCycling.Value = CyclingMultiplicity.CyclingMultiplicityValue.Triple Then multipleCycleFactor = 3
                If DataSequence.MultipleCycling.Value = CyclingMultiplicity.CyclingMultiplicityValue.Quadruple Then multipleCycleFactor = 4
            End If

            DistributeExtraFrames(extraFrames, fixedStages, signalManip, toAdd, multipleCycleFactor:=multipleCycleFactor)

            ' Start 0 with a first stage of 10 frames followed by 5 frames of lost time: the first
            ' stage runs from 0 to 10 and the next starts at 15.
            Dim currentFrame As Integer = signalManip.FirstStageStart
            For Each stage As TransytSignals.Model.GuiResultantStage In signalManip.ResultantStages
                stage.StartTime = signalManip.WrapToCycle(currentFrame)
                currentFrame += toAdd.Item(stage)
                stage.EndTime = signalManip.WrapToCycle(currentFrame)
                If destributedEvenly Then
                    currentFrame += 1
                Else
                    currentFrame += DelayCalculator.GetLostTimeFromPrevious(signalManip, stage)
                End If
            Next

            If constraint IsNot Nothing Then
                'Rebase the change if there is a constraint
                If constraint.HasStartConstraint Then
                    ' Shifts every stage by the same amount so the locked stage starts on the lock
                    ' time. A stage starting at 12 with a lock at 5 moves everything back 7
                    ' frames.
                    Dim change As Integer = signalManip.WrapToCycle(constraint.StageWithConstraint.StartTime - constraint.StartConstraintTime)
                    For Each guiStage As TransytSignals.Model.GuiResultantStage In signalManip.ResultantStages
                        guiStage.EndTime = signalManip.WrapToCycle(guiStage.EndTime - change)
                        guiStage.StartTime = signalManip.WrapToCycle(guiStage.StartTime - change)
                    Next
                End If
                ' The end shift is applied after the start shift, so when both ends are locked the
                ' end lock decides any difference that remains.
                If constraint.HasEndConstraint Then
                    Dim change As Integer = signalManip.WrapToCycle(constraint.StageWithConstraint.EndTime - constraint.EndConstraintTime)
                    For Each guiStage As TransytSignals.Model.GuiResultantStage In signalManip.ResultantStages
                        guiStage.EndTime = signalManip.WrapToCycle(guiStage.EndTime - change)
                        guiStage.StartTime = signalManip.WrapToCycle(guiStage.StartTime - change)
                    Next
                End If
            End If
            signalManip.UpdatePhaseGreenPeriods()

        End Sub

        ''' <summary>
        ''' Adds one frame at a time to each stage that is not fixed, block by block, until the
        ''' block's share is used up. Six stages with 31 spare frames and a factor of 2 give blocks
        ''' of 3 stages, and each stage gets 5 frames.
        ''' </summary>
        Private Shared Sub DistributeExtraFrames(extraFrames As Integer, fixedStages As List(Of TransytSignals.Model.GuiResultantStage), ByVal signalManip As SignalControllerModel, toAdd As Dictionary(Of TransytSignals.Model.GuiResultantStage, Integer), multipleCycleFactor As Integer)
            Dim baseStages As IList(Of TransytSignals.Model.GuiResultantStage) = signalManip.ResultantStages

            ' Integer division drops any remainder, so 31 frames over a factor of 2 gives 15 per
            ' block. The share is reset from the same value at the end of each block.
            Dim extraModulusFrames As Integer = extraFrames \ multipleCycleFactor
            ' CInt rounds the floating division, so 7 stages over 2 blocks gives 4 stages per
            ' block.
            Dim stageCountValue As Integer = CInt(signalManip.ResultantStages.Count / multipleCycleFactor)
            For i As Integer = 1 To multipleCycleFactor
                Dim stageStartIndex As Integer = stageCountValue * (i - 1)

                'Distribute the remaining to the individual stages
                While extraModulusFrames > 0
                    Dim addedFrame As Boolean = False
                    For j As Integer = 1 + stageStartIndex To stageCountValue + stageStartIndex
                        If extraModulusFrames = 0 Then Exit For
                        ' Fixed stages keep the length set by their lock, so they never receive
                        ' spare frames.
                        If fixedStages.Contains(baseStages(j - 1)) Then Continue For
                        toAdd(baseStages(j - 1)) += 1
                        extraModulusFrames -= 1
                        addedFrame = True
                    Next
                    ' Stops when no stage in the block could take a frame, for example when every
                    ' stage in the block is fixed. Without this the While would never end.
                    If Not addedFrame Then Exit While
                End While
                extraModulusFrames = extraFrames \ multipleCycleFactor
            Next

        End Sub

        ''' <summary>
        ''' Throws away the existing green periods and gives each phase a single green of the
        ''' floored cycle share, back to back from frame 0 in dictionary order. With 60 frames and 4
        ''' phases the greens are 0 to 15, 15 to 30, 30 to 45 and 45 to 60.
        ''' </summary>
        Public Shared Sub EvenlySpreadGreenPeriods(signalManip As SignalControllerModel)

            Dim frames As Integer = CInt(Math.Floor(signalManip.Cycletime / signalManip.Phases.Count))

            Dim currentStartFrame As Integer = 0
            For Each phase As PlanPhase In signalManip.Phases.Values
                phase.GreenPeriods.Clear()
                phase.GreenPeriods.Add(New PhaseGreenPeriod(signalManip, phase.Id, currentStartFrame, currentStartFrame + frames))
                currentStartFrame += frames
            Next phase
            signalManip.RefreshBannedStageChanges()
        End Sub

        ''' <summary>
        ''' Rebuilds the sequence as stages "1" to numberOfStages. An existing library stage with
        ''' that id is reused unless it is a dummy; a missing or dummy one is replaced by a new
        ''' stage with an empty phase list.
        ''' </summary>
        Public Shared Sub SetStageCount(signalManip As SignalControllerModel, numberOfStages As Integer)
            signalManip.ResultantStages.Clear()
            For i As Integer = 1 To numberOfStages
                Dim resStage As PlanLibraryStage = Nothing
                If Not signalManip.LibraryStages.ContainsKey(CStr(i)) Then
                    resStage = New PlanLibraryStage(signalManip, CStr(i), 1, New List(Of String), False)
                    signalManip.LibraryStages.Add(resStage.Id, resStage)
                Else
                    If signalManip.LibraryStages.Item(CStr(i)).Dummy Then
                        signalManip.LibraryStages.Remove(CStr(i))
                        resStage = New PlanLibraryStage(signalManip, CStr(i), 1, New List(Of String), False)
                        signalManip.LibraryStages.Add(resStage.Id, resStage)
                    Else
                        resStage = signalManip.LibraryStages.Item(CStr(i))
                    End If
                End If
                signalManip.ResultantStages.Add(New TransytSignals.Model.GuiResultantStage(signalManip, resStage, i, True))
            Next
            ' Start times and green periods are refreshed and the stage minimums computed before
            ' ApplyStageTimings runs, because the layout reads each stage's StageMinimum.
            signalManip.UpdateStartTimes()
            signalManip.UpdatePhaseGreenPeriods()
            signalManip.ComputeStageMinimums()

            ' Lays the new stages out across the current cycle time, with their lengths bounded by
            ' the cycle.
            StageTimingTools.ApplyStageTimings(signalManip, True)


        End Sub
    End Class
End Namespace
