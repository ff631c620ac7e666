' Computes interstage times for a signal controller model from its intergreen table and its phase
' delays. CalculateInterstageTime splits a stage change into two groups of phases. Leaving phases
' are in the from-stage only, and entering phases are in the to-stage only. It asks
' CalculatePhaseTransitionTime for each entering phase and also weighs each leaving phase's losing
' delay on its own. Delays are found by a linear scan of model.Delays keyed on phase id,
' from-stage id and to-stage id. All members are shared and hold no state.
Imports SignalModel
Imports BendContracts
Imports TransytSignals.Model

Namespace App.SignalDefaults
    Class DelayCalculator
        ''' <summary>
        ''' Returns the first LosingDelay in model.Delays whose phase, from-stage and to-stage all
        ''' match, or Nothing when none does. The type test skips other delay kinds that have the
        ''' same key.
        ''' </summary>
        Public Shared Function FindClearanceDelay(model As SignalControllerModel, ByVal phaseId As String, ByVal fromStageId As String, ByVal toStageId As String) As LosingDelay
            Dim result As LosingDelay

            For Each delay As PhaseDelayBase In model.Delays
                If TypeOf delay Is LosingDelay AndAlso (delay.Phase = phaseId And delay.FromStage = fromStageId And delay.ToStage = toStageId) Then
                    result = CType(delay, LosingDelay)
                    Return result
                End If
            Next
            result = Nothing
            Return result
        End Function

        ''' <summary>
        ''' Same lookup as FindClearanceDelay but for GainingDelay entries. Nothing means the phase
        ''' has no gaining delay on this stage change.
        ''' </summary>
        Public Shared Function FindGainingDelay(model As SignalControllerModel, ByVal phaseId As String, ByVal fromStageId As String, ByVal toStageId As String) As GainingDelay
            Dim result As GainingDelay

            For Each delay As PhaseDelayBase In model.Delays
                If TypeOf delay Is GainingDelay AndAlso (delay.Phase = phaseId And delay.FromStage = fromStageId And delay.ToStage = toStageId) Then
                    result = CType(delay, GainingDelay)
                    Return result
                End If
            Next
            result = Nothing
            Return result
        End Function

        ''' <summary>
        ''' Interstage time from the given stage to the stage that FindNextStage picks in
        ''' model.ResultantStages, that is, the change that follows this stage.
        ''' </summary>
        Public Shared Function GetLostTimeFromPrevious(model As SignalControllerModel, ByVal stage As GuiResultantStage) As Integer
            Return CalculateInterstageTime(model, stage.LibraryStage, stage.FindNextStage(model.ResultantStages).LibraryStage)
        End Function

        ''' <summary>
        ''' Interstage time from the stage that FindPreviousStage picks to the given stage, that is,
        ''' the change that leads into this stage.
        ''' </summary>
        Public Shared Function GetLostTimeToNext(model As SignalControllerModel, ByVal stage As GuiResultantStage) As Integer
            Return CalculateInterstageTime(model, stage.FindPreviousStage(model.ResultantStages).LibraryStage, stage.LibraryStage)
        End Function

        ''' <summary>
        ''' The result is the largest of every entering phase's transition time, gaining delay
        ''' included, and every leaving phase's bare losing delay. A long clearance therefore still
        ''' counts when no phase enters. If no phase leaves or enters, both loops are empty and the
        ''' result is 0.
        ''' </summary>
        Public Shared Function CalculateInterstageTime(model As SignalControllerModel, ByVal fromStage As PlanLibraryStage, ByVal toStage As PlanLibraryStage) As Integer
            Dim enteringPhases As List(Of PlanPhase) = DelayCalculator.GetPhasesEntering(model, fromStage, toStage)
            Dim interstageTime As Integer = 0

            For Each enteringPhase As PlanPhase In enteringPhases
                Dim val As Integer = DelayCalculator.CalculatePhaseTransitionTime(model, fromStage, toStage, enteringPhase, True)
                interstageTime = Math.Max(interstageTime, val)
            Next

            Dim leavingPhases = DelayCalculator.GetPhasesLeaving(model, fromStage, toStage)

            For Each leavingPhase As PlanPhase In leavingPhases
                Dim clearance As LosingDelay = DelayCalculator.FindClearanceDelay(model, leavingPhase.Id, fromStage.Id, toStage.Id)
                If clearance IsNot Nothing Then
                    interstageTime = Math.Max(interstageTime, clearance.Length)
                End If
            Next

            Return interstageTime
        End Function

        ''' <summary>
        ''' Gives the time from the stage change until the given phase may start. Each leaving phase
        ''' with a non-negative intergreen to it contributes intergreen plus its losing delay, the
        ''' maximum is taken, and the gaining delay is then applied if asked. Example: leaving A has
        ''' intergreen 5 and losing delay 2 (7), and leaving B has intergreen 4 and none (4), so 7.
        ''' An absolute gaining delay of 9 then gives 9, and a relative one of 3 gives 10.
        ''' </summary>
        Public Shared Function CalculatePhaseTransitionTime(model As SignalControllerModel, ByVal fromStage As PlanLibraryStage, ByVal toStage As PlanLibraryStage, ByVal phase As PlanPhase, ByVal includeGainingDelay As Boolean) As Integer
            Dim leavingPhases As List(Of PlanPhase) = DelayCalculator.GetPhasesLeaving(model, fromStage, toStage)
            Dim transitionTime As Integer = 0

            For Each current As PlanPhase In leavingPhases
                Dim intergreen As Integer = model.Intergreens.Item(current).Item(phase)
                ' Negative intergreen values are skipped, so such a pair adds nothing to the
                ' transition time.
                If intergreen >= 0 Then
                    Dim leavingTime As Integer = intergreen

                    Dim clearance As LosingDelay = DelayCalculator.FindClearanceDelay(model, current.Id, fromStage.Id, toStage.Id)
                    If clearance IsNot Nothing Then
                        leavingTime += clearance.Length
                    End If

                    transitionTime = Math.Max(transitionTime, leavingTime)
                End If
            Next

            If includeGainingDelay Then
                Dim gaining As GainingDelay = DelayCalculator.FindGainingDelay(model, phase.Id, fromStage.Id, toStage.Id)
                If gaining IsNot Nothing Then
                    ' An absolute gaining delay acts as a floor on the start time, while a
                    ' relative one is added on top of the intergreen-based time.
                    If model.GainingDelayType = Flag.Absolute Then
                        transitionTime = Math.Max(transitionTime, gaining.LengthAbsolute)
                    Else
                        transitionTime += gaining.LengthRelative
                    End If
                End If
            End If
            Return transitionTime
        End Function

        ''' <summary>
        ''' Phases present in fromStage but not in toStage, in fromStage's order. Ids missing from
        ''' model.Phases are dropped without error.
        ''' </summary>
        Public Shared Function GetPhasesLeaving(ByVal model As SignalControllerModel, ByVal fromStage As PlanLibraryStage, ByVal toStage As PlanLibraryStage) As List(Of PlanPhase)
            Dim list As New List(Of PlanPhase)()

            For Each id As String In fromStage.PhaseIds
                If Not toStage.PhaseIds.Contains(id) AndAlso model.Phases.ContainsKey(id) Then
                    list.Add(model.Phases.Item(id))
                End If
            Next
            Return list
        End Function

        ''' <summary>
        ''' Mirror of GetPhasesLeaving: phases present in toStage but not in fromStage, in toStage's
        ''' order, again dropping ids unknown to the model.
        ''' </summary>
        Public Shared Function GetPhasesEntering(ByVal model As SignalControllerModel, ByVal fromStage As PlanLibraryStage, ByVal toStage As PlanLibraryStage) As List(Of PlanPhase)
            Dim list As New List(Of PlanPhase)()

            For Each id As String In toStage.PhaseIds
                If Not fromStage.PhaseIds.Contains(id) AndAlso model.Phases.ContainsKey(id) Then
                    list.Add(model.Phases.Item(id))
                End If
            Next
            Return list
        End Function
    End Class
End Namespace
