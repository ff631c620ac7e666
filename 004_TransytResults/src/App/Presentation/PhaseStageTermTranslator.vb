' Extends the term translator with phase and stage renaming chosen by a global setting, applied
' after the base rewrite, plus a swap of left and right carriageway width labels.
Imports App.FileLoading
Imports TRANSYT.Utilities

Namespace App.Presentation
Friend Class PhaseStageTermTranslator
    Inherits TermTranslator

    Public Overrides Function Encode(text As String) As String
        text = MyBase.Encode(text)

        Select Case AppGlobals.GlobalSettings.PhaseStageNameMode
            Case App_Options_TRANSYT.EnumPhaseStageNames.PhaseToSignalGroupAndStageToPhase
                ' These are plain case-sensitive substring replacements. "Signal Phase" goes first
                ' so it does not become "Signal Signal Group", and "Stage" is renamed after
                ' "Phase" so the new "Phase" is not renamed again. For example, "Stage 2 Phase A"
                ' becomes "Phase 2 Signal Group A".
                text = text.Replace("Signal Phase", "Signal Group")
                text = text.Replace("Phase", "Signal Group")
                text = text.Replace("Stage", "Phase")
                text = text.Replace("Interstage", "Interphase")
            Case App_Options_TRANSYT.EnumPhaseStageNames.PhaseToSignalGroup
                text = text.Replace("Signal Phase", "Signal Group")
                text = text.Replace("Phase", "Signal Group")
            Case App_Options_TRANSYT.EnumPhaseStageNames.PhaseToPhaseAndStageToStage
                'nothing to do, already phase/stage default names
        End Select

        If AppGlobals.GlobalSettings.DrivingSideChoice = Animation.YesNoChoice.Yes Then
            ' Only an exact full-string match is swapped, and ElseIf stops a swapped label from
            ' swapping back.
            If text = "Left Carriageway Width" Then
                text = "Right Carriageway Width"
            ElseIf text = "Right Carriageway Width" Then
                text = "Left Carriageway Width"
            End If
        End If

        Return text

    End Function

End Class
End Namespace
