Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace App.Transyt.Filters

''' <summary>
''' Give-way links calibrated by RR67 hide their maximum give-way flows from the user; their
''' unopposed maximum is the link's saturation flow, the flow that leaves while nothing opposes it.
''' </summary>
Friend Class GiveWayFlowUpdater

    Public Shared Sub UpdateMaxFlowUnopposed(ByVal dataFile As DataFileTransyt)
        For Each link As Link In dataFile.TransytData.Network.Links.Links
            If link.IsGiveWay.Value AndAlso link.GiveWayData.UseRR67.Value AndAlso link.HasRestrictedFlow.Value Then
                link.GiveWayData.MaxFlowAtGiveWayUnopposed.Value = link.SaturationFlow.Value
            End If
        Next
    End Sub

End Class
End Namespace
