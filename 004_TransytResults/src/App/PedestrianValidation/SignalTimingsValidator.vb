' Checks that the signal timing references inside each controller stream can be looked up through
' that stream. For each stream it looks up each stage used by its stage sequences, the sequence it
' is set to use, each phase named by a library stage, and the phase and both stages of each phase
' delay. Each failed lookup adds an error tied to the object holding the reference.
Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace App.PedestrianValidation
Friend Class SignalTimingsValidator

    Public Shared Sub ValidateSignalTimings(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        For Each stream As ControllerStream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams
            Dim streamId As String = stream.UniqueID.Value
            For Each sequence As StageSequence In stream.StageSequences.StageSequences
                Dim sequenceId As String = sequence.UniqueID.Value
                ' Every sequence is checked, not only the one in use, so an unused sequence can
                ' still raise errors. A stage repeated within one sequence is reported once per
                ' occurrence.
                For Each stageId As String In sequence.StageIDs.ValueCsv
                    If stream.getLibraryStageObjByID(stageId) Is Nothing Then
                        issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Translator.Translate("Signal Timings"), New Object(-1) {}), String.Format(Translator.Translate("Stage Sequence {0}: Library Stage {1} is missing."), sequenceId, stageId), "Signal Timings", sequence)
                    End If
                Next
            Next

            ' This runs once per stream, after its sequences, and the error is attached to the
            ' stream itself rather than a sequence.
            If stream.getStageSequenceObjByID(stream.UseSequence.Value) Is Nothing Then
                issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Translator.Translate("Signal Timings"), New Object(-1) {}), String.Format(Translator.Translate("The specified stage sequence ({0}) is missing"), stream.UseSequence.Value), "Signal Timings", stream)
            End If

            ' Phase IDs are checked stage by stage, so a missing phase used by two stages is
            ' reported twice.
            For Each stage As LibraryStage In stream.StageLibrary.LibraryStages
                For Each phaseId As String In stage.PhasesInStage.ValueCsv
                    If stream.getPhaseObj(phaseId) Is Nothing Then
                        issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Translator.Translate("Signal Timings"), New Object(-1) {}), String.Format(Translator.Translate("Controller Stream {0}: The phase {1} specified in Library Stage {2} is missing"), streamId, phaseId, stage.UniqueID.Value), "Signal Timings", stage)
                    End If
                Next
            Next

            For Each delay As PhaseDelay In stream.Delays.Delays
                Dim phaseId As String = delay.Phase.Value
                Dim fromStageId As String = delay.FromStage.Value
                Dim toStageId As String = delay.ToStage.Value
                ' A blank phase on a delay is skipped. The From and To stages have no such blank
                ' test and are always looked up.
                If phaseId <> "" AndAlso stream.getPhaseObj(phaseId) Is Nothing Then
                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, Translator.Translate("Signal Timings"), String.Format(Translator.Translate("Controller Stream {0}: Delay {1}->{2}; Phase ""{3}"" is missing"), New Object() {streamId, fromStageId, toStageId, phaseId}), "Signal Timings", delay)
                End If
                ' Each message repeats the stage ID as its last argument, so both the delay label
                ' and the missing item show. A delay whose From and To stages are both missing
                ' gets two errors.
                If stream.getLibraryStageObjByID(fromStageId) Is Nothing Then
                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, Translator.Translate("Signal Timings"), String.Format(Translator.Translate("Controller Stream {0}: Delay {1}->{2}; 'From' Stage ""{3}"" is missing"), New Object() {streamId, fromStageId, toStageId, fromStageId}), "Signal Timings", delay)
                End If
                If stream.getLibraryStageObjByID(toStageId) Is Nothing Then
                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, Translator.Translate("Signal Timings"), String.Format(Translator.Translate("Controller Stream {0}: Delay {1}->{2}; 'To' Stage ""{3}"" is missing"), New Object() {streamId, fromStageId, toStageId, toStageId}), "Signal Timings", delay)
                End If
            Next
        Next
    End Sub

End Class
End Namespace
