' Decorates report section headings for controller-stream content. LabelControllerStream runs a
' series of independent type checks on the item, and for each match it either appends a suffix to
' the existing heading or rebuilds the heading around the old text. The added details are the
' cycle time, the optimisation level, phase-delay details, stage IDs, and marker symbols for the
' stage sequence in use. Values come from the controller argument or from the item itself, and the
' modified section is returned.
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataFileNS
Imports Framework.FrameworkData
Imports Core
Imports DataEditorFields
Imports BendContracts
Imports AppGlobals

Namespace App.TransytDisplayRules
    Class ControllerStreamLabeller

        ''' <summary>
        ''' The checks are not exclusive, so an item matching several types receives each change in
        ''' the order written. Only the ControllerStream and Optimisation checks read the controller
        ''' argument.
        ''' </summary>
        Shared Function LabelControllerStream(ByVal dataFile As DataFile, ByVal controller As ControllerStream, ByVal item As IModelObject, ByVal section As ReportSection) As ReportSection
            If TypeOf item Is ControllerStream Then
                ' A cycle time is shown only when it is not taken from the network default. For
                ' example, a cycle time of 90 turns heading H into "H (90s)".
                If controller.CycleTimeSource.Value <> CycleTimeSetting.CycleTimeSource.NetworkDefault Then
                    section.Heading += String.Format(" ({0}s)", controller.CycleTime.Value)
                End If
            End If

            If TypeOf item Is Optimisation Then
                ' Optimisation levels outside these three cases leave the heading unchanged.
                Select Case controller.Optimisation.OptimisationLevel.Value
                    Case MetaEnumerationControllerOptimisationLevel.MetaEnumControllerOptimisationLevel.None
                        section.Heading += String.Format(Localisation.Translator.Translate(" (Off)"), controller.Optimisation.OptimisationLevel.Value)
                    Case MetaEnumerationControllerOptimisationLevel.MetaEnumControllerOptimisationLevel.OffsetsOnly
                        section.Heading += String.Format(Localisation.Translator.Translate(" (On Offsets Only)"), controller.Optimisation.OptimisationLevel.Value)
                    Case MetaEnumerationControllerOptimisationLevel.MetaEnumControllerOptimisationLevel.Full
                        section.Heading += String.Format(Localisation.Translator.Translate(" (On)"), controller.Optimisation.OptimisationLevel.Value)
                End Select
            End If

            If TypeOf item Is PhaseDelay Then
                Dim delay As PhaseDelay = CType(item, PhaseDelay)
                section.Heading = String.Format(Localisation.Translator.Translate("{0} - {1} - {2}->{3} - {4}"), section.Heading, delay.Phase.Value, delay.FromStage.Value, delay.ToStage.Value, LaneGainLoss.FormatLaneGainLoss(delay.Type.Value))
            End If

            If TypeOf item Is ResultantStage Then
                Dim resultant As ResultantStage = CType(item, ResultantStage)
                section.Heading = String.Format(Localisation.Translator.Translate("{0} ({1})"), section.Heading, resultant.LibraryStageID.Value)

                ' The stage sequence in use is found on the grandparent. When it exists and its
                ' first stage ID equals this stage's library ID, the add symbol marks the stage
                ' that starts the sequence. A missing sequence or an empty ID list leaves only the
                ' ID suffix.
                Dim sequence As StageSequence = resultant.Parent.Parent.UseSequenceObj
                If sequence IsNot Nothing Then
                    Dim stageIds As IList(Of String) = sequence.StageIDs.ValueCsv
                    If stageIds.Count > 0 Then
                        If stageIds(0) = resultant.LibraryStageID.Value Then
                            section.Heading += GlobalSettings.AddSymbol
                        End If
                    End If
                End If
            End If

            If TypeOf item Is LibraryStage Then
                Dim stage As LibraryStage = CType(item, LibraryStage)
                section.Heading = String.Format(Localisation.Translator.Translate("{0} ({1})"), section.Heading, stage.PhasesInStage.Value)

                ' Library stages follow the same rule but are compared using their own UniqueID,
                ' while the heading shows their phases.
                Dim sequence As StageSequence = stage.Parent.Parent.UseSequenceObj
                If sequence IsNot Nothing Then
                    Dim stageIds As IList(Of String) = sequence.StageIDs.ValueCsv
                    If stageIds.Count > 0 Then
                        If stageIds(0) = stage.UniqueID.Value Then
                            section.Heading += GlobalSettings.AddSymbol
                        End If
                    End If
                End If
            End If


            If TypeOf item Is StageSequence Then
                Dim sequence As StageSequence = CType(item, StageSequence)

                section.Heading = String.Format(Localisation.Translator.Translate("{0} ({1})"), section.Heading, sequence.StageIDs.Value)

                ' The multiply symbol marks the sequence whose UniqueID matches the grandparent's
                ' UseSequence setting.
                If sequence.Parent.Parent.UseSequence.Value = sequence.UniqueID.Value Then
                    section.Heading += GlobalSettings.MultiplySymbol
                End If
            End If

            Return section
        End Function

    End Class
End Namespace
