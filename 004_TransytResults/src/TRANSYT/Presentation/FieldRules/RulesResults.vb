' Decides how one field on the results tab is displayed by adjusting and returning the display
' state passed in with it. ApplyResultRules first finds the nearest run-summary or LTS-results
' ancestor of the field. It takes the results groups (vehicle summary, flows and signals, queues
' and so on) from that ancestor. It then runs a chain of independent rules that can relabel,
' highlight, mark unavailable or hide the field, depending on the model-and-results options, the
' entry lane simulation setting, a global setting and whether the results sit under a collection
' or a traffic stream. Because the rules are not exclusive, one field can be affected by several
' of them in a single call.
Imports Core
Imports DataEditorFields
Imports DataTypes
Imports TransytResults
Imports Utilities
Imports AppGlobals
Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace TRANSYT.Presentation.FieldRules
''' <summary>
''' Holds only a shared function, so it is called without an instance, once per displayed field,
''' with the same CustomProperty object threaded through every rule.
''' </summary>
Public Class RulesResults



    'Rules that apply only to the RESULTS tab

    Public Shared Function ApplyResultRules(ByVal DataFileTransyt As DataFileTransyt, ByVal Binder As IXmlTextSerializable, ByVal CustomProperty As FieldDisplayState) As FieldDisplayState

        ' Both ancestor searches start at the field's parent rather than the field itself, so the
        ' field is identified by the results object that contains it; both lookups always run,
        ' even if the first succeeds.
        Dim CollectionResults = DataModelUtilities.UtilDataModel.FindAncestorByType(Of IRunSummary)(Binder.Parent)
        Dim LTSResults = DataModelUtilities.UtilDataModel.FindAncestorByType(Of ILTSResults)(Binder.Parent)

        ' A field with neither ancestor is not part of any results tree, so its display state is
        ' returned untouched and none of the later group lookups are attempted.
        If CollectionResults Is Nothing And LTSResults Is Nothing Then Return CustomProperty

        ' These group references start as Nothing and are filled from exactly one source below, so
        ' every rule compares the field against the groups of the same results object.
        Dim VehicleSummaryResults As IResultsVehicleSummary = Nothing
        Dim PedestrianSummaryResults As IResultsPedestrianSummary = Nothing
        Dim FlowsAndSignalsResults As IResultsFlowsAndSignals = Nothing
        Dim AdvancedResults As IResultsAdvanced = Nothing
        Dim StopsAndDelaysResults As IResultsStopsAndDelays = Nothing
        Dim QueuesAndBlockingResults As IResultsQueuesAndBlocking = Nothing
        Dim JourneyTimeResults As IResultsJourneyTimes = Nothing
        Dim FuelConsumptionResults As IResultsFuelConsumption = Nothing

        ' When a field has both a run-summary and an LTS-results ancestor, the run-summary groups
        ' win and the LTS groups are used only as the fallback.
        If CollectionResults IsNot Nothing Then
            VehicleSummaryResults = CollectionResults.VehicleSummary
            PedestrianSummaryResults = CollectionResults.PedestrianSummary
            FlowsAndSignalsResults = CollectionResults.FlowsAndSignals
            AdvancedResults = CollectionResults.Advanced
            StopsAndDelaysResults = CollectionResults.StopsAndDelays
            QueuesAndBlockingResults = CollectionResults.QueuesAndBlocking
            JourneyTimeResults = CollectionResults.JourneyTimes
            FuelConsumptionResults = CollectionResults.FuelConsumption
        Else
            VehicleSummaryResults = LTSResults.VehicleSummary
            PedestrianSummaryResults = LTSResults.PedestrianSummary
            FlowsAndSignalsResults = LTSResults.FlowsAndSignals
            AdvancedResults = LTSResults.Advanced
            StopsAndDelaysResults = LTSResults.StopsAndDelays
            QueuesAndBlockingResults = LTSResults.QueuesAndBlocking
            JourneyTimeResults = LTSResults.JourneyTimes
            FuelConsumptionResults = LTSResults.FuelConsumption
        End If

        ' The Or chain checks every capacity and saturation-flow field, while AndAlso makes the
        ' DoubleField cast run only after one of them has matched. For example, a calculated
        ' saturation flow of 999999 or more is shown as the translated word "Unrestricted", and
        ' 999998 is shown as a number.
        If (Binder.Equals(FlowsAndSignalsResults.CalculatedCapacity) Or Binder.Equals(FlowsAndSignalsResults.CalculatedSatFlow) Or
              Binder.Equals(FlowsAndSignalsResults.PracticalReserveCapacity) Or Binder.Equals(VehicleSummaryResults.CalculatedSatFlow) Or
              Binder.Equals(VehicleSummaryResults.PracticalReserveCapacity) Or Binder.Equals(PedestrianSummaryResults.CalculatedSatFlow)) AndAlso DirectCast(Binder, DoubleField).Value >= 999999 Then

            ' The numeric value is blanked and the cell is forced read-only, so only the
            ' replacement text is visible and the user cannot type into it.
            CustomProperty.OverrideText = Translator.Translate("Unrestricted")
            CustomProperty.Value = ""
            CustomProperty.MakeForcedReadOnly()

        End If

        'This block is to highlight results cells (LTS and collection) which are >= DOS threshold in the network options
        If Binder.Equals(FlowsAndSignalsResults.DegreeOfSaturation) Or Binder.Equals(VehicleSummaryResults.DegreeOfSaturation) Or
             Binder.Equals(PedestrianSummaryResults.DegreeOfSaturation) Then
            ' The nested If picks the value from whichever group matched and falls through to
            ' flows and signals when the field is neither the vehicle nor the pedestrian DOS.
            Dim CurrentDOS As Double = If(Binder.Equals(VehicleSummaryResults.DegreeOfSaturation), VehicleSummaryResults.DegreeOfSaturation.Value,
                If(Binder.Equals(PedestrianSummaryResults.DegreeOfSaturation), PedestrianSummaryResults.DegreeOfSaturation.Value, FlowsAndSignalsResults.DegreeOfSaturation.Value))
            ' The threshold is read from the network's advanced traffic options on every call, so
            ' a changed threshold takes effect the next time a cell is drawn.
            Dim DOSThreshold As Double = DataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.DOSThreshold.Value
            ' The comparison is inclusive. With a threshold of 0.90, a DOS of 0.90 or 0.92 turns
            ' the cell red and highlighted, while 0.89 is left as is.
            If CurrentDOS >= DOSThreshold Then
                CustomProperty.IsHighlighted = True
                CustomProperty.DisplayColor = Color.Red
            End If
        End If

        'Now hide results fields that are to be removed by a setting affecting model options and results:

        If DataFileTransyt.TransytData.Options.ModelAndResults.DisplayLevelOfServiceResults.Value = False Then
            ' Level-of-service is hidden in both places it appears, the vehicle summary and stops
            ' and delays, whenever the option is off.
            If Binder.Equals(VehicleSummaryResults.SignalledLoS) Or Binder.Equals(StopsAndDelaysResults.SignalledLoS) Then
                CustomProperty.HideAndWarn()
            End If
        End If

        ' The unweighted cost and performance-index fields are shown only when the
        ' unweighted-results option is on.
        If DataFileTransyt.TransytData.Options.ModelAndResults.DisplayUnweightedResults.Value = False Then
            If Binder.Equals(StopsAndDelaysResults.UnweightedCostOfDelay) Or
                Binder.Equals(StopsAndDelaysResults.UnweightedCostOfStops) Or
                Binder.Equals(AdvancedResults.UnweightedPerformanceIndex) Then

                CustomProperty.HideAndWarn()
            End If
        End If

        ' The separate uniform and random stops and delays are hidden when the split option is off
        ' or when entry lane simulation is in use, even if the option is on.
        If DataFileTransyt.TransytData.Options.ModelAndResults.DisplaySeparateUniformAndRandomResults.Value = False Or DataFileTransyt.UseEntryLaneSimulation() = True Then
            If Binder.Equals(StopsAndDelaysResults.UniformStops) Or
                Binder.Equals(StopsAndDelaysResults.RandomStops) Or
                Binder.Equals(StopsAndDelaysResults.UniformDelay) Or
                Binder.Equals(StopsAndDelaysResults.RandomPlusOversatDelay) Then

                CustomProperty.HideAndWarn()
            End If
        End If

        ' This condition is the exact complement of the one above, so totals are hidden precisely
        ' when the uniform and random split is shown, and each cell shows one form or the other
        ' but never both.
        If DataFileTransyt.TransytData.Options.ModelAndResults.DisplaySeparateUniformAndRandomResults.Value = True And DataFileTransyt.UseEntryLaneSimulation() = False Then

            If Binder.Equals(StopsAndDelaysResults.TotalStops) Or
                Binder.Equals(StopsAndDelaysResults.TotalDelay) Then

                CustomProperty.HideAndWarn()
            End If

        End If

        ' Starvation and blocking-back wasted time follow the same pattern: they need their option
        ' on and entry lane simulation off.
        If DataFileTransyt.TransytData.Options.ModelAndResults.DisplayBlockingAndStarvationResults.Value = False Or DataFileTransyt.UseEntryLaneSimulation() = True Then
            If Binder.Equals(QueuesAndBlockingResults.WastedTimeStarvation) Or
                Binder.Equals(QueuesAndBlockingResults.WastedTimeBlockingBack) Then

                CustomProperty.HideAndWarn()

            End If

        End If

        ' End-of-red and end-of-green queues depend only on their display option and not on entry
        ' lane simulation.
        If DataFileTransyt.TransytData.Options.ModelAndResults.DisplayEndOfRedAndGreenQueueResults.Value = False Then
            If Binder.Equals(QueuesAndBlockingResults.MaxEndOfGreenQueue) Or
                Binder.Equals(QueuesAndBlockingResults.MaxEndOfRedQueue) Then

                CustomProperty.HideAndWarn()

            End If
        End If

        ' Effective green is hidden when its option is off or entry lane simulation is in use.
        If DataFileTransyt.TransytData.Options.ModelAndResults.DisplayEffectiveGreensInResults.Value = False Or DataFileTransyt.UseEntryLaneSimulation() = True Then
            If Binder.Equals(FlowsAndSignalsResults.EffectiveGreen) Then
                CustomProperty.HideAndWarn()
            End If
        End If

        ' Both excess-queue fields share one option and are also hidden under entry lane
        ' simulation.
        If DataFileTransyt.TransytData.Options.ModelAndResults.DisplayExcessQueueResults.Value = False Or DataFileTransyt.UseEntryLaneSimulation() = True Then
            If Binder.Equals(QueuesAndBlockingResults.AverageLinkExcessQueue) Or
                Binder.Equals(QueuesAndBlockingResults.AverageLimitExcessQueue) Then
                CustomProperty.HideAndWarn()
            End If
        End If

        ' Route journey time is checked only when journey-time results are enabled; with the
        ' option off, none of the following journey rules run.
        If DataFileTransyt.TransytData.Options.ModelAndResults.DisplayJourneyTimeResults.Value = True Then
            ' TypeOf on Nothing is False, so results reached through the LTS path always hide
            ' route journey time, as do run summaries that are not collection results.
            If Not (TypeOf CollectionResults Is TRANSYTDataModel.TRANSYTData.CollectionResults) Then
                If Binder.Equals(JourneyTimeResults.RouteJourneyTime) Then
                    CustomProperty.HideAndWarn()
                End If
            End If

            ' For results held by a collection, route journey time survives only if that
            ' collection is a route.
            If CollectionResults IsNot Nothing AndAlso TypeOf CollectionResults.Parent Is TRANSYTDataModel.TRANSYTData.Collection Then 'Results object not found directly under parent...
                If Binder.Equals(JourneyTimeResults.RouteJourneyTime) Then
                    ' The collection search starts at the field's grandparent, above the group
                    ' that holds the field.
                    Dim Collection = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Collection)(Binder.Parent.Parent)
                    ' A collection flagged as not a route hides the route journey time.
                    If Collection.IsRoute.IsFalse Then CustomProperty.HideAndWarn()
                End If
            End If
        End If

        ' TxC can be both hidden by the global ShowTxValues setting and marked not available when
        ' its validity flag is false; the two checks are separate, so both may apply.
        If Binder.Equals(AdvancedResults.TxC) Then
            If GlobalSettings.settings.ShowTxValues = False Then
                CustomProperty.HideAndWarn()
            End If
            If AdvancedResults.TxCValid.Value = False Then CustomProperty.MarkNotAvailable()
        End If

        'COLLECTION ONLY TRAP: This rule is applied here to prevent changing a new result which has just been created for the collection equivalent and signal LTS

        'Resultant FOR options that should  be browsed only if pedestrians taken into account as resultant

        If CollectionResults IsNot Nothing AndAlso CollectionResults.Parent IsNot Nothing AndAlso TypeOf CollectionResults.Parent Is TRANSYTDataModel.TRANSYTData.Collection Then 'Results object not found directly under parent...

            ' Inside a collection's own results, mean modulus of error is always hidden.
            If Binder.Equals(FlowsAndSignalsResults.MeanModulusOfError) Then
                CustomProperty.HideAndWarn()
            End If

            ' The flow-by-signal-phase fields at collection level are kept only when the
            ' collection includes at least one walk-on-red pedestrian crossing.
            If Binder.Equals(FlowsAndSignalsResults.FlowOnRed) Or Binder.Equals(FlowsAndSignalsResults.FlowDuringGreen) _
                Or Binder.Equals(FlowsAndSignalsResults.FlowDuringAfterGreen) Or Binder.Equals(FlowsAndSignalsResults.FlowDuringGapAccepting) _
                Or Binder.Equals(FlowsAndSignalsResults.FlowDuringBeforeGreen) Then

                'This code add decides whether or not to show these results items based upon whether pedestrian crossings are part of the collection being browsed...
                Dim Collection = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Collection)(Binder.Parent.Parent)
                ' The query is deferred and collects the labels of every network crossing that
                ' allows walk on red; it is evaluated by ToList on the next line.
                Dim PedestrianCrossings = From crossing As PedestrianCrossing In DataFileTransyt.TransytData.Network.PedestrianCrossings.PedestrianCrossings
                            Where crossing.AllowWalkOnRed.IsTrue = True
                            Select crossing.PedestrianCrossingLabel.Value

                ' The labels are intersected with the collection's resultant crossing list. For
                ' example, walk-on-red crossings {A, B} against resultant {C} give 0 and hide the
                ' field, while resultant {B, C} gives 1 and keeps it; an empty resultant list
                ' always hides it.
                If PedestrianCrossings.ToList().Intersect(Collection.ResultantPedCrossings.ValueCsv).Count = 0 Then
                    CustomProperty.HideAndWarn()
                End If

                'End of additional code...
            End If
        End If

        'LTS with alterations only...
        If LTSResults IsNot Nothing AndAlso (TypeOf LTSResults IsNot TrafficStreamResults And TypeOf LTSResults.Parent Is TrafficStream) Then
            ' The combined option above excludes the special case where results are being created for 
            ' collection-based TS, simply because that is how some prior loops have processed - the solution may not 
            ' be particularly flexible, but makes for the least change to getLanes etc.

            ' Hide these fields on post-calculation LTS results browsing
            '   NB LTS OBJECT ONLY TRAP - these items should be hidden at Equivs level, but viewable at LTS level 
            '   (although generated at collection level)

            If ( _
                Binder.Equals(LTSResults.FlowsAndSignals.ActualGreen) Or _
                Binder.Equals(LTSResults.FlowsAndSignals.CalculatedCapacity) Or _
                Binder.Equals(LTSResults.FlowsAndSignals.CalculatedSatFlow) Or _
                Binder.Equals(LTSResults.FlowsAndSignals.DegreeOfSaturation) Or _
                Binder.Equals(LTSResults.FlowsAndSignals.DOSThresholdExceeded) Or _
                Binder.Equals(LTSResults.FlowsAndSignals.PracticalReserveCapacity) Or _
                Binder.Equals(LTSResults.FlowsAndSignals.FlowDuringAfterGreen) Or _
                Binder.Equals(LTSResults.FlowsAndSignals.FlowDuringBeforeGreen) Or _
                Binder.Equals(LTSResults.FlowsAndSignals.FlowDuringGapAccepting) Or _
                Binder.Equals(LTSResults.FlowsAndSignals.FlowDuringGreen) Or _
                Binder.Equals(LTSResults.QueuesAndBlocking.AverageLinkExcessQueue) Or _
                Binder.Equals(LTSResults.QueuesAndBlocking.AverageLimitExcessQueue) Or _
                Binder.Equals(LTSResults.QueuesAndBlocking.InitialQueue) Or _
                Binder.Equals(LTSResults.QueuesAndBlocking.MaxEndOfGreenQueue) Or _
                Binder.Equals(LTSResults.QueuesAndBlocking.MaxEndOfRedQueue) Or _
                Binder.Equals(LTSResults.QueuesAndBlocking.MaxQueueStorage) Or _
                Binder.Equals(LTSResults.QueuesAndBlocking.MeanMaxQueue) Or _
                Binder.Equals(LTSResults.QueuesAndBlocking.UtilisedStorage) Or _
                Binder.Equals(LTSResults.QueuesAndBlocking.WastedTimeBlockingBack) Or _
                Binder.Equals(LTSResults.QueuesAndBlocking.WastedTimeStarvation) Or _
                Binder.Equals(LTSResults.QueuesAndBlocking.WastedTimeTotal) Or _
                Binder.Equals(LTSResults.Advanced.MaxEndOfGreenQueueEoTS) Or _
                Binder.Equals(LTSResults.Advanced.PedGapAcceptingPenalty) Or _
                Binder.Equals(LTSResults.Advanced.MaxEndOfRedQueueEoTS) Or _
                Binder.Equals(LTSResults.Advanced.MeanMaxQueueEoTS) Or _
                Binder.Equals(LTSResults.Advanced.WarmedUp) Or _
                Binder.Equals(LTSResults.Advanced.WarmedUpError) Or _
                Binder.Equals(LTSResults.Advanced.DegreeOfSaturationPenalty) Or _
                Binder.Equals(LTSResults.Advanced.TxC) Or _
                Binder.Equals(LTSResults.Advanced.TxCValid) Or _
                Binder.Equals(LTSResults.FlowsAndSignals.MeanModulusOfError) Or _
                Binder.Equals(LTSResults.Flare.CalculatedCapacity) Or _
                Binder.Equals(LTSResults.Flare.DegreeOfSaturation) Or _
                Binder.Equals(LTSResults.Flare.MeanMaxQueue) Or _
                Binder.Equals(LTSResults.Flare.FlareComponents) Or _
                Binder.Equals(LTSResults.Flare.PracticalReserveCapacity) Or _
                Binder.Equals(LTSResults.Flare.FlarePresent) Or _
                Binder.Equals(LTSResults.VehicleSummary.DegreeOfSaturation) Or _
                Binder.Equals(LTSResults.VehicleSummary.PracticalReserveCapacity) Or _
                Binder.Equals(LTSResults.VehicleSummary.CalculatedSatFlow) Or _
                Binder.Equals(LTSResults.VehicleSummary.MeanMaxQueue) Or _
                  Binder.Equals(LTSResults.VehicleSummary.UtilisedStorage) Or _
                  Binder.Equals(LTSResults.VehicleSummary.ActualGreen) _
                ) Then
                ' This block applies only when the LTS results are not TrafficStreamResults and
                ' their parent is a TrafficStream. It reads the groups straight from LTSResults
                ' rather than from the locals above, so it still applies when a run-summary
                ' ancestor was also found.
                CustomProperty.HideAndWarn()
            End If
        End If

        'These results are hidden in UTC...
        If DataFileTransyt.UseEntryLaneSimulation() = True Then
            ' Under entry lane simulation the vehicle summary becomes an allow-list. Any field
            ' whose parent is that group is hidden unless it is one of the seven listed.
            If Binder.Parent.Equals(VehicleSummaryResults) Then
                If Not (Binder.Equals(VehicleSummaryResults.CalculatedFlowEnteringLTS) Or
                        Binder.Equals(VehicleSummaryResults.MeanDelayPerPCU) Or
                        Binder.Equals(VehicleSummaryResults.MeanMaxQueue) Or
                        Binder.Equals(VehicleSummaryResults.WeightedCostOfDelay) Or
                        Binder.Equals(VehicleSummaryResults.WeightedCostOfStops) Or
                        Binder.Equals(VehicleSummaryResults.UtilisedStorage) Or
                        Binder.Equals(VehicleSummaryResults.PerformanceIndex)) Then
                    CustomProperty.HideAndWarn()

                End If
            End If

            ' In flows and signals, only the flows entering and leaving the LTS remain visible
            ' under entry lane simulation.
            If Binder.Parent.Equals(FlowsAndSignalsResults) Then
                If Not (Binder.Equals(FlowsAndSignalsResults.CalculatedFlowEnteringLTS) Or
                    Binder.Equals(FlowsAndSignalsResults.CalculatedFlowOutOfLTS)) Then
                    CustomProperty.HideAndWarn()
                End If
            End If

            ' Cruise time and level of service are hidden outright under entry lane simulation,
            ' whatever the level-of-service option says.
            If Binder.Equals(StopsAndDelaysResults.MeanCruiseTimePerPCU) Or
                Binder.Equals(StopsAndDelaysResults.SignalledLoS) Then
                CustomProperty.HideAndWarn()
            End If

            ' Queues and blocking keep only mean max queue, utilised storage and max queue
            ' storage.
            If Binder.Parent.Equals(QueuesAndBlockingResults) Then
                If Not (Binder.Equals(QueuesAndBlockingResults.MeanMaxQueue) Or
                        Binder.Equals(QueuesAndBlockingResults.UtilisedStorage) Or
                        Binder.Equals(QueuesAndBlockingResults.MaxQueueStorage)) Then
                    CustomProperty.HideAndWarn()
                End If
            End If

            ' Unlike the groups above, the advanced group uses a block-list: only these five
            ' penalty and warm-up fields are hidden, and the rest stay visible.
            If Binder.Parent.Equals(AdvancedResults) Then
                If (Binder.Equals(AdvancedResults.DegreeOfSaturationPenalty) Or
                        Binder.Equals(AdvancedResults.PedGapAcceptingPenalty) Or
                        Binder.Equals(AdvancedResults.WarmedUp) Or
                        Binder.Equals(AdvancedResults.ControllerStreamPenalties) Or
                        Binder.Equals(AdvancedResults.CostOfPenalties)) Then
                    CustomProperty.HideAndWarn()
                End If
            End If

            'Exclude collection level results when in UTC networks...
            If CollectionResults IsNot Nothing Then
                ' The network-wide saturation and capacity summaries held on the run summary are
                ' removed when entry lane simulation is used.
                If Binder.Equals(CollectionResults.HighestDOS) Or
                        Binder.Equals(CollectionResults.LTSWithHighestDOS) Or
                        Binder.Equals(CollectionResults.NumberOfOversaturatedLTS) Or
                        Binder.Equals(CollectionResults.PercentageOfOversaturatedLTS) Or
                        Binder.Equals(CollectionResults.LTSWithWorstOverallPRC) Or
                        Binder.Equals(CollectionResults.LTSWithWorstUnsignalisedPRC) Or
                        Binder.Equals(CollectionResults.LTSWithWorstSignalisedPRC) Or
                        Binder.Equals(CollectionResults.NetworkWithinCapacity) Then
                    CustomProperty.HideAndWarn()
                End If
            End If
        End If

        'Final UTC Advanced options set
        If DataFileTransyt.UseEntryLaneSimulation() = False Then
            ' Convergence fields are hidden when entry lane simulation is off, so they appear only
            ' in the mode that the earlier block otherwise trims.
            If Binder.Parent.Equals(AdvancedResults) Then
                If Binder.Equals(AdvancedResults.Converged) Or
                    Binder.Equals(AdvancedResults.ConvergenceMeasure) Then
                    CustomProperty.HideAndWarn()
                End If
            End If
        End If

        ' The same CustomProperty instance that came in is returned, carrying every change made by
        ' the rules above.
        Return CustomProperty

    End Function


End Class
End Namespace
