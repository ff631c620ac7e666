' Shapes report sections for a traffic stream and its sub-items. LabelTrafficStream runs
' independent type checks on the item. Some checks rebuild the heading from stream data such as
' vehicle types, modelling state, signal phases, sources, movements and opposing traffic. Others
' hide sections that do not fit the stream's permitted vehicle types, control type or give-way
' setting, or the file's mode options. Visibility is only ever set to False, so a section hidden
' by one rule stays hidden.
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataFileNS
Imports Core
Imports DataEditorFields
Imports OutlineRulesApp
Imports TransytResults


Namespace App.TransytDisplayRules
    Class TrafficStreamLabeller

        Shared Function LabelTrafficStream(ByVal dataFile As DataFile, ByVal stream As TrafficStream, ByVal item As IModelObject, ByVal section As ReportSection) As ReportSection
            If TypeOf item Is TrafficStream Then
                ' The data file is cast to DataFileTransyt to reach the network's advanced
                ' options. Any other DataFile type therefore raises InvalidCastException here and
                ' again at the flare check below.
                Dim BusParametersName As String = CType(dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters.Name.Value
                Dim TramParametersName As String = CType(dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Name.Value

                ' The mixed traffic types list the relevant bus and tram parameter names. For
                ' example, NormalBus with bus parameter name B turns heading H into "H (Normal,
                ' B)". Traffic types without a case here leave the heading as it was.
                Select Case stream.TrafficType.Value
                    Case TrafficTypeSetting.TrafficType.NormalBusTram
                        section.Heading = String.Format(Localisation.Translator.Translate("{0} (Normal, {1}, {2})"), section.Heading, BusParametersName, TramParametersName)

                    Case TrafficTypeSetting.TrafficType.Bus
                        section.Heading = String.Format(Localisation.Translator.Translate("{0} ({1})"), section.Heading, BusParametersName)

                    Case TrafficTypeSetting.TrafficType.Tram
                        section.Heading = String.Format(Localisation.Translator.Translate("{0} ({1})"), section.Heading, TramParametersName)

                    Case TrafficTypeSetting.TrafficType.NormalBus
                        section.Heading = String.Format(Localisation.Translator.Translate("{0} (Normal, {1})"), section.Heading, BusParametersName)

                    Case TrafficTypeSetting.TrafficType.NormalTram
                        section.Heading = String.Format(Localisation.Translator.Translate("{0} (Normal, {1})"), section.Heading, TramParametersName)

                    Case TrafficTypeSetting.TrafficType.BusTram
                        section.Heading = String.Format(Localisation.Translator.Translate("{0} ({1}, {2})"), section.Heading, BusParametersName, TramParametersName)
                End Select
            End If

            ' The modelling heading shows the TrafficModelActive value in parentheses, without
            ' translation.
            If TypeOf item Is TrafficStreamModelling Then
                section.Heading = String.Format("{0} ({1})", section.Heading, stream.Modelling.TrafficModelActive.Value)
            End If

            If TypeOf item Is TrafficStreamSignals Then
                ' With a second phase enabled, both phases follow the controller stream:
                ' controller C with phases A and B gives "H (C, A/B)". Otherwise the heading is "H
                ' (C, A)".
                If stream.Signals.Phase2Enabled.Value Then
                    section.Heading = String.Format("{0} ({1}, {2}/{3})", section.Heading, stream.Signals.ControllerStream.Value, stream.Signals.Phase.Value, stream.Signals.Phase2.Value)
                Else
                    section.Heading = String.Format("{0} ({1}, {2})", section.Heading, stream.Signals.ControllerStream.Value, stream.Signals.Phase.Value)
                End If
            End If

            ' Per-vehicle input sections are hidden when the stream's traffic type does not permit
            ' that vehicle class.
            If TypeOf item Is Normal Or TypeOf item Is NormalAdvanced Then
                If Not stream.TrafficType.NormalPermitted Then section.VisibleInReport = False
            End If

            If TypeOf item Is Buses Or TypeOf item Is BusesAdvanced Then
                If Not stream.TrafficType.BusPermitted Then section.VisibleInReport = False
            End If

            If TypeOf item Is Trams Or TypeOf item Is TramsAdvanced Then
                If Not stream.TrafficType.TramPermitted Then section.VisibleInReport = False
            End If

            ' Signal sections are hidden for streams that are not signal controlled, and give-way
            ' sections for streams that are not give-way.
            If TypeOf item Is TrafficStreamSignals AndAlso Not stream.IsSignalControlled.Value Then section.VisibleInReport = False
            If TypeOf item Is TrafficStreamGiveWayData AndAlso Not stream.IsGiveWay.Value Then section.VisibleInReport = False

            If TypeOf item Is TrafficStreamPedestrianSummary Then section.VisibleInReport = False

            ' The entry section appears only while the stream has no sources; one or more sources
            ' hides it.
            If TypeOf item Is TrafficStreamSourcesEntry Then
                If stream.Sources.Sources.Count > 0 Then
                    section.VisibleInReport = False
                End If
            End If

            If TypeOf item Is TrafficStreamSourcesSource Then
                Dim source As TrafficStreamSourcesSource
                source = CType(item, TrafficStreamSourcesSource)
                ' Any source kind other than traffic stream or link throws, which ends the whole
                ' labelling call.
                Select Case source.SourceType.Value
                    Case SourceTypeNode.SourceKind.TrafficStream
                        section.Heading = String.Format(Localisation.Translator.Translate("Source {0}"), TransytOutlineRules.ReplaceBlankWithQuestionMark(source.SourceTrafficStream.Value))
                    Case SourceTypeNode.SourceKind.Link
                        section.Heading = String.Format(Localisation.Translator.Translate("Source {0}"), TransytOutlineRules.ReplaceBlankWithQuestionMark(source.SourceLink.Value))
                    Case Else
                        Throw New NotImplementedException("Unknown Source Type")
                End Select
            End If

            If TypeOf item Is AllMovements Or TypeOf item Is AllMovementsConflict Then
                ' The empty Then branch keeps the section. All-movements sections show only when
                ' opposed traffic is AllTraffic, and the per-movement sections below show only
                ' when it is Movement, so either setting leaves just one family visible.
                If stream.GiveWayData.OpposedTraffic.Value = MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic Then
                Else
                    section.VisibleInReport = False
                End If
            End If

            If TypeOf item Is Movement Or TypeOf item Is MovementConflict Then
                If stream.GiveWayData.OpposedTraffic.Value = MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement Then
                Else
                    section.VisibleInReport = False
                End If
            End If

            If TypeOf item Is Movement Then
                Dim movementItem As Movement
                movementItem = CType(item, Movement)
                section.Heading = String.Format(Localisation.Translator.Translate("Movement to {0}"), TransytOutlineRules.ReplaceBlankWithQuestionMark(movementItem.DestinationTrafficStream.Value))
            End If

            ' A feeder with zero path segments is hidden.
            If TypeOf item Is PathSegmentsFeeder AndAlso CType(item, PathSegmentsFeeder).PathSegments.Count = 0 Then section.VisibleInReport = False

            If TypeOf item Is IConflict Then
                Dim conflict As IConflict = TryCast(item, IConflict)
                ' Link and LinkShare conflicts both name the controlling link, and a
                ' traffic-stream movement names its from and to streams. Any other controlling
                ' kind throws.
                Select Case conflict.ControllingType.Value
                    Case ControllingTypeNode.ControllingKind.Link
                        section.Heading = String.Format(Localisation.Translator.Translate("Opposed by {0}"), TransytOutlineRules.ReplaceBlankWithQuestionMark(conflict.ControllingLink.Value))

                    Case ControllingTypeNode.ControllingKind.LinkShare
                        section.Heading = String.Format(Localisation.Translator.Translate("Opposed by {0}"), TransytOutlineRules.ReplaceBlankWithQuestionMark(conflict.ControllingLink.Value))

                    Case ControllingTypeNode.ControllingKind.TrafficStream
                        section.Heading = String.Format(Localisation.Translator.Translate("Opposed by {0}"), TransytOutlineRules.ReplaceBlankWithQuestionMark(conflict.ControllingTrafficStream.Value))

                    Case ControllingTypeNode.ControllingKind.TrafficStreamMovement
                        section.Heading = String.Format(Localisation.Translator.Translate("Opposed by {0} - {1}"), TransytOutlineRules.ReplaceBlankWithQuestionMark(conflict.ControllingFromTrafficStream.Value), TransytOutlineRules.ReplaceBlankWithQuestionMark(conflict.ControllingToTrafficStream.Value))
                    Case Else
                        Throw New NotImplementedException("Unknown Item")
                End Select
            End If

            ' Result sections are hidden under the same permitted-vehicle rules as the input
            ' sections above.
            If TypeOf item Is NormalResults Then
                If Not stream.TrafficType.NormalPermitted Then section.VisibleInReport = False
            End If

            If TypeOf item Is BusResults Then
                If Not stream.TrafficType.BusPermitted Then section.VisibleInReport = False
            End If

            If TypeOf item Is TramResults Then
                If Not stream.TrafficType.TramPermitted Then section.VisibleInReport = False
            End If

            ' Pedestrian summaries and these flare results are hidden whatever the stream's data.
            If TypeOf item Is NormalPedestrianSummary Or TypeOf item Is BusPedestrianSummary Or TypeOf item Is TramPedestrianSummary Then
                section.VisibleInReport = False
            End If

            If TypeOf item Is NormalFlareResults Or TypeOf item Is FlareResult Or TypeOf item Is TramFlareResults Then
                section.VisibleInReport = False
            End If

            If TypeOf item Is FlareCollection Then
                ' Flare collections show only when quick flares are enabled and entry lane
                ' simulation is not in use. OrElse skips the simulation check when quick flares
                ' are already off.
                If Not CType(dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt).TransytData.Options.ModelAndResults.EnableQuickFlares.Value OrElse CType(dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt).UseEntryLaneSimulation() Then
                    section.VisibleInReport = False
                End If
            End If

            If TypeOf item Is FlowsAndSignalsSet Or TypeOf item Is TrafficStreamStopsAndDelays Or TypeOf item Is TrafficStreamQueuesAndBlocking Or TypeOf item Is TrafficStreamFlareResults Then
                ' These detailed sections appear only when the file's advanced mode is switched
                ' on.
                If Not dataFile.Data.Mode.AdvancedMode.Value Then
                    section.VisibleInReport = False
                End If
            End If

            Return section
        End Function

    End Class
End Namespace
