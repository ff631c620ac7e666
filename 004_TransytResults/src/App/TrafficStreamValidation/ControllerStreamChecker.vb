' Works out editor display rules for fields that belong to a controller stream and to the nodes
' nested beneath it. These nested nodes are stage sequences, resultant stages, green periods,
' signal phases, phase delays, and intergreen and interstage elements. Each nested node is found
' by walking up from the item's parent, so one item can match several ancestor blocks.
' Stream-level rules always run first. An item under a signal phase is then handed to
' ApplySignalPhaseChanges and returned straight away. Because of that early return, the
' phase-delay, intergreen and interstage rules never see items under a signal phase. Rules build
' on one another through the shared displayState, which is returned at the end.
Namespace App.TrafficStreamValidation
    Friend Class ControllerStreamChecker

        Public Shared Function ApplyControllerStreamChanges(dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream, item As Core.IXmlTextSerializable, displayState As DataEditorFields.FieldDisplayState) As DataEditorFields.FieldDisplayState
            ' The cycle time field stays plain only when its source is Manual. Every other source
            ' marks it intermediate.
            If item.Equals(controllerStream.CycleTime) AndAlso controllerStream.CycleTimeSource.Value <> BendContracts.CycleTimeSetting.CycleTimeSource.Manual Then
                displayState.MarkIntermediate()
            End If
            If item.Equals(controllerStream.CycleTimeControllerStream) AndAlso controllerStream.CycleTimeSource.Value <> BendContracts.CycleTimeSetting.CycleTimeSource.ControllerStream Then
                displayState.HideAndWarn()
                ' Besides hiding the field, this clears the stored stream reference each time the
                ' field is evaluated under a different source. So switching back to
                ' ControllerStream starts with an empty value.
                controllerStream.CycleTimeControllerStream.Value = String.Empty
            End If
            If item.Equals(controllerStream.[Properties].ManufacturerNameCustom) AndAlso controllerStream.[Properties].ManufacturerName.Value <> BendContracts.ManufacturerNameSetting.ManufacturerName.Custom Then
                displayState.HideAndWarn()
            End If
            ' With controller offsets disabled, all four offset fields are hidden.
            ' OffsetRelativeTo may also be made read-only by the next rule, because the two rules
            ' are independent.
            If Not dataFile.TransytData.Options.ModelAndResults.EnableControllerOffsets.Value AndAlso (item.Equals(controllerStream.Offsets.OffsetRelativeTo) Or item.Equals(controllerStream.Offsets.OffsetValid) Or item.Equals(controllerStream.Offsets.OffsetPositive) Or item.Equals(controllerStream.Offsets.OffsetNegative)) Then
                displayState.HideAndWarn()
            End If
            If item.Equals(controllerStream.Offsets.OffsetRelativeTo) AndAlso dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OffsetsRelativeToMasterController.Value Then
                displayState.MakeReadOnly()
            End If
            ' Every stage-constraint field, LockType included, is hidden while
            ' EnableStageConstraint is off.
            If (item.Equals(controllerStream.Optimisation.LibraryStage1) Or item.Equals(controllerStream.Optimisation.ControllerStream2) Or item.Equals(controllerStream.Optimisation.LibraryStage2) Or item.Equals(controllerStream.Optimisation.LockedStartOffset) Or item.Equals(controllerStream.Optimisation.LockedEndOffset) Or item.Equals(controllerStream.Optimisation.CurrentStartOffset) Or item.Equals(controllerStream.Optimisation.CurrentEndOffset) Or item.Equals(controllerStream.Optimisation.LockType)) AndAlso Not controllerStream.Optimisation.EnableStageConstraint.Value Then
                displayState.HideAndWarn()
            End If
            ' Example: LockType EndTime hides the start offsets here, and StartTime hides the end
            ' offsets below. Any other lock type leaves both pairs as they are.
            If (item.Equals(controllerStream.Optimisation.LockedStartOffset) Or item.Equals(controllerStream.Optimisation.CurrentStartOffset)) AndAlso controllerStream.Optimisation.LockType.Value = BendContracts.LockType.LockTypeValue.EndTime Then
                displayState.HideAndWarn()
            End If
            If (item.Equals(controllerStream.Optimisation.LockedEndOffset) Or item.Equals(controllerStream.Optimisation.CurrentEndOffset)) AndAlso controllerStream.Optimisation.LockType.Value = BendContracts.LockType.LockTypeValue.StartTime Then
                displayState.HideAndWarn()
            End If
            Dim stageSequence As TRANSYTDataModel.TRANSYTData.StageSequence = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.StageSequence)(item.Parent)
            ' The multiple-cycling fields are hidden while the sequence cycles Single. Because
            ' FindAncestorByType searches upward, the stage sequence may sit any number of levels
            ' above the item.
            If stageSequence IsNot Nothing AndAlso (item.Equals(stageSequence.EqualLengthMultipleCycling) Or item.Equals(stageSequence.MultipleCyclingStageIDs) Or item.Equals(stageSequence.MultipleCyclingStageEnds)) AndAlso stageSequence.MultipleCycling.Value = BendContracts.CyclingMultiplicity.CyclingMultiplicityValue.Single Then
                displayState.HideAndWarn()
            End If
            Dim resultantStage As TRANSYTDataModel.TRANSYTData.ResultantStage = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.ResultantStage)(item.Parent)
            If resultantStage IsNot Nothing Then
                ' A locked current data set makes every item under a resultant stage read-only,
                ' not just the listed fields.
                If dataFile.AnalysisSetManager.CurrentDataSet.Locked.Value Then
                    displayState.MakeReadOnly()
                End If
                ' The TRANSYT-12-style timing fields are shown only when that display option is
                ' on.
                If Not dataFile.TransytData.Options.ModelAndResults.DisplayTRANSYT12StyleTimings.Value AndAlso (item.Equals(resultantStage.TRANSYTStageStart) Or item.Equals(resultantStage.TRANSYTPrecedingInterstage) Or item.Equals(resultantStage.TRANSYTStageMinimum)) Then
                    displayState.HideAndWarn()
                End If
                ' The SCATS split time depends on an application-wide setting rather than anything
                ' in the data file.
                If item.Equals(resultantStage.SCATSSplitTime) AndAlso Not AppGlobals.GlobalSettings.settings.SCATSSplitTime Then
                    displayState.HideAndWarn()
                End If
            End If
            Dim greenPeriod As TRANSYTDataModel.TRANSYTData.GreenPeriod = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.GreenPeriod)(item.Parent)
            If greenPeriod IsNot Nothing Then
                ' Same lock rule as for resultant stages, applied to the whole green-period
                ' subtree.
                If dataFile.AnalysisSetManager.CurrentDataSet.Locked.Value Then
                    displayState.MakeReadOnly()
                End If
                ' Green start and end times are marked intermediate whenever the stream's signals
                ' manipulation mode is anything other than On.
                If App.SignalDefaults.StreamSettingsConverter.GetSignalsManipulationMode(controllerStream) <> App.SignalDefaults.StreamSettingsConverter.ManipulationMode.On AndAlso (item.Equals(greenPeriod.StartTime) Or item.Equals(greenPeriod.EndTime)) Then
                    displayState.MarkIntermediate()
                End If
                If Not dataFile.TransytData.Options.ModelAndResults.DisplayTRANSYT12StyleTimings.Value AndAlso (item.Equals(greenPeriod.TRANSYTStartingStage) Or item.Equals(greenPeriod.TRANSYTEndingStage) Or item.Equals(greenPeriod.TRANSYTStartLag) Or item.Equals(greenPeriod.TRANSYTEndLag)) Then
                    displayState.HideAndWarn()
                End If
            End If
            Dim signalPhase As TRANSYTDataModel.TRANSYTData.SignalPhase = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.SignalPhase)(item.Parent)
            If signalPhase IsNot Nothing Then
                ' The early return skips the phase-delay, intergreen and interstage rules below
                ' for items under a signal phase.
                Return ApplySignalPhaseChanges(dataFile, signalPhase, item, displayState)
            End If
            Dim phaseDelay As TRANSYTDataModel.TRANSYTData.PhaseDelay = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.PhaseDelay)(item.Parent)
            If phaseDelay IsNot Nothing Then
                ' For a gaining delay, only the field that matches GainingDelayType stays
                ' unmarked. Example: with Relative, AbsoluteDelay is marked intermediate and
                ' RelativeDelay is left alone. A type that is neither Absolute nor Relative marks
                ' both.
                If phaseDelay.Type.Value = BendContracts.LaneGainLoss.LaneGainLossValue.Gaining Then
                    If item.Equals(phaseDelay.AbsoluteDelay) AndAlso controllerStream.[Properties].GainingDelayType.Value <> BendContracts.GainingDelaySetting.GainingDelayType.Absolute Then
                        displayState.MarkIntermediate()
                    End If
                    If item.Equals(phaseDelay.RelativeDelay) AndAlso controllerStream.[Properties].GainingDelayType.Value <> BendContracts.GainingDelaySetting.GainingDelayType.Relative Then
                        displayState.MarkIntermediate()
                    End If
                End If
                ' A losing delay hides its absolute delay, whatever GainingDelayType says.
                If phaseDelay.Type.Value = BendContracts.LaneGainLoss.LaneGainLossValue.Losing AndAlso item.Equals(phaseDelay.AbsoluteDelay) Then
                    displayState.HideAndWarn()
                End If
            End If
            Dim intergreenElement As TRANSYTDataModel.TRANSYTData.IGelement = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.IGelement)(item.Parent)
            If intergreenElement IsNot Nothing Then
                ' Value and ClearanceTime always have opposite editability: the debug flag makes
                ' ClearanceTime editable and Value read-only. Otherwise it is the reverse. Both
                ' fields are always forced visible.
                If item.Equals(intergreenElement.Value) Then
                    displayState.IsEditable = Not App.SignalDefaults.SignalDefaultSettings._debugEnabled
                    displayState.IsVisible = True
                End If
                If item.Equals(intergreenElement.ClearanceTime) Then
                    displayState.IsEditable = App.SignalDefaults.SignalDefaultSettings._debugEnabled
                    displayState.IsVisible = True
                End If
            End If
            Dim interstageElement As TransytResults.InterstageElement = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TransytResults.InterstageElement)(item.Parent)
            ' An interstage value and its banned flag are always forced visible, with no other
            ' changes.
            If interstageElement IsNot Nothing AndAlso (item.Equals(interstageElement.Value) Or item.Equals(interstageElement.Banned)) Then
                displayState.IsVisible = True
            End If
            Return displayState
        End Function

        ''' <summary>
        ''' Applies the signal-phase field rules and returns displayState without running any
        ''' further stream rules. Each listed field is matched and adjusted on its own.
        ''' </summary>
        Private Shared Function ApplySignalPhaseChanges(dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, signalPhase As TRANSYTDataModel.TRANSYTData.SignalPhase, item As Core.IXmlTextSerializable, displayState As DataEditorFields.FieldDisplayState) As DataEditorFields.FieldDisplayState
            If item.Equals(signalPhase.AmberTime) Then
                ' Amber time is hidden only when clearance-and-amber mode and the end-of-green
                ' amber display are both off. Either one being on keeps it shown.
                If Not dataFile.TransytData.Mode.UseClearanceAndAmberTimes.Value AndAlso Not dataFile.TransytData.Options.ModelAndResults.DisplayEndOfGreenAmber.Value Then
                    displayState.HideAndWarn()
                End If
                ' Pedestrian phases hide amber time no matter what the options say.
                If signalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Then
                    displayState.HideAndWarn()
                End If
            End If
            If item.Equals(signalPhase.StartingRedWithAmber) Then
                ' Starting red-with-amber is always read-only. It is also hidden unless its
                ' display option is on.
                displayState.MakeReadOnly()
                If Not dataFile.TransytData.Options.ModelAndResults.DisplayStartingAmberTime.Value Then
                    displayState.HideAndWarn()
                End If
            End If
            ' Blackout time is shown only for pedestrian phases. This is the reverse of the
            ' amber-time rule above.
            If item.Equals(signalPhase.BlackoutTime) AndAlso signalPhase.Type.Value <> Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Then
                displayState.HideAndWarn()
            End If
            If item.Equals(signalPhase.ControllerMinimumGreen) Then
                ' The controller minimum green follows the same pattern: always read-only, and
                ' hidden unless its display option is on.
                displayState.MakeReadOnly()
                If Not dataFile.TransytData.Options.ModelAndResults.DisplayControllerPhaseMinimums.Value Then
                    displayState.HideAndWarn()
                End If
            End If
            Return displayState
        End Function
    End Class
End Namespace
