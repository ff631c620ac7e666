' Checks that a signal-controlled link's references to a controller stream and its phases resolve,
' and reports each missing reference as an Error2 issue. Validate resolves the stream first and
' stops if that fails, because both phase lookups go through the stream. Phase 1, and phase 2 when
' enabled, then each go through the same two checks. CheckPhaseTypeAgainstSources compares the
' phase type with the link's traffic type and its source traffic types.
' CheckSignalControllingPhaseIsInStageSequence warns when no stage of the used sequence, or of any
' sequence, lists the phase. Every issue goes to the shared collector and points at link.Signals.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Localisation
Imports ValidationResults
Imports TransytResults

Namespace TRANSYT.FileValidation.Validators
	Public Class ValidatorSignalsControllingItemsExistLink

        ''' <summary>
        ''' Links that are not signal-controlled are not checked at all.
        ''' </summary>
        Public Shared Sub Validate(validator As ValidationIssueCollector, fileTransYT As DataFileTransyt, link As Link)
			If link.IsSignalControlled.Value Then
                Dim controllerStream As ControllerStream = fileTransYT.TransytData.Network.GetControllerStream(link.Signals.ControllerStream.Value)
                If controllerStream Is Nothing Then
                    ' The early exit is required: both phase lookups below index controllerStream,
                    ' which would fail on Nothing.
                    ValidatorSignalsControllingItemsExistLink.GuardForOptionsExistenceControllerStream(validator, fileTransYT, link)
                    Exit Sub
                End If
                ' A Nothing result from the stream's indexer is treated as a missing phase, and
                ' the type and sequence checks are skipped for it.
                Dim signalPhase = controllerStream(link.Signals.Phase.Value)
                If signalPhase Is Nothing Then
                    ValidatorSignalsControllingItemsExistLink.GuardForOptionsExistencePhase(validator, fileTransYT, link)
                Else
                    ValidatorSignalsControllingItemsExistLink.CheckPhaseTypeAgainstSources(validator, fileTransYT, link, signalPhase)
                    ValidatorSignalsControllingItemsExistLink.CheckSignalControllingPhaseIsInStageSequence(validator, fileTransYT, controllerStream, link, signalPhase.UniqueID.Value)
                End If
                ' Phase 2 is checked whatever happened to phase 1, so one link can report problems
                ' with both phases.
                If link.Signals.Phase2Enabled.Value Then
                    Dim signalPhase2 = controllerStream(link.Signals.Phase2.Value)
                    If signalPhase2 Is Nothing Then
                        ValidatorSignalsControllingItemsExistLink.GuardForOptionsExistencePhase2(validator, fileTransYT, link)
                    Else
                        ValidatorSignalsControllingItemsExistLink.CheckPhaseTypeAgainstSources(validator, fileTransYT, link, signalPhase2)
                        ValidatorSignalsControllingItemsExistLink.CheckSignalControllingPhaseIsInStageSequence(validator, fileTransYT, controllerStream, link, signalPhase2.UniqueID.Value)
                    End If
                End If
            End If
        End Sub

		''' <summary>
		''' An empty stream name and a name that does not resolve get different messages; both are
		''' errors on link.Signals.
		''' </summary>
		Private Shared Sub GuardForOptionsExistenceControllerStream(validator As ValidationIssueCollector, fileTransYT As DataFileTransyt, link As Link)
			If link.Signals.ControllerStream.Value = "" Then
				validator.AddIssue(fileTransYT, ViewMode.Error2, String.Format(Translator.Translate("Link Signals")), String.Format(Translator.Translate("Link {0} is declared as signalised but does not reference a Controller Stream"), link.UniqueID.Value, link.Signals.ControllerStream.Value), "", link.Signals)
			Else
				validator.AddIssue(fileTransYT, ViewMode.Error2, String.Format(Translator.Translate("Link Signals")), String.Format(Translator.Translate("Link {0}: Controller Stream {1} is missing."), link.UniqueID.Value, link.Signals.ControllerStream.Value), "", link.Signals)
			End If
		End Sub

		''' <summary>
		''' Same split as for the stream: an empty phase ID means none is referenced, otherwise the
		''' named phase was not found in the stream.
		''' </summary>
		Private Shared Sub GuardForOptionsExistencePhase(validator As ValidationIssueCollector, fileTransYT As DataFileTransyt, link As Link)
			If link.Signals.Phase.Value = "" Then
				validator.AddIssue(fileTransYT, ViewMode.Error2, String.Format(Translator.Translate("Link Signals")), String.Format(Translator.Translate("Link {0} is declared as signalised but does not reference a Signal Phase."), link.UniqueID.Value, link.Signals.ControllerStream.Value), "", link.Signals)
			Else
				validator.AddIssue(fileTransYT, ViewMode.Error2, String.Format(Translator.Translate("Link Signals")), String.Format(Translator.Translate("Link {0}: Controller Stream {1}, Signal Phase {2} is missing."), link.UniqueID.Value, link.Signals.ControllerStream.Value, link.Signals.Phase.Value), "", link.Signals)
			End If
		End Sub

		''' <summary>
		''' Runs only when Phase2Enabled is set, so an empty Phase2 here means phase 2 was switched
		''' on without choosing a phase.
		''' </summary>
		Private Shared Sub GuardForOptionsExistencePhase2(validator As ValidationIssueCollector, fileTransYT As DataFileTransyt, link As Link)
			If link.Signals.Phase2.Value = "" Then
				validator.AddIssue(fileTransYT, ViewMode.Error2, String.Format(Translator.Translate("Link Signals")), String.Format(Translator.Translate("Link {0} declares a Signal Phase 2 but does not reference an existing Signal Phase."), link.UniqueID.Value, link.Signals.ControllerStream.Value), "", link.Signals)
			Else
				validator.AddIssue(fileTransYT, ViewMode.Error2, String.Format(Translator.Translate("Link Signals")), String.Format(Translator.Translate("Link {0}: Controller Stream {1}, Signal Phase 2 {2} is missing."), link.UniqueID.Value, link.Signals.ControllerStream.Value, link.Signals.Phase2.Value), "", link.Signals)
			End If
		End Sub

		''' <summary>
		''' The pedestrian block warns on a mismatch in either direction. For example, a pedestrian
		''' link on a NotSpecified phase passes, a pedestrian link on a Bus phase warns, and a
		''' Pedestrian phase on a non-pedestrian link warns. The two inner conditions cannot both be
		''' true, so one call adds at most one pedestrian warning.
		''' </summary>
		Public Shared Sub CheckPhaseTypeAgainstSources(validator As ValidationIssueCollector, fileTransYT As DataFileTransyt, link As Link, signalPhase As SignalPhase)
			If signalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Or link.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Pedestrian Then
				If link.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Pedestrian And Not (signalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Or signalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.NotSpecified) Then
					validator.AddIssue(fileTransYT, ViewMode.SignalsWarning, String.Format(Translator.Translate("Link Signals")), String.Format(Translator.Translate("Link {0} and Phase {1} phase type both expected to be pedestrian."), link.UniqueID.Value, signalPhase.UniqueID.Value), "", link.Signals)
				End If
				If signalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian And Not link.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Pedestrian Then
					validator.AddIssue(fileTransYT, ViewMode.SignalsWarning, String.Format(Translator.Translate("Link Signals")), String.Format(Translator.Translate("Link {0} and Phase {1} phase type both expected to be pedestrian."), link.UniqueID.Value, signalPhase.UniqueID.Value), "", link.Signals)
				End If
			End If
			' This runs after the pedestrian block, so a pedestrian link on a Bus phase also gets
			' the bus warnings below.
			Select Case signalPhase.Type.Value
				Case Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Bus
					' When explicit sources exist, each non-bus source adds its own identical
					' warning. For example, three sources with two non-bus sources give two
					' warnings. When there are no explicit sources, only the entry's traffic type
					' is checked.
					If link.Sources.Sources.Count > 0 Then
						For Each source As LinkSourcesSource In link.Sources.Sources
							If Not source.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses Then
								validator.AddIssue(fileTransYT, ViewMode.SignalsWarning, String.Format(Translator.Translate("Link Signals")), String.Format(Translator.Translate("Link {0} and Phase {1} phase type both expected to be Bus."), link.UniqueID.Value, signalPhase.UniqueID.Value), "", link.Signals)
							End If
						Next
					Else
						If Not link.Sources.Entry.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses Then
							validator.AddIssue(fileTransYT, ViewMode.SignalsWarning, String.Format(Translator.Translate("Link Signals")), String.Format(Translator.Translate("Link {0} and Phase {1} phase type both expected to be Bus."), link.UniqueID.Value, signalPhase.UniqueID.Value), "", link.Signals)
						End If
					End If
				' Tram and LRT phases share one rule: every source, or the entry, must carry
				' Trams.
				Case Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Tram, Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.LRT
					If link.Sources.Sources.Count > 0 Then
						For Each source As LinkSourcesSource In link.Sources.Sources
							If Not source.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams Then
								validator.AddIssue(fileTransYT, ViewMode.SignalsWarning, String.Format(Translator.Translate("Link Signals")), String.Format(Translator.Translate("Link {0} and Phase {1} phase type both expected to be Tram."), link.UniqueID.Value, signalPhase.UniqueID.Value), "", link.Signals)
							End If
						Next
					Else
						If Not link.Sources.Entry.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams Then
							validator.AddIssue(fileTransYT, ViewMode.SignalsWarning, String.Format(Translator.Translate("Link Signals")), String.Format(Translator.Translate("Link {0} and Phase {1} phase type both expected to be Tram."), link.UniqueID.Value, signalPhase.UniqueID.Value), "", link.Signals)
						End If
					End If
				' The empty Cycle case raises nothing. Type values not listed in this Select, such
				' as Pedestrian and NotSpecified, also add no issue here.
				Case Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Cycle
				Case Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Dummy
					' Dummy phases always warn, whatever the link's sources are.
					validator.AddIssue(fileTransYT, ViewMode.SignalsWarning, String.Format(Translator.Translate("Link Signals")), String.Format(Translator.Translate("Link {0}  is controlled by dummy phase {1}."), link.UniqueID.Value, signalPhase.UniqueID.Value), "", link.Signals)
			End Select
		End Sub

        ''' <summary>
        ''' This check is reached only once the phase exists in controllerStream; phaseID is that
        ''' phase's UniqueID.
        ''' </summary>
        Private Shared Sub CheckSignalControllingPhaseIsInStageSequence(validator As ValidationIssueCollector, fileTransYT As DataFileTransyt, controllerStream As ControllerStream, link As Link, phaseID As String)
            ' Without a used sequence, both checks are skipped, including the check across all
            ' sequences.
            If controllerStream.UseSequenceObj Is Nothing Then
                Exit Sub
            End If
            ' Warning when no library stage of the sequence in use lists the phase in
            ' PhasesInStage.ValueCsv.
            If Not (From l As LibraryStage In controllerStream.UseSequenceObj.GetLibraryStages Where l.PhasesInStage.ValueCsv.Contains(phaseID) Select l).Count > 0 Then
                validator.AddIssue(fileTransYT, ViewMode.Warning, String.Format(Translator.Translate("Link Signals")),
                                           String.Format(Translator.Translate("Link {0} controlling phase {1} never runs in the current stage sequence."), link.UniqueID.Value, phaseID), "", link.Signals)
            End If
            ' This repeats the search across every stage sequence of the stream. A phase found in
            ' none of them triggers this SignalsWarning as well as the Warning above, so one phase
            ' can raise two issues.
            If Not (From seq In controllerStream.StageSequences.StageSequences
                    From libStage In seq.GetLibraryStages
                    Where libStage.PhasesInStage.ValueCsv.Contains(phaseID)
                    Select seq).Count > 0 Then

                ' The message names every sequence in the stream, not just the one in use. For
                ' example, sequences S1 and S2 give "S1,S2".
                Dim sequenceNames = (From s In controllerStream.StageSequences.StageSequences Select s.UniqueID.Value).ToList
                Dim sequenceNamesString = String.Join(",", sequenceNames)
                validator.AddIssue(fileTransYT, ViewMode.SignalsWarning, String.Format(Translator.Translate("Link Signals")),
                                           String.Format(Translator.Translate("Link {0} controlling phase {1} never runs in stage sequence {2}."), link.UniqueID.Value, phaseID, sequenceNamesString), "", link.Signals)
            End If
        End Sub
    End Class
End Namespace
