' Answers what a phase shows and which resultant stage applies at a display time within the cycle
' of a SignalControllerModel. Every time test goes through CircularRangeMath, so a period or stage
' can run past time zero. GetPhaseState gives the full signal aspect, including amber, blackout
' and red-with-amber. GetEffectivePhaseState reduces this to green or red using effective green
' times. FindStageAt and FindPreviousStageAt look up resultant stages: the first returns the stage
' running at the time, and the second returns the stage whose following interstage gap contains
' it.
Imports Framework.FrameworkData
Imports SignalModel
Imports App.SignalDefaults
Imports TransytSignals.Model
Imports App.FileLoading

Namespace App.SignalDefaults

Friend Class PhaseStateQueries


    ''' <summary>
    ''' The order of tests sets the result. Green wins, then the pedestrian blackout, then amber,
    ''' then red-with-amber for non-pedestrian phases, and otherwise Red. An unknown phase gives
    ''' Unknown.
    ''' </summary>
    Public Shared Function GetPhaseState(model As SignalControllerModel, phase As String, displayTime As Integer) As Status

        If Not model.Phases.ContainsKey(phase) Then
            Return Status.Unknown
        End If
        Dim phaseData As PlanPhase = model.Phases(phase)

        ' All green periods are tested before any other aspect, so a time inside a green period is
        ' Green even when it also falls in another period's amber window.
        For Each gp As PhaseGreenPeriod In phaseData.GreenPeriods
            If (CircularRangeMath.IsBetweenWrapping(displayTime, gp.StartTime, gp.EndTime)) Then
                Return Status.Green
            End If
        Next

        If phaseData.PhaseType = MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian AndAlso phaseData.BlackoutTime > 0 Then
            For Each gp As PhaseGreenPeriod In phaseData.GreenPeriods
                ' The blackout window starts at the green end and lasts BlackoutTime. For example,
                ' with green 10 to 40 and a blackout of 6, display time 43 lies in 40 to 46 and
                ' gives FlashingAmber.
                If (CircularRangeMath.IsBetweenWrapping(displayTime, gp.EndTime, gp.EndTime + phaseData.BlackoutTime)) Then
                    Return Status.FlashingAmber
                End If
            Next
        End If

        If phaseData.Amber > 0 AndAlso phaseData.PhaseType <> MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Then
            For Each gp As PhaseGreenPeriod In phaseData.GreenPeriods
                ' Amber is given only to non-pedestrian phases, in a window that starts at the
                ' green end and lasts Amber seconds.
                If (CircularRangeMath.IsBetweenWrapping(displayTime, gp.EndTime, gp.EndTime + phaseData.Amber)) Then
                    Return Status.Amber
                End If
            Next
        End If

        If phaseData.StartingRedWithAmber > 0 AndAlso phaseData.PhaseType <> MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Then
            For Each gp As PhaseGreenPeriod In phaseData.GreenPeriods
                ' The red-with-amber window ends at the green start. Its start is StartTime minus
                ' StartingRedWithAmber and is passed as is, without wrapping to the cycle.
                If (CircularRangeMath.IsBetweenWrapping(displayTime, gp.StartTime - phaseData.StartingRedWithAmber, gp.StartTime)) Then
                    Return Status.GoingFromRedToGreen
                End If
            Next
        End If

        Return Status.Red

    End Function

    ''' <summary>
    ''' Only the first green period's effective state is read. If that state is FullCycle or Zero,
    ''' the result is returned without looking at displayTime.
    ''' </summary>
    Public Shared Function GetEffectivePhaseState(model As SignalControllerModel, phase As String, displayTime As Integer) As Status
        If Not model.Phases.ContainsKey(phase) Then
            Return Status.Unknown
        End If
        Dim phaseData As PlanPhase = model.Phases(phase)

        ' The loop body ends with Exit For, so only the first green period is read. A phase with
        ' no green periods skips this test.
        For Each gp As PhaseGreenPeriod In phaseData.GreenPeriods
            Dim greenState As EffectiveGreenState = gp.GetEffectiveGreenState
            If (greenState = EffectiveGreenState.FullCycle) Then
                Return Status.Green
            ElseIf (greenState = EffectiveGreenState.Zero) Then
                Return Status.Red
            End If
            Exit For
        Next

        ' Uses the effective start and end times rather than the plain ones.
        For Each gp As PhaseGreenPeriod In phaseData.GreenPeriods
            If (CircularRangeMath.IsBetweenWrapping(displayTime, gp.StartTimeEffective, gp.EndTimeEffective)) Then
                Return Status.Green
            End If
        Next

        Return Status.Red
    End Function

    ''' <summary>
    ''' Returns the first resultant stage whose start-to-end range contains the time. It returns
    ''' Nothing when no stage does, for example in the gap between one stage's end and the next
    ''' stage's start.
    ''' </summary>
    Public Shared Function FindStageAt(model As SignalControllerModel, displayTime As Integer) As GuiResultantStage

        For Each s In model.ResultantStages
            If (CircularRangeMath.IsBetweenWrapping(displayTime, s.StartTime, s.EndTime)) Then
                Return s
            End If
        Next

        Return Nothing
    End Function

    Public Shared Function FindPreviousStageAt(model As SignalControllerModel, displayTime As Integer) As GuiResultantStage
        For Each s In model.ResultantStages
            ' Tests the range from this stage's end to the next stage's start with the
            ' right-closed variant of the wrapping test. FindNextStage is called again for each
            ' stage on every loop pass.
            If (CircularRangeMath.IsBetweenWrappingRightClosed(displayTime, s.EndTime, s.FindNextStage(model.ResultantStages).StartTime)) Then
                Return s
            End If
        Next

        Return Nothing
    End Function
End Class

End Namespace
