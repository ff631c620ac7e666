' Decides how one data-model field of a traffic stream is presented, by calling MarkIntermediate,
' MakeReadOnly, HideAndWarn and MarkNotAvailable on a FieldDisplayState and by setting its
' ShowValue and OverrideText. The choice depends on the stream's own settings, network-wide
' options and where the field sits in the data tree. ValidateTrafficStreamField is the entry
' point. It finds the field by comparing it with known members and by searching the field's
' ancestors, and it passes lane, flare and modelling fields to the helper functions. Rules run one
' after another on the same state without resetting it, so several can fire on one field and a
' later OverrideText assignment replaces an earlier one.
Imports DataEditorFields

Namespace App.TrafficStreamValidation
Friend Class StreamFieldValidator
    ''' <summary>
    ''' Receives the state from the caller and returns it after applying every matching rule. The
    ''' rules compare field with members of the trafficStream argument, so they only match when that
    ''' stream owns the field. There are three exits: lane fields return straight from
    ''' ApplyLaneRules, fields under a results flare return after the flare check, and all other
    ''' fields run to the end, where ApplyModellingRules and then ApplyTrafficModelNote run.
    ''' </summary>
    Public Shared Function ValidateTrafficStreamField(dataFileTransyt As Global.TRANSYT.DataFileNS.DataFileTransyt, trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream, field As Core.IXmlTextSerializable, state As FieldDisplayState) As FieldDisplayState

        ' Lane fields are handled entirely by ApplyLaneRules and return at once, so none of the
        ' stream-level rules below ever affect a field inside a lane.
        Dim setting As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane)(field.Parent)
        If Not setting Is Nothing Then
            Return ApplyLaneRules(dataFileTransyt, setting, field, state)
        End If

        ' When the length is calculated automatically the field is marked intermediate rather than
        ' hidden, so the value is still visible.
        If field.Equals(trafficStream.Length) AndAlso trafficStream.AutoLength.Value Then
            state.MarkIntermediate()
        End If

        If field.Equals(trafficStream.CellSaturationFlow) AndAlso trafficStream.AutoCalculateCellSaturationFlow.Value Then
            state.MarkIntermediate()
        End If

        ' Unlike the lane branch, the flare rules do not end the method. Their result is assigned
        ' back to state and the remaining checks still run on the same field.
        If TypeOf field.Parent Is TransytResults.IFlare Then
            state = ApplyFlareRules(dataFileTransyt, CType(field.Parent, TransytResults.IFlare), field, state)
        End If

        If TypeOf field.Parent Is TransytResults.FlowSummary Then
            Dim networkData As TransytResults.FlowSummary = CType(field.Parent, TransytResults.FlowSummary)
            ' Covers all eight flow columns (total, normal, tram and bus, each in PCU and
            ' vehicles). The Or operators evaluate every comparison, which only costs time here.
            If (field.Equals(networkData.TotalFlowPCU) Or field.Equals(networkData.TotalFlowVeh) Or field.Equals(networkData.NormalFlowPCU) Or field.Equals(networkData.NormalFlowVeh) Or field.Equals(networkData.TramFlowPCU) Or field.Equals(networkData.TramFlowVeh) Or field.Equals(networkData.BusFlowPCU) Or field.Equals(networkData.BusFlowVeh)) Then
                ' Starts true and is cleared by any matrix whose AutoCalculate is off. With no
                ' matrices the flag stays true and nothing is locked. With three matrices where
                ' one has AutoCalculate off, the flag ends false and the field becomes read-only.
                Dim allAutoCalculate As Boolean = True
                For Each matrix As TRANSYTDataModel.TRANSYTData.ODMatrix In dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs
                    If Not matrix.AutoCalculate.Value Then
                        allAutoCalculate = False
                    End If
                Next
                If Not allAutoCalculate Then
                    state.MakeReadOnly()
                End If
            End If
        End If
        ' Repeats the matrix lock for the detailed flow totals. This block also applies unit
        ' filtering, which the summary block above does not.
        If TypeOf field.Parent Is TransytResults.FlowTotalsDetail Then
            Dim networkData As TransytResults.FlowTotalsDetail = CType(field.Parent, TransytResults.FlowTotalsDetail)
            If (field.Equals(networkData.TotalFlowPCU) Or field.Equals(networkData.TotalFlowVeh) Or field.Equals(networkData.NormalFlowPCU) Or field.Equals(networkData.NormalFlowVeh) Or field.Equals(networkData.TramFlowPCU) Or field.Equals(networkData.TramFlowVeh) Or field.Equals(networkData.BusFlowPCU) Or field.Equals(networkData.BusFlowVeh)) Then
                Dim allAutoCalculate As Boolean = True
                For Each matrix As TRANSYTDataModel.TRANSYTData.ODMatrix In dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs
                    If Not matrix.AutoCalculate.Value Then
                        allAutoCalculate = False
                    End If
                Next
                If Not allAutoCalculate Then
                    state.MakeReadOnly()
                End If
            End If

            ' Keeps only the PCU column for the current result flow unit. For example, if FlowType
            ' is Vehicles, TotalFlowPCU gets HideAndWarn and TotalFlowVeh is left alone. Debug
            ' mode skips both unit filters, so both columns show.
            If (field.Equals(networkData.TotalFlowPCU) Or field.Equals(networkData.NormalFlowPCU) Or field.Equals(networkData.BusFlowPCU) Or field.Equals(networkData.TramFlowPCU)) AndAlso Not dataFileTransyt.UnitManager.TrafficResults.FlowType = TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits AndAlso Not App.Common.AppState.DebugMode Then
                state.HideAndWarn()
            End If

            ' This is the mirror of the PCU rule. Vehicle columns are hidden whenever the unit is
            ' anything other than Vehicles.
            If (field.Equals(networkData.TotalFlowVeh) Or field.Equals(networkData.NormalFlowVeh) Or field.Equals(networkData.BusFlowVeh) Or field.Equals(networkData.TramFlowVeh)) AndAlso Not dataFileTransyt.UnitManager.TrafficResults.FlowType = TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles AndAlso Not App.Common.AppState.DebugMode Then
                state.HideAndWarn()
            End If
        End If

        If field.Equals(trafficStream.CellSaturationFlow) AndAlso Not (trafficStream.Modelling.TrafficModelActive.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM) Then 'the CTM cell saturation flow is hidden when running in PDM. Although technically PDM uses it to derive the DoS, we do not want to confuse the users
            state.HideAndWarn()
        End If

        If field.Equals(trafficStream.AutoCalculateCellSaturationFlow) AndAlso Not (trafficStream.Modelling.TrafficModelActive.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM) Then 'the CTM cell saturation flow is hidden when running in PDM. Although technically PDM uses it to derive the DoS, we do not want to confuse the users
            state.HideAndWarn()
        End If

        If field.Equals(trafficStream.SaturationFlow) AndAlso Not trafficStream.SaturationFlowSource.Value = TransytResults.SaturationFlowSourceSetting.SaturationFlowSource.DirectlyEntered Then
            state.MarkIntermediate()
        End If

        ' On a signal-controlled stream the restricted-flow flag is marked intermediate instead of
        ' being editable as a free choice.
        If field.Equals(trafficStream.HasRestrictedFlow) AndAlso trafficStream.IsSignalControlled.Value Then
            state.MarkIntermediate()
        End If

        ' Saturation flow and its source only matter when the stream has restricted flow, so both
        ' fields are hidden otherwise.
        If (field.Equals(trafficStream.SaturationFlow) Or field.Equals(trafficStream.SaturationFlowSource)) AndAlso Not trafficStream.HasRestrictedFlow.Value Then
            state.HideAndWarn()
        End If
        ' The signal references only apply to signal-controlled streams. Phase2 is checked again
        ' below, so it is hidden if either the stream is unsignalled or the second phase is
        ' disabled.
        If (field.Equals(trafficStream.Signals.ControllerStream) Or field.Equals(trafficStream.Signals.Phase) Or field.Equals(trafficStream.Signals.Phase2Enabled) Or field.Equals(trafficStream.Signals.Phase2)) AndAlso Not trafficStream.IsSignalControlled.Value Then
            state.HideAndWarn()
        End If
        If field.Equals(trafficStream.Signals.Phase2) AndAlso Not trafficStream.Signals.Phase2Enabled.Value Then
            state.HideAndWarn()
        End If

        ' This block runs only for fields inside a source entry of the stream. Each field there is
        ' tied to the source's own type or to network and traffic-type settings.
        Dim sources As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource)(field.Parent)
        If Not sources Is Nothing Then
            ' Exactly one of SourceLink and SourceTrafficStream stays visible, and which one
            ' depends on SourceType. When the type is neither Link nor TrafficStream, both are
            ' hidden.
            If field.Equals(sources.SourceLink) Then
                If Not sources.SourceType.Value = TransytResults.SourceTypeNode.SourceKind.Link Then
                    state.HideAndWarn()
                End If
            End If
            If field.Equals(sources.SourceTrafficStream) Then
                If Not sources.SourceType.Value = TransytResults.SourceTypeNode.SourceKind.TrafficStream Then
                    state.HideAndWarn()
                End If
            End If
            If field.Equals(sources.SourceType) Then
                ' If the network has no links, the source type choice is hidden entirely.
                If dataFileTransyt.TransytData.Network.Links.Links.Count = 0 Then
                    state.HideAndWarn()
                End If
            End If
            ' The cruise time and cruise speed fields take turns. When the network is set to
            ' Speeds, the time field is intermediate. Under any other mode, the speed field is
            ' intermediate. Both fields are hidden when normal traffic is not permitted on the
            ' stream.
            If field.Equals(sources.NormalCruiseTime) Then
                If dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = TransytResults.CruiseModeSetting.CruiseMode.Speeds Then
                    state.MarkIntermediate()
                End If
                If Not trafficStream.TrafficType.NormalPermitted Then
                    state.HideAndWarn()
                End If
            End If
            If field.Equals(sources.NormalCruiseSpeed) Then
                If Not dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = TransytResults.CruiseModeSetting.CruiseMode.Speeds Then
                    state.MarkIntermediate()
                End If
                If Not trafficStream.TrafficType.NormalPermitted Then
                    state.HideAndWarn()
                End If
            End If
            If field.Equals(sources.BusFreeRunningSpeed) AndAlso Not trafficStream.TrafficType.BusPermitted Then
                state.HideAndWarn()
            End If
            If field.Equals(sources.TramFreeRunningSpeed) AndAlso Not trafficStream.TrafficType.TramPermitted Then
                state.HideAndWarn()
            End If
            If field.Equals(sources.TrafficTurnStyle) Then
                If sources.AutoTurningRadius.Value Then
                    state.MarkIntermediate()
                End If
            End If
            ' An automatic turning radius is marked intermediate. A straight turn style also makes
            ' it read-only, with the translated "Straight Movement" text shown in place of the
            ' value.
            If field.Equals(sources.TurningRadius) Then
                If sources.AutoTurningRadius.Value Then
                    state.MarkIntermediate()
                End If
                If sources.TrafficTurnStyle.Value = TransytResults.TrafficTurnStyleType.TurnStyle.Straight Then
                    state.MakeReadOnly()
                    state.OverrideText = Localisation.Translator.Translate("Straight Movement")
                End If
            End If

            ' IncludeInTxC depends on a global application setting rather than on the data file,
            ' so it can change without any edit to the stream.
            If field.Equals(sources.IncludeInTxC) AndAlso Not AppGlobals.GlobalSettings.settings.ShowTxValues Then
                state.HideAndWarn()
            End If

        End If

        ' Fields under a results flare get only the flare check and then return early. This skips
        ' the entry-source, vehicle-type, give-way, conflict, results, modelling and traffic-model
        ' rules. FlarePresent itself is excluded so that it can always be switched back on.
        Dim resultsFlare As TRANSYTDataModel.TRANSYTData.IResultsFlare = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.IResultsFlare)(field.Parent)
        If Not resultsFlare Is Nothing Then

            If (Not field.Equals(resultsFlare.FlarePresent) AndAlso Not resultsFlare.FlarePresent.Value) Then
                state.MarkNotAvailable()
            End If
            Return state

        Else
            ' Entry-source fields are hidden as soon as the stream has at least one explicit
            ' source. With two sources, every entry field gets HideAndWarn, whatever the per-field
            ' rules below add.
            Dim entrySources As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesEntry = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesEntry)(field.Parent)
            If Not entrySources Is Nothing Then
                If trafficStream.Sources.Sources.Count > 0 Then
                    state.HideAndWarn()
                End If
                ' Applies the same cruise time and speed alternation and traffic-type hiding as
                ' the per-source block above, but to the entry fields.
                If field.Equals(entrySources.NormalCruiseTime) Then
                    If dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = TransytResults.CruiseModeSetting.CruiseMode.Speeds Then
                        state.MarkIntermediate()
                    End If
                    If Not trafficStream.TrafficType.NormalPermitted Then
                        state.HideAndWarn()
                    End If
                End If
                If field.Equals(entrySources.NormalCruiseSpeed) Then
                    If Not dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = TransytResults.CruiseModeSetting.CruiseMode.Speeds Then
                        state.MarkIntermediate()
                    End If
                    If Not trafficStream.TrafficType.NormalPermitted Then
                        state.HideAndWarn()
                    End If
                End If
                If field.Equals(entrySources.BusFreeRunningSpeed) AndAlso Not trafficStream.TrafficType.BusPermitted Then
                    state.HideAndWarn()
                End If
                If field.Equals(entrySources.TramFreeRunningSpeed) AndAlso Not trafficStream.TrafficType.TramPermitted Then
                    state.HideAndWarn()
                End If

                If field.Equals(entrySources.IncludeInTxC) AndAlso Not AppGlobals.GlobalSettings.settings.ShowTxValues Then
                    state.HideAndWarn()
                End If

            End If

            If TypeOf field.Parent Is TransytResults.FlowSummary Then
                Dim networkData As TransytResults.FlowSummary = CType(field.Parent, TransytResults.FlowSummary)
                If (field.Equals(networkData.BusFlowPCU) Or field.Equals(networkData.BusFlowVeh)) AndAlso Not trafficStream.TrafficType.BusPermitted Then
                    state.HideAndWarn()
                End If
                If (field.Equals(networkData.TramFlowPCU) Or field.Equals(networkData.TramFlowVeh)) AndAlso Not trafficStream.TrafficType.TramPermitted Then
                    state.HideAndWarn()
                End If
                If (field.Equals(networkData.NormalFlowPCU) Or field.Equals(networkData.NormalFlowVeh)) AndAlso Not trafficStream.TrafficType.NormalPermitted Then
                    state.HideAndWarn()
                End If
            End If

            ' Any field nested anywhere under the Buses, Trams or Normal branch is hidden when
            ' that vehicle type is not permitted, not only fields compared directly.
            Dim buses As TRANSYTDataModel.TRANSYTData.Buses = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Buses)(field.Parent)
            If Not buses Is Nothing AndAlso Not trafficStream.TrafficType.BusPermitted Then
                state.HideAndWarn()
            End If

            Dim trams As TRANSYTDataModel.TRANSYTData.Trams = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Trams)(field.Parent)
            If Not trams Is Nothing AndAlso Not trafficStream.TrafficType.TramPermitted Then
                state.HideAndWarn()
            End If

            Dim normal As TRANSYTDataModel.TRANSYTData.Normal = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Normal)(field.Parent)
            If Not normal Is Nothing Then
                If Not trafficStream.TrafficType.NormalPermitted Then
                    state.HideAndWarn()
                End If

                'Dispersal/Travel Time Coeffs Relate to PDM only now
                If field.Equals(normal.Advanced.NormalDispersalCoefficient) Then
                    state.MarkIntermediate()
                    If dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.UseChileanPDM.IsTrue Then
                        state.HideAndWarn()
                    End If
                    If Not trafficStream.Normal.Advanced.NormalDispersalType.Value = TransytResults.DispersionTypeNode.DispersionKind.Custom Then
                        state.ShowValue = False
                    End If

                End If

                ' The travel time coefficient is marked intermediate and loses its displayed value
                ' only when the dispersal type is not Custom. Unlike the dispersal coefficient, it
                ' is editable when the type is Custom.
                If field.Equals(normal.Advanced.NormalTravelTimeCoefficient) AndAlso Not trafficStream.Normal.Advanced.NormalDispersalType.Value = TransytResults.DispersionTypeNode.DispersionKind.Custom Then
                    state.MarkIntermediate()
                    state.ShowValue = False
                End If
            End If

            ' Give-way data is hidden entirely on streams that are not give-way. Fields within it
            ' are further filtered by whether UseRR67 is on and by the visibility restriction
            ' settings.
            Dim gwData As TRANSYTDataModel.TRANSYTData.TrafficStreamGiveWayData = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.TrafficStreamGiveWayData)(field.Parent)
            If Not gwData Is Nothing Then
                If Not trafficStream.IsGiveWay.Value Then
                    state.HideAndWarn()
                End If
                ' These three fields only apply when UseRR67 is on. RadiusOfTurn is additionally
                ' marked intermediate when the connector's turning radius is used.
                If field.Equals(gwData.UseConnectorTurningRadius) Or field.Equals(gwData.RadiusOfTurn) Or field.Equals(gwData.NumberOfStorageSpaces) Then
                    If Not gwData.UseRR67.Value Then
                        state.HideAndWarn()
                    End If
                End If

                If field.Equals(gwData.RadiusOfTurn) AndAlso gwData.UseConnectorTurningRadius.Value Then
                    state.MarkIntermediate()
                End If

                If field.Equals(gwData.VisibilityRestrictedBy) AndAlso Not gwData.VisibilityRestricted.Value Then
                    state.HideAndWarn()
                End If

                ' The restricting link field needs both conditions: visibility must be restricted,
                ' and the restriction must be of kind Link. Either failing calls HideAndWarn, so
                ' both can fire on the same field.
                If field.Equals(gwData.VisibilityRestrictedByLink) Then
                    If Not gwData.VisibilityRestricted.Value Then
                        state.HideAndWarn()
                    End If
                    If Not gwData.VisibilityRestrictedBy.Value = TransytResults.VisibilityRestrictedByType.VisibilityRestriction.Link Then
                        state.HideAndWarn()
                    End If
                End If

                If field.Equals(gwData.VisibilityRestrictedByTrafficStream) Then
                    If Not gwData.VisibilityRestricted.Value Then
                        state.HideAndWarn()
                    End If
                    If Not gwData.VisibilityRestrictedBy.Value = TransytResults.VisibilityRestrictedByType.VisibilityRestriction.TrafficStream Then
                        state.HideAndWarn()
                    End If
                End If

                ' For movement data under give-way data, MaxFlowAtGiveWay is hidden when UseRR67
                ' is on. MaxCongestedCapacity is hidden either outside CTM or when UseRR67 is on,
                ' so it shows only in CTM with UseRR67 off.
                Dim busData As TransytResults.AllMovements = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TransytResults.AllMovements)(field.Parent)
                If Not busData Is Nothing Then
                    If field.Equals(busData.MaxFlowAtGiveWay) AndAlso gwData.UseRR67.Value Then
                        state.HideAndWarn()
                    End If

                    If field.Equals(busData.MaxCongestedCapacity) Then
                        If Not trafficStream.Modelling.TrafficModelActive.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM Then
                            state.HideAndWarn()
                        End If
                        If gwData.UseRR67.Value Then
                            state.HideAndWarn()
                        End If
                    End If

                End If

                Dim gwMovementData As TRANSYTDataModel.TRANSYTData.Movement = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Movement)(field.Parent)
                If Not gwMovementData Is Nothing Then
                    ' This check matches by schema name instead of by reference, so it applies to
                    ' any field named DestinationTrafficStream under a movement. That field is
                    ' hidden when the opposed traffic is AllTraffic.
                    If field.Schema.Name = "DestinationTrafficStream" Then
                        If (gwData.OpposedTraffic.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic) Then
                            state.HideAndWarn()
                        End If
                    End If
                    If field.Equals(gwMovementData.MaxFlowAtGiveWay) AndAlso gwData.UseRR67.Value Then
                        state.HideAndWarn()
                    End If

                    If field.Equals(gwMovementData.MaxCongestedCapacity) Then
                        If Not trafficStream.Modelling.TrafficModelActive.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM Then
                            state.HideAndWarn()
                        End If
                        If gwData.UseRR67.Value Then
                            state.HideAndWarn()
                        End If
                    End If
                End If

            End If

            ' Conflict fields follow ControllingType. ControllingLink is kept for both Link and
            ' LinkShare, ControllingTrafficStream only for TrafficStream, and the from/to pair
            ' only for TrafficStreamMovement.
            Dim gwControllerStream As TransytResults.IConflict = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TransytResults.IConflict)(field.Parent)
            If Not gwControllerStream Is Nothing Then

                If field.Equals(gwControllerStream.ControllingLink) Then
                    If Not (gwControllerStream.ControllingType.Value = TransytResults.ControllingTypeNode.ControllingKind.LinkShare) Then
                        If Not (gwControllerStream.ControllingType.Value = TransytResults.ControllingTypeNode.ControllingKind.Link) Then
                            state.HideAndWarn()
                        End If
                    End If
                End If

                If field.Equals(gwControllerStream.ControllingTrafficStream) AndAlso Not gwControllerStream.ControllingType.Value = TransytResults.ControllingTypeNode.ControllingKind.TrafficStream Then
                    state.HideAndWarn()
                End If

                If (field.Equals(gwControllerStream.ControllingFromTrafficStream) Or field.Equals(gwControllerStream.ControllingToTrafficStream)) AndAlso Not gwControllerStream.ControllingType.Value = TransytResults.ControllingTypeNode.ControllingKind.TrafficStreamMovement Then
                    state.HideAndWarn()
                End If

                ' SlopeCoefficient is hidden when UseRR67 is on, while ConflictShift and
                ' ConflictDuration are hidden when UseRR67 is false. So the two sets are never
                ' shown together.
                If field.Equals(gwControllerStream.SlopeCoefficient) AndAlso gwData.UseRR67.Value Then
                    state.HideAndWarn()
                End If

                If field.Equals(gwControllerStream.ConflictShift) AndAlso gwData.UseRR67.IsFalse Then
                    state.HideAndWarn()
                End If

                If field.Equals(gwControllerStream.ConflictDuration) AndAlso gwData.UseRR67.IsFalse Then
                    state.HideAndWarn()
                End If
            End If

            'reflect the traffic model back down
            Dim trafficModel As TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value
            Select Case trafficModel
                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM, TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN
                    state.MakeReadOnly()
                    state.OverrideText = String.Format(Localisation.Translator.Translate("[{0} MODE]"), trafficModel.ToString)
            End Select

            ' Rules for result fields. Queue maxima are marked not available on unsignalled
            ' streams. The four flow-during-phase fields and ControllerStreamPenalties are always
            ' hidden, whatever their values.
            Dim results As TRANSYTDataModel.TRANSYTData.TrafficStreamResults = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.TrafficStreamResults)(field.Parent)
            If Not results Is Nothing Then
                If (field.Equals(results.QueuesAndBlocking.MaxEndOfGreenQueue) Or field.Equals(results.QueuesAndBlocking.MaxEndOfRedQueue) Or field.Equals(results.Advanced.MaxEndOfGreenQueueEoTS) Or field.Equals(results.Advanced.MaxEndOfRedQueueEoTS)) AndAlso Not trafficStream.IsSignalControlled.Value Then
                    state.MarkNotAvailable()
                End If

                If (field.Equals(results.FlowsAndSignals.FlowDuringGreen) Or field.Equals(results.FlowsAndSignals.FlowDuringAfterGreen) Or field.Equals(results.FlowsAndSignals.FlowDuringGapAccepting) Or field.Equals(results.FlowsAndSignals.FlowDuringBeforeGreen)) Then
                    state.HideAndWarn()
                End If

                ' When AttTimesegment is 0, any result field whose schema has no time-aggregation
                ' type is marked not available. Fields with an aggregate type stay available.
                If results.AttTimesegment.Value = 0 AndAlso field.Schema.TotallingTimeAggregateType = Totalling.Totaliser.AggregateType.NotApplicable Then
                    state.MarkNotAvailable()
                End If

                If field.Equals(results.Advanced.ControllerStreamPenalties) Then
                    state.HideAndWarn()
                End If
            End If

            If field.Equals(trafficStream.FirstDetectorLocation) AndAlso Not AppGlobals.GlobalSettings.settings.ShowTxValues Then
                state.HideAndWarn()
            End If

            If field.Equals(trafficStream.TrafficTurningFlowOnRed) AndAlso Not trafficStream.EnableTrafficTurningOnRed.Value Then
                state.HideAndWarn()
            End If

            ' Bus and tram travel time coefficients are shown as intermediate without a value
            ' unless that vehicle type's dispersal type is Custom. This matches the normal-traffic
            ' rule above.
            If (field.Equals(trafficStream.Buses.Advanced.TravelTimeCoefficient1) Or field.Equals(trafficStream.Buses.Advanced.TravelTimeCoefficient2)) AndAlso Not trafficStream.Buses.Advanced.DispersalType.Value = TransytResults.DispersionTypeNode.DispersionKind.Custom Then
                state.MarkIntermediate()
                state.ShowValue = False
            End If
            If (field.Equals(trafficStream.Trams.Advanced.TravelTimeCoefficient1) Or field.Equals(trafficStream.Trams.Advanced.TravelTimeCoefficient2)) AndAlso Not trafficStream.Trams.Advanced.DispersalType.Value = TransytResults.DispersionTypeNode.DispersionKind.Custom Then
                state.MarkIntermediate()
                state.ShowValue = False
            End If

            ' When the network default acceleration is used, the stream's own acceleration is
            ' shown as intermediate without a value.
            If field.Equals(trafficStream.Buses.Advanced.Acceleration) AndAlso trafficStream.Buses.Advanced.UseNetworkDefaultAcceleration.Value Then
                state.MarkIntermediate()
                state.ShowValue = False
            End If
            If field.Equals(trafficStream.Trams.Advanced.Acceleration) AndAlso trafficStream.Trams.Advanced.UseNetworkDefaultAcceleration.Value Then
                state.MarkIntermediate()
                state.ShowValue = False
            End If


            ' The order matters. Modelling rules run first and the traffic model note runs last,
            ' so in VISSIM or AIMSUN mode the note's read-only state and OverrideText replace any
            ' OverrideText set by the modelling rules.
            state = ApplyModellingRules(dataFileTransyt, trafficStream.Modelling, field, state)
            state = ApplyTrafficModelNote(dataFileTransyt, field, state)

            Return state
        End If
    End Function

    ''' <summary>
    ''' Applies the rules for the stream's modelling branch. It compares field against members of
    ''' modelling, so it does nothing for fields outside that branch.
    ''' </summary>
    Private Shared Function ApplyModellingRules(ByVal dataFileTransyt As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal modelling As TRANSYTDataModel.TRANSYTData.TrafficStreamModelling, ByVal field As Core.IXmlTextSerializable, ByVal state As FieldDisplayState) As FieldDisplayState
        ' When the network forces CTM or PDM, the per-stream model choice shows the stream's
        ' active model in the text instead of its own value. In VISSIM or AIMSUN mode it shows the
        ' network model name instead.
        If field.Equals(modelling.TrafficModel) Then
            Select Case (dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value)
                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.ForceToCTM, TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.ForceToPDM
                    state.OverrideText = String.Format(Localisation.Translator.Translate("[Forced to {0}]"), modelling.TrafficModelActive.Value.ToString)
                    state.MarkIntermediate()
                    state.ShowValue = False
                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM, TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN
                    state.OverrideText = String.Format(Localisation.Translator.Translate("[{0}]"), dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value.ToString)
                    state.MarkIntermediate()
                    state.ShowValue = False
            End Select
        End If

        ' Queue limit and its penalty appear only when a queue limit is enabled. The three
        ' degree-of-saturation fields follow HasDegreeOfSaturationLimit in the same way.
        If (field.Equals(modelling.QueueLimit) Or field.Equals(modelling.ExcessQueuePenalty)) AndAlso Not modelling.HasQueueLimit.Value Then
            state.HideAndWarn()
        End If
        If (field.Equals(modelling.DegreeOfSaturationLimit) Or field.Equals(modelling.ExcessDegreeOfSaturationPenalty) Or field.Equals(modelling.LowDegreeOfSaturationPenalty)) AndAlso Not modelling.HasDegreeOfSaturationLimit.Value Then
            state.HideAndWarn()
        End If
        ' The network-level vehicle-in-service setting is turned into text. If that text starts
        ' with "ForceTo", the prefix is removed and the rest is shown as "[Forced to ...]", and
        ' the per-stream choice becomes read-only.
        If field.Equals(modelling.Advanced.TypeOfVehicleInService) Then
            Dim modeText As String = TransytResults.VehicleInServiceSetting.VehicleInServiceToText(dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfVehicleInService.Value)
            If modeText.StartsWith("ForceTo") Then
                state.OverrideText = String.Format(Localisation.Translator.Translate("[Forced to {0}]"), modeText.Replace("ForceTo", ""))
                state.MakeReadOnly()
                state.ShowValue = False
            End If
        End If
        ' Uses the same "ForceTo" prefix test as above, applied to the network's random parameter
        ' mode.
        If field.Equals(modelling.Advanced.TypeOfRandomParameter) Then
            Dim modeText As String = TransytResults.RandomModeSetting.FormatRandomMode(dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfRandomParameter.Value)
            If modeText.StartsWith("ForceTo") Then
                state.OverrideText = String.Format(Localisation.Translator.Translate("[Forced to {0}]"), modeText.Replace("ForceTo", ""))
                state.MakeReadOnly()
                state.ShowValue = False
            End If
        End If
        ' The numeric values are marked intermediate unless their matching type is Custom.
        If (field.Equals(modelling.Advanced.VehicleInService) AndAlso Not modelling.Advanced.TypeOfVehicleInService.Value = TransytResults.LinkVehicleInServiceSetting.VehicleInServiceType.Custom) Then
            state.MarkIntermediate()
        End If
        If (field.Equals(modelling.Advanced.RandomParameter) AndAlso Not modelling.Advanced.TypeOfRandomParameter.Value = TransytResults.RandomParameterSetting.RandomParameterType.Custom) Then
            state.MarkIntermediate()
        End If
        ' When the network's random delay mode is not Improved, all four vehicle-in-service and
        ' random-parameter fields are marked intermediate. This applies even after the Custom
        ' checks above have left them alone.
        If (field.Equals(modelling.Advanced.TypeOfVehicleInService) Or field.Equals(modelling.Advanced.TypeOfRandomParameter) Or field.Equals(modelling.Advanced.VehicleInService) Or field.Equals(modelling.Advanced.RandomParameter)) AndAlso Not dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.RandomDelayMode.Value = TransytResults.RandomDelayModeSetting.RandomDelayMode.Improved Then
            state.MarkIntermediate()
        End If

        ' With automatic cycle time, the controller stream used for the cycle time is hidden.
        If field.Equals(modelling.Advanced.CycleTimeControllerStream) AndAlso modelling.Advanced.AutoCycleTime.Value Then
            state.HideAndWarn()
        End If
        Return state

    End Function

    ''' <summary>
    ''' Makes any field read-only and labels it with the network model's text when the network runs
    ''' in VISSIM or AIMSUN mode. It is public and does not depend on the field, so it applies the
    ''' same way to every field passed in.
    ''' </summary>
    Public Shared Function ApplyTrafficModelNote(ByVal dataFileTransyt As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal field As Core.IXmlTextSerializable, ByVal state As FieldDisplayState) As FieldDisplayState
        Dim trafficModel As TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel
        If trafficModel.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM Or trafficModel.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN Then
            state.MakeReadOnly()
            state.OverrideText = String.Format(Localisation.Translator.Translate("[{0} MODE]"), TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.TrafficModelToText(trafficModel.Value))
        End If
        Return state
    End Function

    ''' <summary>
    ''' Lane fields get only these rules, because the caller returns their result directly. In
    ''' VISSIM or AIMSUN mode the lane field is locked and labelled, and no other lane rule runs.
    ''' </summary>
    Public Shared Function ApplyLaneRules(dataFileTransyt As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal lane As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane, ByVal field As Core.IXmlTextSerializable, state As FieldDisplayState) As FieldDisplayState

        Select Case dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value
            Case TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM, TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN
                state.MakeReadOnly()
                state.OverrideText = String.Format(Localisation.Translator.Translate("[{0} MODE]"), TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.TrafficModelToText(dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value))
                Return state
            Case Else

                ' lane.Parent.Parent is the owning stream. Not binds tighter than Or, so this
                ' branch is taken when restricted flow is off or the source is DirectlyEntered.
                ' For example, restricted flow on with a DirectlyEntered source still hides all
                ' ten lane fields.
                If Not lane.Parent.Parent.HasRestrictedFlow.Value Or lane.Parent.Parent.SaturationFlowSource.Value = TransytResults.SaturationFlowSourceSetting.SaturationFlowSource.DirectlyEntered Then  'if no lanes are used, then the RR67 fields are greyed out and we show that
                    If field.Equals(lane.UseRR67) OrElse field.Equals(lane.SurfaceCondition) OrElse field.Equals(lane.SiteQualityFactor) OrElse field.Equals(lane.Gradient) OrElse field.Equals(lane.Width) OrElse field.Equals(lane.UseConnectorTurningRadius) OrElse field.Equals(lane.ProportionThatTurn) OrElse field.Equals(lane.TurningRadius) OrElse field.Equals(lane.NearsideLane) OrElse field.Equals(lane.SaturationFlow) Then
                        state.HideAndWarn()
                    End If
                Else
                    ' Otherwise, UseRR67 decides the rest. With it off, the seven measurement
                    ' fields and UseConnectorTurningRadius are hidden. With it on, the lane
                    ' saturation flow is marked intermediate.
                    Dim useRR67 As Boolean = lane.UseRR67.Value
                    If (field.Equals(lane.SurfaceCondition) OrElse field.Equals(lane.SiteQualityFactor) OrElse field.Equals(lane.Gradient) OrElse field.Equals(lane.Width) OrElse field.Equals(lane.ProportionThatTurn) OrElse field.Equals(lane.TurningRadius) OrElse field.Equals(lane.NearsideLane)) AndAlso Not useRR67 Then
                        state.HideAndWarn()
                    End If
                    If field.Equals(lane.UseConnectorTurningRadius) AndAlso Not useRR67 Then
                        state.HideAndWarn()
                    End If
                    ' The turn proportion and turning radius are marked intermediate when the
                    ' connector's turning radius is used. This is checked regardless of UseRR67,
                    ' so a hidden field can also receive this mark.
                    If (field.Equals(lane.ProportionThatTurn) OrElse field.Equals(lane.TurningRadius)) AndAlso lane.UseConnectorTurningRadius.Value Then
                        state.MarkIntermediate()
                    End If
                    If field.Equals(lane.SaturationFlow) Then
                        If useRR67 Then
                            state.MarkIntermediate()
                        End If
                    End If
                End If

                Return state
        End Select
    End Function

    ''' <summary>
    ''' MaximumVehicles and PercentageOfTraffic appear only when UseQueProb is on. In that same case
    ''' EffectiveStorage is marked intermediate, so the two settings show opposite sets of fields.
    ''' </summary>
    Private Shared Function ApplyFlareRules(ByVal dataFileTransyt As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal flare As TransytResults.IFlare, ByVal field As Core.IXmlTextSerializable, ByVal state As FieldDisplayState) As FieldDisplayState
        If (field.Equals(flare.MaximumVehicles) OrElse field.Equals(flare.PercentageOfTraffic)) AndAlso Not flare.UseQueProb.Value Then
            state.HideAndWarn()
        End If
        If field.Equals(flare.EffectiveStorage) AndAlso flare.UseQueProb.Value Then
            state.MarkIntermediate()
        End If
        Return state
    End Function

End Class
End Namespace
