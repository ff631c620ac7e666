' Makes every link that has a major link mirror that major link's settings, copying values field
' by field from the major link onto the dependent link in the loaded data file. Basic, signal,
' modelling, cycle time and give-way fields are always copied. The detailed give-way values and
' the list of give-way conflicts are copied only when the dependent link is flagged as the same as
' its major link. In that case the conflict list is first resized to the major link's length
' through the generic data-model add and remove helpers, then copied entry by entry by position.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Utilities

Namespace Transyt.CycleTiming
Friend Class LinkDataCopier

    ''' <summary>
    ''' Works in place on the data file's link objects and returns nothing. Links are visited in
    ''' collection order, and each one reads its major link's current values. So if link A's major
    ''' link is B, B's major link is C, and A comes first, A receives B's values from before B is
    ''' updated from C.
    ''' </summary>
    Public Shared Sub CopyMajorLinkData(ByVal dataFileTransyt As DataFileTransyt)

        For Each lnk As Link In dataFileTransyt.TransytData.Network.Links.Links

            Dim MajorLink As Link = lnk.MajorLinkObj
            ' Links without a major link are skipped and keep their own values.
            If MajorLink Is Nothing Then Continue For
            'get the major link information
            'Basic
            lnk.TrafficNode.Value = MajorLink.TrafficNode.Value
            lnk.HasRestrictedFlow.Value = MajorLink.HasRestrictedFlow.Value
            lnk.SaturationFlow.Value = MajorLink.SaturationFlow.Value
            lnk.CellSaturationFlow.Value = MajorLink.CellSaturationFlow.Value
            'Signals
            lnk.IsSignalControlled.Value = MajorLink.IsSignalControlled.Value
            lnk.Signals.ControllerStream.Value = MajorLink.Signals.ControllerStream.Value
            lnk.Signals.Phase.Value = MajorLink.Signals.Phase.Value
            lnk.Signals.Phase2Enabled.Value = MajorLink.Signals.Phase2Enabled.Value
            lnk.Signals.Phase2.Value = MajorLink.Signals.Phase2.Value
            'Modelling
            lnk.Modelling.HasQueueLimit.Value = MajorLink.Modelling.HasQueueLimit.Value
            lnk.Modelling.QueueLimit.Value = MajorLink.Modelling.QueueLimit.Value
            lnk.Modelling.HasQueueLimit.Value = MajorLink.Modelling.HasQueueLimit.Value
            lnk.Modelling.MaxQueueStorage.Value = MajorLink.Modelling.MaxQueueStorage.Value
            'Advanced
            lnk.Modelling.Advanced.InitialQueue.Value = MajorLink.Modelling.Advanced.InitialQueue.Value
            lnk.Modelling.Advanced.AutoCycleTime.Value = MajorLink.Modelling.Advanced.AutoCycleTime.Value
            lnk.Modelling.Advanced.CycleTimeControllerStream.Value = MajorLink.Modelling.Advanced.CycleTimeControllerStream.Value
            lnk.Modelling.Advanced.CycleTime.Value = MajorLink.Modelling.Advanced.CycleTime.Value
            'Give Way
            lnk.IsGiveWay.Value = MajorLink.IsGiveWay.Value
            lnk.GiveWayData.UseRR67.Value = MajorLink.GiveWayData.UseRR67.Value
            lnk.FirstDetectorLocation.Value = MajorLink.FirstDetectorLocation.Value
            'Cleanup the uncover links specifically.  Not a big deal because they just need to be setup the same as their major link. 
            If lnk.GiveWayData.SameAsMajorLink.Value = True Then
                lnk.GiveWayData.MaxCongestedCapacity.Value = MajorLink.GiveWayData.MaxCongestedCapacity.Value
                lnk.GiveWayData.MaxFlowAtGiveWay.Value = MajorLink.GiveWayData.MaxFlowAtGiveWay.Value
                lnk.GiveWayData.MaxFlowAtGiveWayUnopposed.Value = MajorLink.GiveWayData.MaxFlowAtGiveWayUnopposed.Value
                lnk.GiveWayData.NumberOfStorageSpaces.Value = MajorLink.GiveWayData.NumberOfStorageSpaces.Value
                lnk.GiveWayData.OpposedByConflict1Only.Value = MajorLink.GiveWayData.OpposedByConflict1Only.Value
                lnk.GiveWayData.PercentageOpposed.Value = MajorLink.GiveWayData.PercentageOpposed.Value
                lnk.GiveWayData.RadiusOfTurn.Value = MajorLink.GiveWayData.RadiusOfTurn.Value
                lnk.GiveWayData.UseRR67.Value = MajorLink.GiveWayData.UseRR67.Value
                lnk.GiveWayData.VisibilityRestricted.Value = MajorLink.GiveWayData.VisibilityRestricted.Value
                lnk.GiveWayData.VisibilityRestrictedBy.Value = MajorLink.GiveWayData.VisibilityRestrictedBy.Value
                lnk.GiveWayData.VisibilityRestrictedByLink.Value = MajorLink.GiveWayData.VisibilityRestrictedByLink.Value
                lnk.GiveWayData.VisibilityRestrictedByTrafficStream.Value = MajorLink.GiveWayData.VisibilityRestrictedByTrafficStream.Value

                ' The counts must match first because the copy loop below pairs conflicts by index
                ' and reads the major link's entry at every index of the dependent list.
                If lnk.GiveWayData.Conflicts.Count <> MajorLink.GiveWayData.Conflicts.Count Then
                    'Need to add the same number of conflicts as the major link.  
                    While lnk.GiveWayData.Conflicts.Count > MajorLink.GiveWayData.Conflicts.Count
                        ' Surplus conflicts are removed from the front, so the ones kept are the
                        ' last entries, and they are all overwritten below. Example: the dependent
                        ' link has 3 and the major link has 1; two removals leave the old third
                        ' entry at index 0.
                        DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFileTransyt, lnk.GiveWayData.Conflicts.Item(0), True)
                    End While
                    While lnk.GiveWayData.Conflicts.Count < MajorLink.GiveWayData.Conflicts.Count
                        ' This loop runs only when the major link has more conflicts than the
                        ' dependent link, so the major list has at least one entry and Item(0)
                        ' exists. Its schema is the template for each new node created under the
                        ' dependent link's give-way data.
                        DataModelUtilities.UtilDataModelGenericModification.AddNode(dataFileTransyt, DataModelUtilities.UtilDataModelGenericModification.CreateNode(lnk.GiveWayData, MajorLink.GiveWayData.Conflicts.Item(0).Schema), True, False, False, True, Nothing)
                    End While
                End If
                ' After resizing both lists have the same length, so idx is valid in each. With
                ' zero conflicts on both links the body does not run.
                For idx = 0 To lnk.GiveWayData.Conflicts.Count - 1
                    Dim linkConflict As LinkGiveWayDataConflict = lnk.GiveWayData.Conflicts.Item(idx)
                    Dim majorLinkConflcit As LinkGiveWayDataConflict = MajorLink.GiveWayData.Conflicts.Item(idx)
                    'Set all the conflict properties equal to the major link conflicts properties
                    linkConflict.Description.Value = majorLinkConflcit.Description.Value
                    linkConflict.ControllingType.Value = majorLinkConflcit.ControllingType.Value
                    linkConflict.ControllingLink.Value = majorLinkConflcit.ControllingLink.Value
                    linkConflict.ControllingTrafficStream.Value = majorLinkConflcit.ControllingTrafficStream.Value
                    linkConflict.ControllingFromTrafficStream.Value = majorLinkConflcit.ControllingFromTrafficStream.Value
                    linkConflict.ControllingToTrafficStream.Value = majorLinkConflcit.ControllingToTrafficStream.Value
                    linkConflict.PercentageOpposing.Value = majorLinkConflcit.PercentageOpposing.Value
                    linkConflict.SlopeCoefficient.Value = majorLinkConflcit.SlopeCoefficient.Value
                    linkConflict.UpstreamSignalsVisible.Value = majorLinkConflcit.UpstreamSignalsVisible.Value
                    linkConflict.ConflictShift.Value = majorLinkConflcit.ConflictShift.Value
                    linkConflict.ConflictDuration.Value = majorLinkConflcit.ConflictDuration.Value

                Next
            End If
        Next

    End Sub

End Class
End Namespace
