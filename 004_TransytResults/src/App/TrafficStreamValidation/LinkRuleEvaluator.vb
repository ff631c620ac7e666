' Decides how each data-editor field that belongs to a link is shown. It starts from a
' FieldDisplayState and adjusts it from the link's own settings, the data file's network options
' and a global ShowTxValues setting. EvaluateLinkRules is the entry point: it applies link-wide
' rules, then finds the field's nearest ancestor of several model types and hands off to the lane,
' give-way, signal, source or flare rule sets. Several of these hand-offs return at once, so a
' field under such an ancestor never reaches the later link-level and results rules. Rules matched
' by the same field apply one after another to the same state, and a later call can add to or
' change what an earlier one set.
Imports Core
Imports Utilities
Imports App.Serialization
Imports DataEditorFields
Imports AppGlobals
Imports DataTypes
Imports TransytResults
Imports Totalling

Namespace App.TrafficStreamValidation
''' <summary>
''' Has only Shared functions and no fields, so all input arrives as arguments. EvaluateLinkRules is
''' the only member visible outside the class, and the five Private helpers are reached only through
''' it.
''' </summary>
Friend Class LinkRuleEvaluator
    ''' <summary>
    ''' Callers must use the returned state. Each branch either returns a helper's result or falls
    ''' through to the final Return, and helpers hand back the state they adjusted rather than
    ''' relying on the caller's variable.
    ''' </summary>
    Public Shared Function EvaluateLinkRules(ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal link As TRANSYTDataModel.TRANSYTData.ILink, ByVal field As IXmlTextSerializable, ByVal state As FieldDisplayState) As FieldDisplayState
        ' For minor shared links, the field's schema node can carry a b:showForMinorLink
        ' attribute. If the attribute is absent, nothing changes. Only an explicit false value
        ' read by ReadBoolean hides the value and makes the field read-only.
        If link.IsMinorShared.Value Then
            Dim Attribute As System.Xml.XmlNode = field.Schema.SchemaNode.Attributes("b:showForMinorLink")
            If Attribute IsNot Nothing Then
                If Not XmlHelpers.UtilXmlIO.ReadBoolean(Attribute) Then
                    state.ShowValue = False
                    state.MakeReadOnly()
                End If
            End If
        End If
        'Link Output
        If field.Equals(link.IncludeInTxC) AndAlso Not GlobalSettings.settings.ShowTxValues Then
            state.HideAndWarn()
        End If

        'Link Demand Output
        Dim Demand As LinkFlow = DataModelUtilities.UtilDataModel.FindAncestorByType(Of LinkFlow)(field.Parent)
        If Demand IsNot Nothing Then
            If field.Equals(Demand.TotalFlow) Or field.Equals(Demand.PCUFactor) Then
                ' The time-segment attribute of the enclosing LinkFlow selects the segment label
                ' and, together with the profile type, decides below whether the field can be
                ' edited.
                Dim TS_Index As Integer = Demand.AttTimesegment.Value
                ' The formatted segment name is appended after a space. A field named "Total Flow"
                ' therefore gets the label for TS_Index added to the end of its display name.
                state.DisplayName &= " " & dataFile.TimeSegmentManager.FormatTimeSegment(TS_Index, False)
                state.IsVisible = True
                ' Flat and Gaussian profiles make only segment 0 editable and mark the other
                ' segments intermediate. Direct is the reverse: segment 0 is intermediate and, for
                ' example, segment 2 is editable.
                Select Case link.Flows.ProfileType.Value
                    Case ProfileTypeSetting.ProfileType.Flat, ProfileTypeSetting.ProfileType.Gaussian
                        If TS_Index = 0 Then
                            state.IsEditable = True
                        Else
                            state.MarkIntermediate()
                        End If
                    Case ProfileTypeSetting.ProfileType.Direct
                        If TS_Index = 0 Then
                            state.MarkIntermediate()
                        Else
                            state.IsEditable = True
                        End If
                    Case Else
                        ' Any profile type other than these three throws, and the exception goes
                        ' back to the caller. A new profile type needs a case here and in the
                        ' matching block for demand sources.
                        Throw New System.NotImplementedException("Unknown Profile Type")
                End Select
            End If
        End If

        'Link Demand Sources Output
        Dim DemandSource As FlowsElement = DataModelUtilities.UtilDataModel.FindAncestorByType(Of FlowsElement)(field.Parent)
        If DemandSource IsNot Nothing Then
            If field.Equals(DemandSource.TotalFlow) Or field.Equals(DemandSource.PCUFactor) Then
                Dim TS_Index As Integer = DemandSource.AttTimesegment.Value
                state.DisplayName &= " " & dataFile.TimeSegmentManager.FormatTimeSegment(TS_Index, False)
                state.IsVisible = True
                ' The profile type is read from the source's own parent element here, not from
                ' link.Flows as in the LinkFlow block.
                Select Case DemandSource.Parent.ProfileType.Value
                    Case ProfileTypeSetting.ProfileType.Flat, ProfileTypeSetting.ProfileType.Gaussian
                        If TS_Index = 0 Then
                            state.IsEditable = True
                        Else
                            state.MarkIntermediate()
                        End If
                    Case ProfileTypeSetting.ProfileType.Direct
                        If TS_Index = 0 Then
                            state.MarkIntermediate()
                        Else
                            state.IsEditable = True
                        End If
                    Case Else
                        Throw New System.NotImplementedException("Unknown Profile Type")
                End Select
            End If
        End If

        'Link Lane Output
        Dim Lane As ILinkTraffic = DataModelUtilities.UtilDataModel.FindAncestorByType(Of ILinkTraffic)(field.Parent)
        If Lane IsNot Nothing Then
            Return EvaluateLaneRules(dataFile, link, Lane, field, state)
        End If
        ' Fields under a conflict holder go to the give-way rules and return. Because this check
        ' runs after the lane check, a field under both kinds of ancestor gets only the lane
        ' rules.
        Dim MinorLane As IConflictHolder = DataModelUtilities.UtilDataModel.FindAncestorByType(Of IConflictHolder)(field.Parent)
        If MinorLane IsNot Nothing Then
            Return EvaluateGiveWayRules(link, MinorLane, field, state)
        End If
        ' Under flare results, every field except FlarePresent is marked not available when no
        ' flare is present. FlarePresent itself keeps its state so it can still be read.
        Dim LinkResults As TRANSYTDataModel.TRANSYTData.IResultsFlare = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.IResultsFlare)(field.Parent)
        If LinkResults IsNot Nothing Then
            If Not field.Equals(LinkResults.FlarePresent) Then
                If Not LinkResults.FlarePresent.Value Then
                    state.MarkNotAvailable()
                End If
            End If
            ' Returns even when nothing was changed, so results-flare fields never reach the
            ' link-level or LTS results rules below.
            Return state
        End If
        ' Fields under signal settings or link sources are routed to their own rule sets. Both
        ' checks return, so the link-level rules below apply only to fields outside all of the
        ' ancestors tested so far.
        Dim LinkStream As ISignalSettings = DataModelUtilities.UtilDataModel.FindAncestorByType(Of ISignalSettings)(field.Parent)
        If LinkStream IsNot Nothing Then
            Return EvaluateSignalRules(dataFile, link, LinkStream, field, state)
        End If
        Dim LinkSource As ILinkSources = DataModelUtilities.UtilDataModel.FindAncestorByType(Of ILinkSources)(field.Parent)
        If LinkSource IsNot Nothing Then
            Return EvaluateSourceRules(dataFile, link, LinkSource, field, state)
        End If

        ' Cell saturation flow is shown only when the link's active traffic model is CTM; any
        ' other active model sends it through HideAndWarn.
        If field.Equals(link.CellSaturationFlow) AndAlso link.Modelling.TrafficModelActive.Value <> TRANSYTDataModel.TRANSYTData.MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM Then
            state.HideAndWarn()
        End If
        ' Saturation flow is hidden when flow is not restricted. When flow is restricted and RR67
        ' is in use, the field is marked intermediate instead of being editable input.
        If field.Equals(link.SaturationFlow) Then
            If Not link.HasRestrictedFlow.Value Then
                state.HideAndWarn()
            ElseIf link.UseRR67.Value Then
                state.MarkIntermediate()
            End If
        End If

        ' For a minor shared link, the listed link-definition fields all go through HideAndWarn.
        ' This can add to what the saturation-flow rule above already did to the same field.
        If (field.Equals(link.HasRestrictedFlow) Or field.Equals(link.SaturationFlow) Or field.Equals(link.CellSaturationFlow) _
                                Or field.Equals(link.IsSignalControlled) Or field.Equals(link.TrafficNode) Or field.Equals(link.IsGiveWay) _
                                Or field.Equals(link.UseRR67) Or field.Equals(link.FirstDetectorLocation)) AndAlso link.IsMinorShared.Value Then
            state.HideAndWarn()
        End If

        ' MajorLink is the reverse case: it is hidden on every link that is not minor shared.
        If field.Equals(link.MajorLink) AndAlso Not link.IsMinorShared.Value Then
            state.HideAndWarn()
        End If

        If field.Equals(link.EnableTrafficTurningOnRed) AndAlso link.IsMinorShared.Value Then
            state.HideAndWarn()
        End If

        ' The turning-on-red flow depends only on EnableTrafficTurningOnRed. A minor shared link
        ' hides the enable flag but is not checked here.
        If field.Equals(link.TrafficTurningFlowOnRed) AndAlso Not link.EnableTrafficTurningOnRed.Value Then
            state.HideAndWarn()
        End If

        If field.Equals(link.FirstDetectorLocation) AndAlso Not GlobalSettings.settings.ShowTxValues Then
            state.HideAndWarn()
        End If

        ' The link's profile-type choice is hidden when the network has fewer than two time
        ' segments, so a count of 1 hides it.
        If field.Equals(link.Flows.ProfileType) AndAlso dataFile.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value < 2 Then
            state.HideAndWarn()
        End If

        ' Reached only for fields that are not under a lane, conflict holder, results flare,
        ' signal settings or sources ancestor. Several of the rules below can apply to the same
        ' field.
        Dim LTSResults As TRANSYTDataModel.TRANSYTData.ILTSResults = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.ILTSResults)(field.Parent)
        If LTSResults IsNot Nothing Then
            ' The end-of-green and end-of-red queue maxima, including the end-of-time-segment
            ' versions, are not available on links that are not signal controlled.
            If (field.Equals(LTSResults.QueuesAndBlocking.MaxEndOfGreenQueue) Or field.Equals(LTSResults.QueuesAndBlocking.MaxEndOfRedQueue) Or field.Equals(LTSResults.Advanced.MaxEndOfGreenQueueEoTS) Or field.Equals(LTSResults.Advanced.MaxEndOfRedQueueEoTS)) AndAlso Not link.IsSignalControlled.Value Then
                state.MarkNotAvailable()
            End If
            ' The four flow-by-signal-state results stay visible only for a pedestrian link that
            ' also allows walking on red. Any other combination hides them.
            If (field.Equals(LTSResults.FlowsAndSignals.FlowDuringGreen) Or field.Equals(LTSResults.FlowsAndSignals.FlowDuringAfterGreen) Or field.Equals(LTSResults.FlowsAndSignals.FlowDuringGapAccepting) Or field.Equals(LTSResults.FlowsAndSignals.FlowDuringBeforeGreen)) AndAlso (Not (link.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Pedestrian) Or Not link.AllowWalkOnRed.Value) Then
                state.HideAndWarn()
            End If
            ' This rule matches on the field's parent, so every field inside the FuelConsumption
            ' group is marked not available for pedestrian links.
            If field.Parent.Equals(LTSResults.FuelConsumption) AndAlso link.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Pedestrian Then
                state.MarkNotAvailable()
            End If
            ' For results at time segment 0, any field whose schema has no time aggregate type is
            ' marked not available. For example, a value with aggregate type NotApplicable has no
            ' segment-0 entry to show.
            If LTSResults.AttTimesegment.Value = 0 AndAlso field.Schema.TotallingTimeAggregateType = Totaliser.AggregateType.NotApplicable Then
                state.MarkNotAvailable()
            End If
            If field.Equals(LTSResults.Advanced.ControllerStreamPenalties) Then
                state.HideAndWarn()
            End If
            ' Capacity and saturation-flow results at or above 999999 are shown as the translated
            ' word "Unrestricted" with an empty value and forced read-only. A value of 1000000 is
            ' caught here, while 999998 is shown as a number.
            If (field.Equals(LTSResults.FlowsAndSignals.CalculatedCapacity) Or field.Equals(LTSResults.FlowsAndSignals.CalculatedSatFlow) Or field.Equals(LTSResults.FlowsAndSignals.PracticalReserveCapacity) Or field.Equals(LTSResults.VehicleSummary.CalculatedSatFlow) Or field.Equals(LTSResults.VehicleSummary.PracticalReserveCapacity) Or field.Equals(LTSResults.PedestrianSummary.CalculatedSatFlow)) AndAlso (DirectCast(field, DoubleField).Value >= 999999) Then
                state.OverrideText = Localisation.Translator.Translate("Unrestricted")
                state.Value = ""
                state.MakeForcedReadOnly()
            End If
        End If

        ' The flare check comes after the LTS results rules, so a field under both kinds of
        ' ancestor gets both sets. The return means the UseRR67 rule below is skipped for flare
        ' fields.
        Dim ControLink As IFlare = DataModelUtilities.UtilDataModel.FindAncestorByType(Of IFlare)(field.Parent)
        If ControLink IsNot Nothing Then
            Return EvaluateFlareRules(dataFile, ControLink, field, state)
        End If

        ' UseRR67 is hidden when flow is not restricted. On minor shared links it has already gone
        ' through HideAndWarn in the block above.
        If field.Equals(link.UseRR67) AndAlso Not link.HasRestrictedFlow.Value Then
            state.HideAndWarn()
        End If

        Return state
    End Function

    Private Shared Function EvaluateSourceRules(ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal link As TRANSYTDataModel.TRANSYTData.ILink, ByVal sources As ILinkSources, ByVal field As IXmlTextSerializable, ByVal state As FieldDisplayState) As FieldDisplayState
        ' The field's parent is tried as both a source and a source entry. Whichever cast succeeds
        ' selects the rule set. If the parent is neither, the state comes back unchanged.
        Dim LinkSourceSource As TRANSYTDataModel.TRANSYTData.LinkSourcesSource = TryCast(field.Parent, TRANSYTDataModel.TRANSYTData.LinkSourcesSource)
        Dim LinkSourceEntry As TRANSYTDataModel.TRANSYTData.LinkSourcesEntry = TryCast(field.Parent, TRANSYTDataModel.TRANSYTData.LinkSourcesEntry)
        If LinkSourceEntry IsNot Nothing Then
            ' The state is reassigned from each helper's result, so the adjusted state is carried
            ' forward and returned.
            state = EvaluateSourceEntryRules(dataFile, link, LinkSourceEntry, field, state)
        End If
        If LinkSourceSource IsNot Nothing Then
            state = EvaluateSourceItemRules(dataFile, link, LinkSourceSource, field, state)
        End If
        Return state
    End Function

    Private Shared Function EvaluateSourceItemRules(ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal link As TRANSYTDataModel.TRANSYTData.ILink, ByVal source As TRANSYTDataModel.TRANSYTData.LinkSourcesSource, ByVal field As IXmlTextSerializable, ByVal state As FieldDisplayState) As FieldDisplayState
        ' The per-source traffic type is shown only when the link's traffic type is BySource.
        If field.Equals(source.SourceTrafficType) AndAlso Not link.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.BySource Then
            state.HideAndWarn()
        End If

        ' Free-running speed and stationary time apply only to bus and tram sources. Cruise time
        ' and speed apply only to normal and pedestrian sources. Any other source type hides the
        ' pair.
        If (field.Equals(source.FreeRunningSpeed) Or field.Equals(source.StationaryTime)) AndAlso (Not (source.SourceTrafficType.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses) And Not (source.SourceTrafficType.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams)) Then
            state.HideAndWarn()
        End If
        If (field.Equals(source.CruiseTime) Or field.Equals(source.CruiseSpeed)) AndAlso (Not (source.SourceTrafficType.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal) And Not (source.SourceTrafficType.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Pedestrian)) Then
            state.HideAndWarn()
        End If
        ' The network's cruise mode picks which of time and speed is the input. When speeds are
        ' entered, cruise time is marked intermediate, and cruise speed is marked intermediate in
        ' times mode.
        If field.Equals(source.CruiseTime) AndAlso dataFile.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = CruiseModeSetting.CruiseMode.Speeds Then
            state.MarkIntermediate()
        End If
        If field.Equals(source.CruiseSpeed) AndAlso dataFile.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = CruiseModeSetting.CruiseMode.Times Then
            state.MarkIntermediate()
        End If

        ' Only the reference field that matches the source's SourceType stays visible. A Link
        ' source, for example, hides the uniform flow name and the traffic stream.
        If field.Equals(source.SourceUniformFlowName) AndAlso Not source.SourceType.Value = SourceTypeProperty.SourceTypeKind.Uniform Then
            state.HideAndWarn()
        End If
        If field.Equals(source.SourceLink) AndAlso Not source.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link Then
            state.HideAndWarn()
        End If
        If field.Equals(source.SourceTrafficStream) AndAlso Not source.SourceType.Value = SourceTypeProperty.SourceTypeKind.TrafficStream Then
            state.HideAndWarn()
        End If

        ' The source's profile type is hidden only when the network has exactly one time segment.
        If field.Equals(source.ProfileType) AndAlso dataFile.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = 1 Then
            state.HideAndWarn()
        End If

        Return state
    End Function

    Private Shared Function EvaluateSourceEntryRules(ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal link As TRANSYTDataModel.TRANSYTData.ILink, ByVal entry As TRANSYTDataModel.TRANSYTData.LinkSourcesEntry, ByVal field As IXmlTextSerializable, ByVal state As FieldDisplayState) As FieldDisplayState
        If field.Equals(entry.SourceTrafficType) AndAlso Not link.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.BySource Then
            state.HideAndWarn()
        End If

        ' When the link has any sources, every field of the entry goes through HideAndWarn, not
        ' only a chosen field. It then meets the type-specific rules below as well.
        If link.Sources.Source.Count > 0 Then
            state.HideAndWarn()
        End If

        ' Uses the same source-type and cruise-mode visibility rules as EvaluateSourceItemRules,
        ' applied to the entry's own fields and traffic type.
        If (field.Equals(entry.FreeRunningSpeed) Or field.Equals(entry.StationaryTime)) AndAlso (Not (entry.SourceTrafficType.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses) And Not (entry.SourceTrafficType.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams)) Then
            state.HideAndWarn()
        End If
        If (field.Equals(entry.CruiseTime) Or field.Equals(entry.CruiseSpeed)) AndAlso (Not (entry.SourceTrafficType.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal) And Not (entry.SourceTrafficType.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Pedestrian)) Then
            state.HideAndWarn()
        End If
        If field.Equals(entry.CruiseTime) AndAlso dataFile.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = CruiseModeSetting.CruiseMode.Speeds Then
            state.MarkIntermediate()
        End If
        If field.Equals(entry.CruiseSpeed) AndAlso dataFile.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = CruiseModeSetting.CruiseMode.Times Then
            state.MarkIntermediate()
        End If

        Return state
    End Function

    Private Shared Function EvaluateSignalRules(ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal link As TRANSYTDataModel.TRANSYTData.ILink, ByVal signals As ISignalSettings, ByVal field As IXmlTextSerializable, ByVal state As FieldDisplayState) As FieldDisplayState
        ' The controller stream and phase fields are read-only with their value hidden on minor
        ' shared links. They go through HideAndWarn when the link is not signal controlled. Both
        ' rules can apply to the same field.
        If field.Equals(link.Signals.ControllerStream) Or field.Equals(link.Signals.Phase) Or field.Equals(link.Signals.Phase2Enabled) Or field.Equals(link.Signals.Phase2) Then
            If link.IsMinorShared.Value Then
                state.MakeReadOnly()
                state.ShowValue = False
            End If
            If Not link.IsSignalControlled.Value Then
                state.HideAndWarn()
            End If
        End If
        ' Phase2 is also hidden whenever Phase2Enabled is off, whether or not the link is signal
        ' controlled.
        If field.Equals(link.Signals.Phase2) AndAlso Not link.Signals.Phase2Enabled.Value Then
            state.HideAndWarn()
        End If
        Return state
    End Function

    Private Shared Function EvaluateLaneRules(ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal link As TRANSYTDataModel.TRANSYTData.ILink, ByVal Lane As ILinkTraffic, ByVal field As IXmlTextSerializable, ByVal state As FieldDisplayState) As FieldDisplayState
        ' When the network forces or fixes the traffic model, the lane field shows the network's
        ' choice as read-only text. The "ForceTo" prefix is removed from the model's text, so a
        ' text of ForceToPDM would read "[Forced to PDM]". Other network settings leave the
        ' lane's own value in use.
        If field.Equals(Lane.TrafficModel) Then
            Dim TrafficModel As TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel
            Select Case TrafficModel.Value
                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.ForceToCTM, TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.ForceToPDM
                    state.OverrideText = String.Format(Localisation.Translator.Translate("[Forced to {0}]"), TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.TrafficModelToText(TrafficModel.Value).Replace("ForceTo", ""))
                    state.MakeReadOnly()
                    state.ShowValue = False
                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM, TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN
                    state.OverrideText = String.Format(Localisation.Translator.Translate("[{0}]"), TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.TrafficModelToText(TrafficModel.Value))
                    state.MakeReadOnly()
                    state.ShowValue = False
            End Select
        End If
        ' Lane stop and delay weightings are shown only when the network's advanced traffic
        ' options turn on link-level weightings.
        If field.Equals(Lane.StopWeighting) AndAlso Not dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.UseLinkStopWeightings.Value Then
            state.HideAndWarn()
        End If
        If field.Equals(Lane.DelayWeighting) AndAlso Not dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.UseLinkDelayWeightings.Value Then
            state.HideAndWarn()
        End If

        ' Initial queue and max queue storage stay visible on minor shared links but are read-only
        ' with their value hidden.
        If field.Equals(Lane.Advanced.InitialQueue) OrElse field.Equals(Lane.MaxQueueStorage) Then
            If link.IsMinorShared.Value Then
                state.MakeReadOnly()
                state.ShowValue = False
            End If
        End If

        ' Each dispersal group belongs to one traffic type. Normal parameters show for Normal or
        ' BySource links, bus parameters only for Bus links, and tram parameters only for Tram
        ' links.
        If (field.Equals(Lane.Advanced.NormalDispersalType) Or field.Equals(Lane.Advanced.NormalDispersalCoefficient) Or field.Equals(Lane.Advanced.NormalTravelTimeCoefficient)) AndAlso (Not (link.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Normal) And Not (link.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.BySource)) Then
            state.HideAndWarn()
        End If
        If (field.Equals(Lane.Advanced.BusDispersalType) Or field.Equals(Lane.Advanced.BusTravelTimeCoefficient1) Or field.Equals(Lane.Advanced.BusTravelTimeCoefficient2) Or field.Equals(Lane.Advanced.UseBusNetworkDefaultAcceleration) Or field.Equals(Lane.Advanced.BusAcceleration)) AndAlso Not link.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Bus Then
            state.HideAndWarn()
        End If
        If (field.Equals(Lane.Advanced.TramDispersalType) Or field.Equals(Lane.Advanced.TramTravelTimeCoefficient1) Or field.Equals(Lane.Advanced.TramTravelTimeCoefficient2) Or field.Equals(Lane.Advanced.UseTramNetworkDefaultAcceleration) Or field.Equals(Lane.Advanced.TramAcceleration)) AndAlso Not link.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Tram Then
            state.HideAndWarn()
        End If

        ' The dispersal type tested here is read from link.Modelling.Advanced, not from the lane.
        ' A non-Custom type marks the coefficient intermediate and hides its value.
        If field.Equals(Lane.Advanced.NormalTravelTimeCoefficient) AndAlso Not link.Modelling.Advanced.NormalDispersalType.Value = DispersionTypeNode.DispersionKind.Custom Then
            state.MarkIntermediate()
            state.ShowValue = False
        End If
        ' The normal dispersal coefficient is always marked intermediate. It also goes through
        ' HideAndWarn when the network uses the Chilean PDM, and its value is hidden unless the
        ' dispersal type is Custom.
        If field.Equals(Lane.Advanced.NormalDispersalCoefficient) Then
            state.MarkIntermediate()
            If dataFile.TransytData.Network.NetworkOptions.TrafficOptions.UseChileanPDM.IsTrue Then
                state.HideAndWarn()
            End If
            If Not link.Modelling.Advanced.NormalDispersalType.Value = DispersionTypeNode.DispersionKind.Custom Then
                state.ShowValue = False
            End If
        End If

        ' Bus and tram travel-time coefficients are derived unless the lane's own dispersal type
        ' for that vehicle is Custom. A non-Custom type marks them intermediate and hides their
        ' values.
        If (field.Equals(Lane.Advanced.BusTravelTimeCoefficient1) Or field.Equals(Lane.Advanced.BusTravelTimeCoefficient2)) AndAlso Not Lane.Advanced.BusDispersalType.Value = DispersionTypeNode.DispersionKind.Custom Then
            state.MarkIntermediate()
            state.ShowValue = False
        End If

        If (field.Equals(Lane.Advanced.TramTravelTimeCoefficient1) Or field.Equals(Lane.Advanced.TramTravelTimeCoefficient2)) AndAlso Not Lane.Advanced.TramDispersalType.Value = DispersionTypeNode.DispersionKind.Custom Then
            state.MarkIntermediate()
            state.ShowValue = False
        End If

        ' When the lane uses the network default acceleration, its own acceleration field is
        ' marked intermediate and its value is hidden.
        If field.Equals(Lane.Advanced.BusAcceleration) AndAlso Lane.Advanced.UseBusNetworkDefaultAcceleration.Value Then
            state.MarkIntermediate()
            state.ShowValue = False
        End If

        If field.Equals(Lane.Advanced.TramAcceleration) AndAlso Lane.Advanced.UseTramNetworkDefaultAcceleration.Value Then
            state.MarkIntermediate()
            state.ShowValue = False
        End If

        ' For minor shared links, the queue and degree-of-saturation limit fields and their enable
        ' flags are read-only with their values hidden.
        If (field.Equals(Lane.QueueLimit) Or field.Equals(Lane.HasQueueLimit)) AndAlso link.IsMinorShared.Value Then
            state.MakeReadOnly()
            state.ShowValue = False
        End If

        ' The limit value and its penalties are hidden while the lane's matching enable flag is
        ' off.
        If (field.Equals(Lane.QueueLimit) Or field.Equals(Lane.ExcessQueuePenalty)) AndAlso Not Lane.HasQueueLimit.Value Then
            state.HideAndWarn()
        End If

        If (field.Equals(Lane.DegreeOfSaturationLimit) Or field.Equals(Lane.HasDegreeOfSaturationLimit)) AndAlso link.IsMinorShared.Value Then
            state.MakeReadOnly()
            state.ShowValue = False
        End If

        If (field.Equals(Lane.DegreeOfSaturationLimit) Or field.Equals(Lane.ExcessDegreeOfSaturationPenalty) Or field.Equals(Lane.LowDegreeOfSaturationPenalty)) AndAlso Not Lane.HasDegreeOfSaturationLimit.Value Then
            state.HideAndWarn()
        End If

        ' The pedestrian gap-accepting penalty fields depend only on whether the link allows
        ' walking on red.
        If (field.Equals(Lane.HasPedGapAcceptingPenalty) Or field.Equals(Lane.GapAcceptingLimit) Or field.Equals(Lane.ExcessGapAcceptingPenalty)) AndAlso Not link.AllowWalkOnRed.Value Then
            state.HideAndWarn()
        End If

        ' Uses the same forced-value display as the traffic model above, but marks the field
        ' intermediate instead of read-only. Network values other than the three ForceTo options
        ' leave the lane field unchanged.
        If field.Equals(Lane.Advanced.TypeOfVehicleInService) Then
            Dim StringTypeOfVehicleInService As String = VehicleInServiceSetting.VehicleInServiceToText(dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfVehicleInService.Value)
            If dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfVehicleInService.Value = VehicleInServiceSetting.VehicleInServiceType.ForceToAutomatic Or dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfVehicleInService.Value = VehicleInServiceSetting.VehicleInServiceType.ForceToRandom Or dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfVehicleInService.Value = VehicleInServiceSetting.VehicleInServiceType.ForceToUniform Then
                state.OverrideText = String.Format(Localisation.Translator.Translate("[Forced to {0}]"), StringTypeOfVehicleInService.Replace("ForceTo", ""))
                state.MarkIntermediate()
                state.ShowValue = False
            End If
        End If

        ' The random parameter type follows the vehicle-in-service pattern, but its text comes
        ' from RandomModeSetting.FormatRandomMode.
        If field.Equals(Lane.Advanced.TypeOfRandomParameter) Then
            Dim StringTypeOfRandomParameter As String = RandomModeSetting.FormatRandomMode(dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfRandomParameter.Value)
            If dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfRandomParameter.Value = RandomModeSetting.RandomMode.ForceToAutomatic Or dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfRandomParameter.Value = RandomModeSetting.RandomMode.ForceToRandom Or dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfRandomParameter.Value = RandomModeSetting.RandomMode.ForceToUniform Then
                state.OverrideText = String.Format(Localisation.Translator.Translate("[Forced to {0}]"), StringTypeOfRandomParameter.Replace("ForceTo", ""))
                state.MarkIntermediate()
                state.ShowValue = False
            End If
        End If

        ' The lane's own vehicle-in-service and random parameter values are marked intermediate
        ' unless the lane's type for that value is Custom.
        If field.Equals(Lane.Advanced.VehicleInService) AndAlso Lane.Advanced.TypeOfVehicleInService.Value <> LinkVehicleInServiceSetting.VehicleInServiceType.Custom Then
            state.MarkIntermediate()
        End If

        If field.Equals(Lane.Advanced.RandomParameter) AndAlso Lane.Advanced.TypeOfRandomParameter.Value <> RandomParameterSetting.RandomParameterType.Custom Then
            state.MarkIntermediate()
        End If

        ' All four vehicle-in-service and random parameter fields go through HideAndWarn unless
        ' the network random delay mode is Improved. This comes after the override text set above.
        If (field.Equals(Lane.Advanced.TypeOfVehicleInService) Or field.Equals(Lane.Advanced.TypeOfRandomParameter) Or field.Equals(Lane.Advanced.VehicleInService) Or field.Equals(Lane.Advanced.RandomParameter)) AndAlso Not dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.RandomDelayMode.Value = RandomDelayModeSetting.RandomDelayMode.Improved Then
            state.HideAndWarn()
        End If

        If field.Equals(Lane.Advanced.AutoCycleTime) AndAlso link.IsMinorShared.Value Then
            state.MakeReadOnly()
            state.ShowValue = False
        End If

        ' Cycle time on a minor shared link only has its value hidden. Unlike AutoCycleTime and
        ' the controller stream, it is not made read-only.
        If field.Equals(Lane.Advanced.CycleTime) AndAlso link.IsMinorShared.Value Then
            state.ShowValue = False
        End If

        ' The cycle time controller stream is hidden when auto cycle time is on. On a minor shared
        ' link it is also read-only with its value hidden.
        If field.Equals(Lane.Advanced.CycleTimeControllerStream) Then
            If Lane.Advanced.AutoCycleTime.Value Then
                state.HideAndWarn()
            End If
            If link.IsMinorShared.Value Then
                state.MakeReadOnly()
                state.ShowValue = False
            End If
        End If
        Return state
    End Function

    Private Shared Function EvaluateGiveWayRules(ByVal link As TRANSYTDataModel.TRANSYTData.ILink, ByVal giveWay As IConflictHolder, ByVal field As IXmlTextSerializable, ByVal state As FieldDisplayState) As FieldDisplayState
        ' The rules in this block apply only when the field belongs directly to a conflict. If the
        ' link is not give-way, its conflicts are not available with values hidden. Otherwise they
        ' are read-only when the link is minor shared and shares the major link's data.
        Dim conflict As IConflict = TryCast(field.Parent, IConflict)
        If conflict IsNot Nothing Then
            If link.IsGiveWay.Value = False Then
                state.MarkNotAvailable()
                state.ShowValue = False
            ElseIf link.GiveWayData.SameAsMajorLink.Value And link.IsMinorShared.Value Then
                state.MakeReadOnly()
            End If

            If field.Equals(conflict.ControllingLink) Then
                ' The empty first case keeps ControllingLink visible for Link and LinkShare
                ' control types. Every other type sends it through HideAndWarn.
                Select Case conflict.ControllingType.Value
                    Case ControllingTypeNode.ControllingKind.LinkShare, ControllingTypeNode.ControllingKind.Link
                    Case Else
                        state.HideAndWarn()
                End Select
            End If

            ' Each controlling-reference field is tied to one control type: TrafficStream shows
            ' the single stream, and TrafficStreamMovement shows the from and to pair.
            If field.Equals(conflict.ControllingTrafficStream) AndAlso Not conflict.ControllingType.Value = ControllingTypeNode.ControllingKind.TrafficStream Then
                state.HideAndWarn()
            End If
            If (field.Equals(conflict.ControllingFromTrafficStream) Or field.Equals(conflict.ControllingToTrafficStream)) AndAlso Not conflict.ControllingType.Value = ControllingTypeNode.ControllingKind.TrafficStreamMovement Then
                state.HideAndWarn()
            End If

            ' Under RR67, the slope coefficient is hidden. Conflict shift and duration are hidden
            ' when UseRR67 is false.
            If field.Equals(conflict.SlopeCoefficient) AndAlso link.GiveWayData.UseRR67.Value Then
                state.HideAndWarn()
            End If
            If field.Equals(conflict.ConflictShift) AndAlso link.GiveWayData.UseRR67.IsFalse Then
                state.HideAndWarn()
            End If
            If field.Equals(conflict.ConflictDuration) AndAlso link.GiveWayData.UseRR67.IsFalse Then
                state.HideAndWarn()
            End If
        End If

        ' Runs for every field under the conflict holder, so conflict fields on a non-give-way
        ' link get this call a second time.
        If link.IsGiveWay.Value = False Then
            state.MarkNotAvailable()
            state.ShowValue = False
        End If

        ' SameAsMajorLink is read-only on links that are not minor shared. On a minor shared link
        ' with the flag set, the later rule sets IsEditable. If the flag is clear, neither rule
        ' changes it.
        If field.Equals(giveWay.SameAsMajorLink) And Not link.IsMinorShared.Value Then
            state.MakeReadOnly()
        End If

        If giveWay.SameAsMajorLink.Value And link.IsMinorShared.Value And field.Equals(giveWay.SameAsMajorLink) Then
            state.IsEditable = True
        End If

        ' Max congested capacity needs the CTM model, and it is also marked not available when
        ' RR67 is in use.
        If field.Equals(giveWay.MaxCongestedCapacity) AndAlso link.Modelling.TrafficModelActive.Value <> TRANSYTDataModel.TRANSYTData.MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM Then
            state.HideAndWarn()
        End If

        If field.Equals(giveWay.UseRR67) AndAlso link.IsMinorShared.Value Then
            state.MakeReadOnly()
        End If

        ' RR67 decides which capacity inputs appear. Turn radius and storage spaces show only with
        ' RR67, and the two max-flow-at-give-way fields only without it.
        If (field.Equals(giveWay.RadiusOfTurn) Or field.Equals(giveWay.NumberOfStorageSpaces)) AndAlso Not giveWay.UseRR67.Value Then
            state.HideAndWarn()
        End If

        If (field.Equals(giveWay.MaxFlowAtGiveWay) Or field.Equals(giveWay.MaxFlowAtGiveWayUnopposed)) AndAlso giveWay.UseRR67.Value Then
            state.HideAndWarn()
        End If

        If field.Equals(giveWay.VisibilityRestrictedBy) AndAlso Not giveWay.VisibilityRestricted.Value Then
            state.HideAndWarn()
        End If

        ' Each restricting-reference field needs visibility restriction on and a restriction type
        ' that matches the field. For example, the link reference is hidden when the restriction
        ' is by traffic stream.
        If field.Equals(giveWay.VisibilityRestrictedByLink) Then
            If Not giveWay.VisibilityRestricted.Value Then
                state.HideAndWarn()
            End If
            If Not giveWay.VisibilityRestrictedBy.Value = VisibilityRestrictedByType.VisibilityRestriction.Link Then
                state.HideAndWarn()
            End If
        End If

        If field.Equals(giveWay.VisibilityRestrictedByTrafficStream) Then
            If Not giveWay.VisibilityRestricted.Value Then
                state.HideAndWarn()
            End If
            If Not giveWay.VisibilityRestrictedBy.Value = VisibilityRestrictedByType.VisibilityRestriction.TrafficStream Then
                state.HideAndWarn()
            End If
        End If

        If field.Equals(giveWay.MaxCongestedCapacity) AndAlso giveWay.UseRR67.Value Then
            state.MarkNotAvailable()
        End If

        Return state
    End Function

    Private Shared Function EvaluateFlareRules(ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal flare As IFlare, ByVal field As IXmlTextSerializable, ByVal state As FieldDisplayState) As FieldDisplayState
        ' Maximum vehicles and percentage of traffic apply only when the queue-probability option
        ' is on. In that mode, effective storage is marked intermediate.
        If (field.Equals(flare.MaximumVehicles) Or field.Equals(flare.PercentageOfTraffic)) AndAlso Not flare.UseQueProb.Value Then
            state.HideAndWarn()
        End If

        If field.Equals(flare.EffectiveStorage) AndAlso flare.UseQueProb.Value Then
            state.MarkIntermediate()
        End If

        Return state
    End Function
End Class
End Namespace
