' Sets the heading and visibility of a report section that belongs to a link, based on the kind of
' model object the section shows and on the link's settings. Each block is a separate type test on
' modelObject, applied in order to the same section, which is returned at the end. Headings get
' suffixes such as the traffic name, the active model, signal phases, source or opposing item.
' Sections are hidden when they don't fit the link's control type, traffic type, sources or flare
' options, or the file's advanced mode.
Namespace App.TransytDisplayRules
    Friend Class LinkLabelFormatter
    
        ''' <summary>
        ''' Adjusts the heading and visibility of a report section that belongs to a link
        ''' </summary>
        Public Shared Function FormatLinkLabel(dataFile As Framework.DataFileNS.DataFile, link As TRANSYTDataModel.TRANSYTData.Link, modelObject As Core.IModelObject, section As DataEditorFields.ReportSection) As DataEditorFields.ReportSection
            If TypeOf modelObject Is TRANSYTDataModel.TRANSYTData.Link Then

                ' The bus and tram names come from the network's advanced traffic options. CType
                ' requires dataFile to be a DataFileTransyt and throws an InvalidCastException
                ' otherwise. Traffic types other than bus, tram and pedestrian leave the heading
                ' unchanged.
                Dim busName As String = (CType(dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt)).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters.Name.Value
                Dim tramName As String = (CType(dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt)).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Name.Value
                Select Case link.TrafficType.Value
                    Case TransytResults.LinkTrafficTypeSetting.TrafficType.Bus
                        section.Heading = String.Format(Localisation.Translator.Translate("{0} ({1})"), section.Heading, busName)
                    Case TransytResults.LinkTrafficTypeSetting.TrafficType.Tram
                        section.Heading = String.Format(Localisation.Translator.Translate("{0} ({1})"), section.Heading, tramName)
                    Case TransytResults.LinkTrafficTypeSetting.TrafficType.Pedestrian
                        section.Heading = String.Format(Localisation.Translator.Translate("{0} (Pedestrian)"), section.Heading)
                End Select

            End If


            If TypeOf modelObject Is TRANSYTDataModel.TRANSYTData.LinkModelling Then

                ' The active traffic model value is appended as it stands, without going through
                ' the translator.
                section.Heading &= String.Format(" ({0})", link.Modelling.TrafficModelActive.Value)

            End If


            If TypeOf modelObject Is TRANSYTDataModel.TRANSYTData.LinkSignals Then

                ' With a second phase enabled, both phases are shown with a slash: controller
                ' stream A, phase 1 and phase 2 give " (A, 1/2)". Otherwise the result is " (A,
                ' 1)".
                If link.Signals.Phase2Enabled.Value Then
                    section.Heading &= String.Format(" ({0}, {1}/{2})", link.Signals.ControllerStream.Value, link.Signals.Phase.Value, link.Signals.Phase2.Value)
                Else
                    section.Heading &= String.Format(" ({0}, {1})", link.Signals.ControllerStream.Value, link.Signals.Phase.Value)
                End If
            End If


            If TypeOf modelObject Is TRANSYTDataModel.TRANSYTData.LinkSourcesEntry Then

                ' The entry section is hidden as soon as the link has at least one source. With an
                ' empty source list, it keeps the visibility it came in with.
                If link.Sources.Sources.Count > 0 Then
                    section.VisibleInReport = False
                End If
            End If


            ' This is a second test on LinkSignals. The heading suffix above is still added, but
            ' the section is then hidden for a link that is not signal controlled.
            If TypeOf modelObject Is TRANSYTDataModel.TRANSYTData.LinkSignals Then

                If Not link.IsSignalControlled.Value Then
                    section.VisibleInReport = False
                End If

            End If


            If TypeOf modelObject Is TRANSYTDataModel.TRANSYTData.LinkGiveWayData Then

                If Not link.IsGiveWay.Value Then
                    section.VisibleInReport = False
                End If
            End If

            If TypeOf modelObject Is TransytResults.LinkFlaresCollection Then

                ' And does not short-circuit, so both operands are evaluated. Under this rule the
                ' section escapes hiding if the link is signal controlled or already has flares.
                If Not link.IsSignalControlled.Value And link.Flares.Flares.Count = 0 Then
                    'Only allow flares for signal controlled junctions
                    section.VisibleInReport = False
                End If
            End If

            ' This runs after the rule above, so flares are shown only when quick flares are
            ' enabled and the link is signal controlled or has flares.
            If TypeOf modelObject Is TransytResults.LinkFlaresCollection Then
                'If we aren't doing quickflares then don't show this
                If (CType(dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt)).TransytData.Options.ModelAndResults.EnableQuickFlares.Value = False Then
                    section.VisibleInReport = False
                End If
            End If

            If TypeOf modelObject Is TransytResults.VehicleSummaryResults Then
                ' This block and the next are complementary. A pedestrian link hides the vehicle
                ' summary, and any other link hides the pedestrian summary.
                If link.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.Pedestrian Then
                    section.VisibleInReport = False
                End If
            End If


            If TypeOf modelObject Is TransytResults.LinkPedestrianSummary Then
                If link.TrafficType.Value <> TransytResults.LinkTrafficTypeSetting.TrafficType.Pedestrian Then
                    section.VisibleInReport = False
                End If
            End If


            If TypeOf modelObject Is TRANSYTDataModel.TRANSYTData.LinkSourcesSource Then

                Dim linkSourcesSource As TRANSYTDataModel.TRANSYTData.LinkSourcesSource = CType(modelObject, TRANSYTDataModel.TRANSYTData.LinkSourcesSource)

                ' The heading is replaced rather than extended. A source link or stream name is
                ' passed through ReplaceBlankWithQuestionMark first, and an unknown source type
                ' throws.
                Select Case linkSourcesSource.SourceType.Value
                    Case TransytResults.SourceTypeProperty.SourceTypeKind.Link
                        section.Heading = String.Format(Localisation.Translator.Translate("Source {0}"), OutlineRulesApp.TransytOutlineRules.ReplaceBlankWithQuestionMark(linkSourcesSource.SourceLink.Value))
                    Case TransytResults.SourceTypeProperty.SourceTypeKind.TrafficStream
                        section.Heading = String.Format(Localisation.Translator.Translate("Source {0}"), OutlineRulesApp.TransytOutlineRules.ReplaceBlankWithQuestionMark(linkSourcesSource.SourceTrafficStream.Value))
                    Case TransytResults.SourceTypeProperty.SourceTypeKind.Uniform
                        section.Heading = String.Format(Localisation.Translator.Translate("Source Uniform"))
                    Case Else
                        Throw New NotImplementedException("Unknown Source Type")
                End Select
                'Rewrite the traffic name into the text
                If link.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.BySource Then
                    ' This applies only when the link's traffic type is BySource, and it appends
                    ' the source's own traffic type. For example, source link L2 carrying buses,
                    ' with a bus name of Bus, reads "Source L2 (Bus)". Any other source traffic
                    ' type adds nothing.
                    Dim busName As String = (CType(dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt)).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters.Name.Value
                    Dim tramName As String = (CType(dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt)).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Name.Value

                    Select Case linkSourcesSource.SourceTrafficType.Value
                        Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                            section.Heading = String.Format(Localisation.Translator.Translate("{0} ({1})"), section.Heading, busName)
                        Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams
                            section.Heading = String.Format(Localisation.Translator.Translate("{0} ({1})"), section.Heading, tramName)
                        Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Pedestrian
                            section.Heading = String.Format(Localisation.Translator.Translate("{0} (Pedestrian)"), section.Heading)
                    End Select
                End If
            End If

            If TypeOf modelObject Is TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict Then

                Dim linkGiveWayDataConflict As TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict = CType(modelObject, TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict)

                ' Link and LinkShare both name the controlling link. A traffic stream movement
                ' shows its from and to streams, as in "Opposed by S1 - S2". Any other kind
                ' throws.
                Select Case linkGiveWayDataConflict.ControllingType.Value
                    Case TransytResults.ControllingTypeNode.ControllingKind.Link
                        section.Heading = String.Format(Localisation.Translator.Translate("Opposed by {0}"), linkGiveWayDataConflict.ControllingLink.Value)
                    Case TransytResults.ControllingTypeNode.ControllingKind.LinkShare
                        section.Heading = String.Format(Localisation.Translator.Translate("Opposed by {0}"), linkGiveWayDataConflict.ControllingLink.Value)
                    Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStream
                        section.Heading = String.Format(Localisation.Translator.Translate("Opposed by {0}"), linkGiveWayDataConflict.ControllingTrafficStream.Value)
                    Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStreamMovement
                        section.Heading = String.Format(Localisation.Translator.Translate("Opposed by {0} - {1}"), linkGiveWayDataConflict.ControllingFromTrafficStream.Value, linkGiveWayDataConflict.ControllingToTrafficStream.Value)
                    Case Else
                        Throw New NotImplementedException("Unknown Item")
                End Select
            End If

            If TypeOf modelObject Is TransytResults.LinkLaneSet Or TypeOf modelObject Is TransytResults.LinkLane Then

                ' Comparison binds tighter than Not, so this reads Not (IsMinorShared = True). The
                ' next line is the only assignment in this method that can set VisibleInReport to
                ' True. For a link that is not minor shared, lane sections show exactly when
                ' UseRR67 and HasRestrictedFlow are both set, overriding the incoming visibility.
                If (Not link.IsMinorShared.Value = True) Then
                    section.VisibleInReport = link.UseRR67.Value And link.HasRestrictedFlow.Value
                Else
                    section.VisibleInReport = False
                End If

            End If

            If TypeOf modelObject Is TransytResults.LinkFlowsAndSignals Or TypeOf modelObject Is TransytResults.LinkStopsAndDelays Or TypeOf modelObject Is TransytResults.LinkQueuesAndBlocking Or TypeOf modelObject Is TransytResults.LinkFlareResults Then

                ' Outside advanced mode these detailed link results are hidden, whatever the
                ' earlier rules decided.
                If Not dataFile.Data.Mode.AdvancedMode.Value Then
                    section.VisibleInReport = False
                End If

            End If

            ' The same section instance that was passed in is returned, carrying every change made
            ' above.
            Return section
        End Function

    End Class
End Namespace
