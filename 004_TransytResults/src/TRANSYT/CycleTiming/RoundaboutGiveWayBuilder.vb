' Writes the give-way model of roundabout entries into the network from each entry's intercept,
' slope and list of circulating items. Update walks every roundabout entry and sends it to one of
' two near-identical builders, one for entries defined as links and one for traffic streams. Each
' builder resolves the entry and up to four circulating items, fills in the give-way data, asks
' GiveWayHelper for one conflict per circulating item, and fills those conflicts in. Both builders
' also match the analysis-set status of the intercept and slope fields they write to the entry's
' CalculateSlopeIntercept field.
Imports TRANSYTDataModel
Imports TransytResults
Imports Localisation
Imports GiveWayConflicts
Imports App.TransytHelpers

Namespace Transyt.CycleTiming
    Friend Class RoundaboutGiveWayBuilder

        ''' <summary>
        ''' Sets up the give-way data of every entry of every roundabout, as a link or a traffic
        ''' stream entry according to the entry's type.
        ''' </summary>
        Public Shared Sub Update(ByVal data_file As TRANSYT.DataFileNS.DataFileTransyt)
            For Each roundabout As TRANSYTDataModel.TRANSYTData.Roundabout In data_file.TransytData.Network.Priority.Roundabouts.Roundabouts
                For Each entries_entry As TRANSYTDataModel.TRANSYTData.EntriesEntry In roundabout.Entries.Entrys
                    ' Entries of any other type are left untouched.
                    Select Case entries_entry.Type.Value
                        Case TrafficStreamTypeSetting.TrafficStreamType.Link
                            SetupLinkEntry(entries_entry, data_file)
                        Case TrafficStreamTypeSetting.TrafficStreamType.TrafficStream
                            SetupTrafficStreamEntry(entries_entry, data_file)
                    End Select
                Next
            Next
        End Sub

        ''' <summary>
        ''' Looks up the entry link and the circulating links by the IDs held on the entry; if the
        ''' entry link or every circulating link cannot be resolved, nothing is written.
        ''' </summary>
        Private Shared Sub SetupLinkEntry(ByVal entries_entry As TRANSYTDataModel.TRANSYTData.EntriesEntry, ByVal data_file As TRANSYT.DataFileNS.DataFileTransyt)
            Dim str_giveway_id As String = entries_entry.Entry.Value
            Dim link_giveway As TRANSYTDataModel.TRANSYTData.Link = data_file.TransytData.Network.FindLink(str_giveway_id)
            Dim list_links As New List(Of TRANSYTDataModel.TRANSYTData.Link)
            ' The declared count picks how many of the Circulating fields are read, in order
            ' starting from Circulating; a count outside one to four throws.
            Select Case entries_entry.NumberOfCirculatingItems.Value
                Case CirculatingItemsSetting.CirculatingItemsCount.Item1
                    list_links.Add(data_file.TransytData.Network.FindLink(entries_entry.Circulating.Value))
                Case CirculatingItemsSetting.CirculatingItemsCount.Item2
                    list_links.Add(data_file.TransytData.Network.FindLink(entries_entry.Circulating.Value))
                    list_links.Add(data_file.TransytData.Network.FindLink(entries_entry.Circulating2.Value))

                Case CirculatingItemsSetting.CirculatingItemsCount.Item3
                    list_links.Add(data_file.TransytData.Network.FindLink(entries_entry.Circulating.Value))
                    list_links.Add(data_file.TransytData.Network.FindLink(entries_entry.Circulating2.Value))
                    list_links.Add(data_file.TransytData.Network.FindLink(entries_entry.Circulating3.Value))
                Case CirculatingItemsSetting.CirculatingItemsCount.Item4
                    list_links.Add(data_file.TransytData.Network.FindLink(entries_entry.Circulating.Value))
                    list_links.Add(data_file.TransytData.Network.FindLink(entries_entry.Circulating2.Value))
                    list_links.Add(data_file.TransytData.Network.FindLink(entries_entry.Circulating3.Value))
                    list_links.Add(data_file.TransytData.Network.FindLink(entries_entry.Circulating4.Value))
                Case Else
                    Throw New NotImplementedException("Unknown Controlling Item")

            End Select
            ' This one flag decides below whether the written intercept and slopes are made
            ' independent in the current analysis set or returned to their default.
            Dim y_int_as_analysis_set As Boolean = data_file.AnalysisSetManager.IsItemInCurrentAnalysisSet(entries_entry.CalculateSlopeIntercept)

            ' Any Nothing results from the lookups are removed one at a time, so the remaining
            ' links keep their order but close up: with Circulating2 unresolved, Circulating3's
            ' link becomes conflict index 1.
            Do While list_links.Contains(Nothing)
                list_links.Remove(Nothing)
            Loop

            ' Give-way data is written only when the entry link exists and at least one
            ' circulating link remains.
            If link_giveway IsNot Nothing And list_links.Count > 0 Then
                Dim linkgiveway_data As TRANSYTDataModel.TRANSYTData.LinkGiveWayData = link_giveway.GiveWayData
                linkgiveway_data.VisibilityRestricted.Value = False
                ' The entry's intercept becomes the maximum give-way flow, opposition is fixed at
                ' 100 percent and the conflict-1-only share is set to 0.
                linkgiveway_data.MaxFlowAtGiveWay.Value = entries_entry.Intercept.Value
                linkgiveway_data.PercentageOpposed.Value = 100
                linkgiveway_data.OpposedByConflict1Only.Value = 0
                ' If the entry's flag is in the current analysis set and the maximum flow is not,
                ' the maximum flow and its unopposed counterpart are made independent. In the
                ' reverse case both are reset to default, and when the two already agree nothing
                ' changes.
                If data_file.AnalysisSetManager.IsItemInCurrentAnalysisSet(linkgiveway_data.MaxFlowAtGiveWay) = False And y_int_as_analysis_set = True Then
                    data_file.AnalysisSetManager.ActivateIndependence(linkgiveway_data.MaxFlowAtGiveWay)
                    data_file.AnalysisSetManager.ActivateIndependence(linkgiveway_data.MaxFlowAtGiveWayUnopposed)
                ElseIf data_file.AnalysisSetManager.IsItemInCurrentAnalysisSet(linkgiveway_data.MaxFlowAtGiveWay) = True And y_int_as_analysis_set = False Then
                    data_file.AnalysisSetManager.SetDefault(linkgiveway_data.MaxFlowAtGiveWay)
                    data_file.AnalysisSetManager.SetDefault(linkgiveway_data.MaxFlowAtGiveWayUnopposed)
                End If


                ' SetupLinkConflicts is asked for one conflict per remaining circulating link, and
                ' its list is indexed in step with list_links below.
                Dim list_controlling_links As List(Of IConflict) = GiveWayHelper.SetupLinkConflicts(linkgiveway_data, list_links.Count, Translator.Translate("Roundabout Circulating"), ControllingTypeNode.ControllingKind.Link, data_file)
                For cont As Integer = 0 To list_links.Count - 1
                    ' The conflicts are created with the Link kind, but each is then switched to
                    ' LinkShare.
                    list_controlling_links(cont).ControllingType.Value = ControllingTypeNode.ControllingKind.LinkShare
                    ' Each conflict points at its circulating link by unique ID, is fully opposing
                    ' and takes the entry's slope. Its slope's analysis-set status is matched to
                    ' the entry's flag as for the maximum flow.
                    list_controlling_links(cont).ControllingLink.Value = list_links(cont).UniqueID.Value
                    list_controlling_links(cont).PercentageOpposing.Value = 100
                    list_controlling_links(cont).SlopeCoefficient.Value = entries_entry.Slope.Value
                    If data_file.AnalysisSetManager.IsItemInCurrentAnalysisSet(list_controlling_links(cont).SlopeCoefficient) = False And y_int_as_analysis_set = True Then
                        data_file.AnalysisSetManager.ActivateIndependence(list_controlling_links(cont).SlopeCoefficient)
                    ElseIf data_file.AnalysisSetManager.IsItemInCurrentAnalysisSet(list_controlling_links(cont).SlopeCoefficient) = True And y_int_as_analysis_set = False Then
                        data_file.AnalysisSetManager.SetDefault(list_controlling_links(cont).SlopeCoefficient)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Traffic stream counterpart of SetupLinkEntry: items are found through ArmTrafficStreamId
        ''' values built from the same entry fields, and the give-way data sits under AllMovements.
        ''' </summary>
        Private Shared Sub SetupTrafficStreamEntry(ByVal entries_entry As TRANSYTDataModel.TRANSYTData.EntriesEntry, ByVal data_file As TRANSYT.DataFileNS.DataFileTransyt)


            Dim Stream As TRANSYTDataModel.TRANSYTData.TrafficStream = data_file.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(entries_entry.Entry.Value))
            Dim list_circ_streams As New List(Of TRANSYTDataModel.TRANSYTData.TrafficStream)
            Select Case entries_entry.NumberOfCirculatingItems.Value
                Case CirculatingItemsSetting.CirculatingItemsCount.Item1
                    list_circ_streams.Add(data_file.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(entries_entry.Circulating.Value)))
                Case CirculatingItemsSetting.CirculatingItemsCount.Item2
                    list_circ_streams.Add(data_file.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(entries_entry.Circulating.Value)))
                    list_circ_streams.Add(data_file.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(entries_entry.Circulating2.Value)))

                Case CirculatingItemsSetting.CirculatingItemsCount.Item3
                    list_circ_streams.Add(data_file.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(entries_entry.Circulating.Value)))
                    list_circ_streams.Add(data_file.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(entries_entry.Circulating2.Value)))
                    list_circ_streams.Add(data_file.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(entries_entry.Circulating3.Value)))
                Case CirculatingItemsSetting.CirculatingItemsCount.Item4
                    list_circ_streams.Add(data_file.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(entries_entry.Circulating.Value)))
                    list_circ_streams.Add(data_file.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(entries_entry.Circulating2.Value)))
                    list_circ_streams.Add(data_file.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(entries_entry.Circulating3.Value)))
                    list_circ_streams.Add(data_file.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(entries_entry.Circulating4.Value)))
                Case Else
                    Throw New NotImplementedException("Unknown Controlling Item")

            End Select
            Dim y_int_as_analysis_set As Boolean = data_file.AnalysisSetManager.IsItemInCurrentAnalysisSet(entries_entry.CalculateSlopeIntercept)

            ' As for links, Nothing results are dropped while the rest keep their order.
            Do While list_circ_streams.Contains(Nothing)
                list_circ_streams.Remove(Nothing)
            Loop

            If Stream IsNot Nothing And list_circ_streams.Count > 0 Then
                Dim StreamGiveWay_Data As TRANSYTDataModel.TRANSYTData.TrafficStreamGiveWayData = Stream.GiveWayData
                Dim allmoves As TransytResults.AllMovements = StreamGiveWay_Data.AllMovements
                ' Opposition is set to apply to all traffic, a setting the link version does not
                ' write.
                StreamGiveWay_Data.OpposedTraffic.Value = TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic
                StreamGiveWay_Data.VisibilityRestricted.Value = False
                ' The intercept's per-hour value becomes a whole PCU flow through CInt, which
                ' rounds to the nearest integer with halves to even, e.g. 1234.5 gives 1234 and
                ' 1235.5 gives 1236.
                StreamGiveWay_Data.AllMovements.MaxFlowAtGiveWay.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(CInt(entries_entry.Intercept.Value.hour), Cpdm.Units.Kind.Hours)
                StreamGiveWay_Data.AllMovements.PercentageOpposed.Value = 100
                StreamGiveWay_Data.AllMovements.OpposedByConflict1Only.Value = 0

                If data_file.AnalysisSetManager.IsItemInCurrentAnalysisSet(StreamGiveWay_Data.AllMovements.MaxFlowAtGiveWay) = False And y_int_as_analysis_set = True Then
                    data_file.AnalysisSetManager.ActivateIndependence(StreamGiveWay_Data.AllMovements.MaxFlowAtGiveWay)
                    data_file.AnalysisSetManager.ActivateIndependence(StreamGiveWay_Data.AllMovements.MaxFlowAtGiveWayUnopposed)
                ElseIf data_file.AnalysisSetManager.IsItemInCurrentAnalysisSet(StreamGiveWay_Data.AllMovements.MaxFlowAtGiveWay) = True And y_int_as_analysis_set = False Then
                    data_file.AnalysisSetManager.SetDefault(StreamGiveWay_Data.AllMovements.MaxFlowAtGiveWay)
                    data_file.AnalysisSetManager.SetDefault(StreamGiveWay_Data.AllMovements.MaxFlowAtGiveWayUnopposed)
                End If

                ' Conflicts are created with the TrafficStream kind, which the loop keeps, and
                ' each refers to its circulating stream by display ID text rather than unique ID.
                Dim list_controlling_streams As List(Of IConflict) = GiveWayHelper.SetupAllMovementsConflicts(allmoves, list_circ_streams.Count, Translator.Translate("Roundabout Circulating"), ControllingTypeNode.ControllingKind.TrafficStream, data_file)
                For cont As Integer = 0 To list_circ_streams.Count - 1
                    list_controlling_streams(cont).ControllingType.Value = ControllingTypeNode.ControllingKind.TrafficStream
                    list_controlling_streams(cont).ControllingTrafficStream.Value = list_circ_streams(cont).DisplayID.ToString
                    list_controlling_streams(cont).PercentageOpposing.Value = 100
                    list_controlling_streams(cont).SlopeCoefficient.Value = entries_entry.Slope.Value
                    If data_file.AnalysisSetManager.IsItemInCurrentAnalysisSet(list_controlling_streams(cont).SlopeCoefficient) = False And y_int_as_analysis_set = True Then
                        data_file.AnalysisSetManager.ActivateIndependence(list_controlling_streams(cont).SlopeCoefficient)
                    ElseIf data_file.AnalysisSetManager.IsItemInCurrentAnalysisSet(list_controlling_streams(cont).SlopeCoefficient) = True And y_int_as_analysis_set = False Then
                        data_file.AnalysisSetManager.SetDefault(list_controlling_streams(cont).SlopeCoefficient)
                    End If
                Next
            End If
        End Sub

    End Class
End Namespace
