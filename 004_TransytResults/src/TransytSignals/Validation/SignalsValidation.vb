' Builds the list of validation issues for one controller stream model. GetValidationIssues first
' checks the stream as a whole: at least two base stages, and the multiple-cycling settings. It
' then appends, in a fixed order, the lists from the stage timing, green period, intergreen, stage
' sequence and locked-stage checks. Each check creates its own list and reads the model.
' CheckIntergreen sorts one green period against another phase's greens into the
' IntergreenCheckResult values. Issues carry a severity of Error, Warning or Violation, and the
' same rule can add one issue per offending stage, phase or phase pair.
Imports Localisation
Imports TransytSignals.Model
Imports TRANSYTDataModel
Imports TransytSignals.Manipulator
Imports SignalModel
Imports App.SignalDefaults
Imports App.FileLoading
Imports BendContracts
Imports Validation

Namespace TransytSignals.Validation
Public Class SignalsValidation


    ''' <summary>
    ''' Result of CheckIntergreen. None also covers phase pairs with no intergreen constraint.
    ''' </summary>
    Public Enum IntergreenCheckResult As Integer
        None = 0
        Overlap = 1
        Violated = 2
    End Enum


    Public Shared Function GetValidationIssues(ByVal model As SignalControllerModel) As List(Of ValidationIssue)

        Dim errorList As New List(Of ValidationIssue)
        Dim controller As String = model.XSignalController.UniqueID.Value

        ' Only base stages count, so stages that exist only because of extra cycles do not meet
        ' the minimum of two.
        If (From s As GuiResultantStage In model.ResultantStages Where s.IsBaseStage).Count < 2 Then
            errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0} has less than 2 stages."), controller), ValidationIssue.Severity.Error))
        End If

        ' Stays 0 for single cycling. It is read only when extraCycles is at least 1.
        Dim multipleCycleLength As Integer
        If model.XSequence IsNot Nothing Then
            If model.XSequence.EqualLengthMultipleCycling.Value Then
                ' For example, a 90s cycle run triple gives 90 Mod 3 = 0 and passes, while 100s
                ' gives 1 and adds an Error.
                If ((model.Cycletime Mod StreamSettingsConverter.GetMultipleCyclingCount(model.XSequence)) <> 0) Then
                    errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0} is {1} cycled but cycle time ({2}) is not divisible by {3}"), controller, StreamSettingsConverter.GetMultipleCyclingText(model.XSequence), model.Cycletime, StreamSettingsConverter.GetMultipleCyclingCount(model.XSequence)), ValidationIssue.Severity.Error))
                End If
            End If

            ' Uses a non-short-circuit And, so GetMultipleCyclingCount is called even when the
            ' manipulation mode is not On.
            If (model.SignalsManipulationMode = StreamSettingsConverter.ManipulationMode.On) And ((StreamSettingsConverter.GetMultipleCyclingCount(model.XSequence) <> 1)) Then
                errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0} is {1} cycled but multiple cycling is not allowed in Phase Mode - please switch to Stage Mode before running with multiple cycling."), controller, StreamSettingsConverter.GetMultipleCyclingText(model.XSequence)), ValidationIssue.Severity.Error))
            End If

            'for equal length multiple cycling, check if non-base stages are multiples of the base:
            If (model.XSequence.EqualLengthMultipleCycling.Value) Then
                Dim extraCycles As Integer = 0
                Select Case model.XSequence.MultipleCycling.Value
                    Case CyclingMultiplicity.CyclingMultiplicityValue.Single
                        extraCycles = 0
                    Case CyclingMultiplicity.CyclingMultiplicityValue.Double
                        extraCycles = 1
                        ' The / operator divides as Double and CInt rounds to nearest even. So 91
                        ' becomes 46, while 91 for triple gives 30. When the cycle is not
                        ' divisible, the Error at the divisibility check has already been added.
                        multipleCycleLength = CInt(model.Cycletime / 2)
                    Case CyclingMultiplicity.CyclingMultiplicityValue.Triple
                        extraCycles = 2
                        multipleCycleLength = CInt(model.Cycletime / 3)
                    Case CyclingMultiplicity.CyclingMultiplicityValue.Quadruple
                        extraCycles = 3
                        multipleCycleLength = CInt(model.Cycletime / 4)
                End Select
                If extraCycles >= 1 Then
                    Dim lengthMismatch As Boolean = False
                    ' Both lists are read as CSV strings and converted with CInt when used.
                    Dim stageEnds As List(Of String) = model.XSequence.StageEnds.ValueCsv
                    Dim multipleStageEnds As List(Of String) = model.XSequence.MultipleCyclingStageEnds.ValueCsv

                    For cycleIndex As Integer = 0 To extraCycles - 1
                        For stageIndex As Integer = 0 To (stageEnds.Count - 1)
                            ' The extra-cycle ends are stored flat, in blocks of stageEnds.Count
                            ' per extra cycle. With 3 base stages, extra cycle 1 stage 2 is at
                            ' index 2 + 1 * 3 = 5. The list must hold at least extraCycles times
                            ' stageEnds.Count entries.
                            Dim multipleEnd As Integer = CInt(multipleStageEnds.Item(stageIndex + (cycleIndex * stageEnds.Count)))
                            ' Each end in an extra cycle must lie exactly cycleIndex + 1 sub-cycles
                            ' after its base end, e.g. 45s for a 90s double-cycled plan.
                            If (CircularRangeMath.GetWrappedLength(CInt(stageEnds.Item(stageIndex)), multipleEnd, model.Cycletime) <> multipleCycleLength * (cycleIndex + 1)) Then
                                ' The loops continue after a mismatch, and only a single Warning
                                ' is added however many ends differ.
                                lengthMismatch = True
                            End If
                        Next
                    Next

                    If lengthMismatch Then
                        errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0} is equal length {1}-cycled but some of the non-base stages are different lengths to the base stages. (This may be corrected if you repair timings or carry out a run, or you may need to correct manually.)"), controller, StreamSettingsConverter.GetMultipleCyclingText(model.XSequence)), ValidationIssue.Severity.Warning))
                    End If
                End If
            End If

        End If


        'check base stage timings. resultant stage timings are kept track of internallay by the model
        errorList.AddRange(SignalsValidation.GetStageTimingIssues(model))
        ' Green period, intergreen, sequence and locked-stage issues follow the stage timing
        ' issues in this order.
        errorList.AddRange(SignalsValidation.GetGreenPeriodIssues(model))
        errorList.AddRange(SignalsValidation.GetIntergreenIssues(model))
        errorList.AddRange(SignalsValidation.GetStageSequenceIssues(model))

        ' GetLockedStageIssues compares stage times with the values from
        ' StageTimingTools.GetStageConstraint.
        errorList.AddRange(GetLockedStageIssues(model))


        Return errorList
    End Function

    Public Shared Function GetLockedStageIssues(model As SignalControllerModel) As List(Of ValidationIssue)


        Dim errorList0 As New List(Of ValidationIssue)
        ' Nothing here means the stream has no lock constraint, and an empty list is returned.
        Dim baseStageViolation As StageTimingTools.StageConstraint = StageTimingTools.GetStageConstraint(model)

        If baseStageViolation Is Nothing Then Return errorList0

        If baseStageViolation.HasStartConstraint Then
            ' Both the stage time and the constraint time go through WrapToCycle before they are
            ' compared.
            If (model.WrapToCycle(baseStageViolation.StageWithConstraint.StartTime) <> model.WrapToCycle(baseStageViolation.StartConstraintTime)) Then
                ' The message values come from the stream's Optimisation settings, not from the
                ' constraint object.
                errorList0.Add(New ValidationIssue(
                                    String.Format(Translator.Translate("Controller Stream {0}: Stage {1} is Locked to Controller Stream {2}: Stage {3} but the constraint is not satisfied."),
                                                                        model.SignalControllerId,
                                                                        model.XSignalController.Optimisation.LibraryStage1.Value,
                                                                        model.XSignalController.Optimisation.ControllerStream2.Value,
                                                                        model.XSignalController.Optimisation.LibraryStage2.Value),
                        ValidationIssue.Severity.Violation))
            End If
        End If

        If baseStageViolation.HasEndConstraint Then
            ' Uses the same message as the start check, so a stage that misses both constraints
            ' gives two identical Violations.
            If model.WrapToCycle(baseStageViolation.StageWithConstraint.EndTime) <> model.WrapToCycle(baseStageViolation.EndConstraintTime) Then
                errorList0.Add(New ValidationIssue(
                                    String.Format(Translator.Translate("Controller Stream {0}: Stage {1} is Locked to Controller Stream {2}: Stage {3} but the constraint is not satisfied."),
                                                                        model.SignalControllerId,
                                                                        model.XSignalController.Optimisation.LibraryStage1.Value,
                                                                        model.XSignalController.Optimisation.ControllerStream2.Value,
                                                                        model.XSignalController.Optimisation.LibraryStage2.Value),
                        ValidationIssue.Severity.Violation))
            End If
        End If

        Return errorList0
    End Function
#Region "GUI Validation and Band Generation"


    ''' <summary>
    ''' Returns Errors for banned stage changes used in the sequence, and for a sequence whose end
    ''' times pass time zero more than once.
    ''' </summary>
    Public Shared Function GetStageSequenceIssues(model As SignalControllerModel) As List(Of ValidationIssue)

        Dim errorList As New List(Of ValidationIssue)
        Dim controller As String = model.XSignalController.UniqueID.Value

        'validate banned stage changes conformance
        For Each s As GuiResultantStage In model.ResultantStages
            Dim ns As GuiResultantStage = s.FindNextStage(model.ResultantStages)

            ' BannedStageChanges is indexed by the library stage of each stage, then by the
            ' library stage of the stage after it.
            If model.BannedStageChanges(s.LibraryStage)(ns.LibraryStage) Then
                errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0}: Stage Change [{1} to {2}] is banned and so should NOT be used in the sequence."), controller, s.LibraryStageID, ns.LibraryStageID), ValidationIssue.Severity.Error))
            End If
        Next

        'driveSequence Validation
        Dim numZeroChanges As Integer = 0
        For Each s As GuiResultantStage In model.ResultantStages
            Dim ns As GuiResultantStage = s.FindNextStage(model.ResultantStages)
            ' Counts the places where end times drop. For the ends 0, 20, 30 only 30 to 0 drops,
            ' giving one. For 0, 30, 20 both 30 to 20 and 20 to 0 drop, giving two, which is an
            ' Error.
            If s.EndTime > ns.EndTime Then
                numZeroChanges += 1
            End If
        Next

        If numZeroChanges > 1 Then
            errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0}: Stage Sequence order is not sensible ensure Stage End Times only pass time 0 once. (i.e. Correct: 0,20,30 Incorrect: 0,30,20)"), controller), ValidationIssue.Severity.Error))
        End If

        Return errorList
    End Function

    ''' <summary>
    ''' Reports stage minimum and zero-length Violations, an Error when the total stage time exceeds
    ''' the cycle, and Violations for interstages that are too short.
    ''' </summary>
    Public Shared Function GetStageTimingIssues(model As SignalControllerModel) As List(Of ValidationIssue)

        Dim errorList As New List(Of ValidationIssue)
        Dim controller As String = model.XSignalController.UniqueID.Value


        For Each stage As GuiResultantStage In model.ResultantStages
            stage.FindPreviousStage(model.ResultantStages)
            ' The stage length is end minus start, passed through WrapToCycle before it is
            ' compared with StageMinimum.
            If (model.WrapToCycle(stage.EndTime - stage.StartTime) < stage.StageMinimum) Then
            errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0}: Stage {1} minimum green of {2}s violated."), controller, stage.LibraryStageID, stage.StageMinimum), ValidationIssue.Severity.Violation))
            End If

            Dim ns As GuiResultantStage = stage.FindNextStage(model.ResultantStages)
            ' Two consecutive stages with the same end time mean this stage is reported as having
            ' the same start and end.
            If (stage.EndTime = ns.EndTime) Then
                errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0}: Current Stage Sequence specifies Stage {1} as having the same start and end times."), controller, stage.LibraryStageID), ValidationIssue.Severity.Violation))
            End If
        Next

        ' TotalStageTime is computed twice, once for the test and once for the message.
        If (model.Cycletime - model.TotalStageTime() < 0) Then
            errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0}: Minimum required cycle time is {1}s which exceeds network cycle time of {2}s."), controller, model.TotalStageTime(), model.Cycletime), ValidationIssue.Severity.Error))
        End If

        For Each cs As GuiResultantStage In model.ResultantStages
            Dim ism As Integer = DelayCalculator.GetLostTimeToNext(model, cs)
            Dim ps As GuiResultantStage = cs.FindPreviousStage(model.ResultantStages)
            ' The required length comes from GetLostTimeToNext for this stage. It is compared with
            ' the wrapped gap between the previous stage's end and this stage's start.
            If (model.WrapToCycle(cs.StartTime - ps.EndTime) < ism) Then
                errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0}: Stage {1} starts too soon to allow for required interstage length of {2}s."), controller, cs.LibraryStageID, ism), ValidationIssue.Severity.Violation))
            End If
        Next


        Return errorList
    End Function

    ''' <summary>
    ''' For every phase, checks each green period against the phase minimum and maximum, and against
    ''' the phase's other green periods.
    ''' </summary>
    Public Shared Function GetGreenPeriodIssues(model As SignalControllerModel) As List(Of ValidationIssue)


        Dim errorList As New List(Of ValidationIssue)
        Dim controller As String = model.XSignalController.UniqueID.Value

        For Each p1 As PlanPhase In model.Phases.Values
            For Each gp As PhaseGreenPeriod In p1.GreenPeriods
                If gp.Length < p1.Minimum Then
                    errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0}: Phase {1} minimum green of {2}s violated"), controller, p1.Id, p1.Minimum), ValidationIssue.Severity.Violation))
                End If

                If gp.Length > p1.Maximum Then
                    errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0}: Phase {1} maximum green of {2}s violated"), controller, p1.Id, p1.Maximum), ValidationIssue.Severity.Violation))
                End If

                For Each green In p1.GreenPeriods
                    ' Each pair of green periods is visited in both orders, and a reference test
                    ' skips comparing a period with itself.
                    If gp IsNot green AndAlso (CircularRangeMath.RangesOverlap(gp.StartTime, gp.EndTime, green.StartTime, green.EndTime)) Then
                        errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0}: Phase {1}: Green periods overlap"), controller, p1.Id), ValidationIssue.Severity.Violation))
                    End If
                Next
            Next
        Next

        Return errorList
    End Function

    Public Shared Function GetIntergreenIssues(model As SignalControllerModel) As List(Of ValidationIssue)
        Dim errorList As New List(Of ValidationIssue)
        Dim controller As String = model.XSignalController.UniqueID.Value

        ' Every ordered pair of phases is checked, including a phase paired with itself. Each
        ' green period of p1 adds at most one issue per pair.
        For Each p1 As PlanPhase In model.Phases.Values
            For Each p2 As PlanPhase In model.Phases.Values

                For Each green In p1.GreenPeriods

                    Select Case CheckIntergreen(model, p1, p2, green)
                        Case IntergreenCheckResult.Overlap
                            errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0}: Phases {1} and {2} have an intergreen constraint but overlap."), controller, p1.Id, p2.Id), ValidationIssue.Severity.Violation))

                        Case IntergreenCheckResult.Violated
                            errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0}: Intergreen constraint between Phases {1} and {2} violated"), controller, p1.Id, p2.Id), ValidationIssue.Severity.Violation))

                        Case IntergreenCheckResult.None
                    End Select
                Next

            Next
        Next

        For Each p1 As PlanPhase In model.Phases.Values
            For Each p2 As PlanPhase In model.Phases.Values
                ' A value of 0 or more marks an intergreen constraint. Any library stage that
                ' holds both phases then gets an Error, once per ordered pair.
                If (model.Intergreens(p1)(p2) >= 0) Then

                    For Each s In model.LibraryStages.Values
                        If (s.PhaseIds.Contains(p1.Id) And s.PhaseIds.Contains(p2.Id)) Then
                            errorList.Add(New ValidationIssue(String.Format(Translator.Translate("Controller Stream {0}: Library Stage {1}: Intergreen constraint between Phases {2} and {3} will always be violated as Library Stage contains both Phases."), controller, s.Id, p1.Id, p2.Id), ValidationIssue.Severity.Error))
                        End If
                    Next

                End If

            Next
        Next


        Return errorList
    End Function

    ''' <summary>
    ''' Within Resultant stages
    ''' FYI Assumes p1 is Phase 1 in Defintion, p2 is Phase 2 in Definition.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Does not check for Intergreen Padding Violations</remarks>
    Public Shared Function CheckIntergreen(model As SignalControllerModel, p1 As PlanPhase, p2 As PlanPhase, gp1 As PhaseGreenPeriod) As IntergreenCheckResult
        ' A negative intergreen means no constraint, and None is returned straight away.
        Dim ig As Integer = model.Intergreens(p1)(p2)
        If ig >= 0 Then
            For Each gp2 As PhaseGreenPeriod In p2.GreenPeriods
                ' The first p2 green that overlaps or falls inside the window decides the result.
                ' Later p2 greens are not checked.
                If CircularRangeMath.RangesOverlap(gp1.StartTime, gp1.EndTime, gp2.StartTime, gp2.EndTime) Then
                    'Defintion Examples 5, 6, 7
                    Return IntergreenCheckResult.Overlap
                End If

                ' The window runs from the end of gp1 to that end plus the intergreen, wrapped.
                ' For example, gp1 ends at 30 with an intergreen of 5: a p2 green starting at 33
                ' lies in 30 to 35 and is Violated.
                If CircularRangeMath.RangesOverlap(gp1.EndTime, model.WrapToCycle(gp1.EndTime + ig), gp2.StartTime, gp2.EndTime) Then
                    'Defintion Examples 1, 2, 9, 10
                    Return IntergreenCheckResult.Violated
                End If
            Next


        End If

        Return IntergreenCheckResult.None

    End Function

#End Region

End Class
End Namespace
