' Adds information notices when traffic options differ from their neutral values. These cover
' vehicle, pedestrian or cruise scaling factors other than 100 percent, and link stop or delay
' weightings that are switched off. The checks are independent, so one call can add anywhere from
' zero to five notices. All of them use the Information level, not Warning or Error2.
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults
Imports TransytResults
Imports DataTypes

Namespace App.PedestrianValidation
Friend Class TrafficOptionsChecks
#Region "Shared functions"
    Public Shared Sub ReportTrafficOptions(ByVal listOfFailures As ValidationIssueCollector, ByVal dataFileTransyt As Global.TRANSYT.DataFileNS.DataFileTransyt)

        Dim vehicleScaling As TrafficOptionsSection = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions

        ' The scaling factors are integers compared with 100. For example, a vehicle factor of 90
        ' (or 110) adds a notice with "current value: 90". The three scaling notices are attached
        ' to the traffic options section itself.
        Dim vehicleScalingFactor As Integer = vehicleScaling.VehicleFlowScalingFactor.Value
        If vehicleScalingFactor <> 100 Then
            'MSG-22001 Data Integrity - Vehicular Downscaling
            listOfFailures.AddIssue(dataFileTransyt, ViewMode.Information, String.Format(Localisation.Translator.Translate("Traffic Options")), String.Format(Localisation.Translator.Translate("Flow scaling factor for Vehicles is not set to 100% (current value: {0})"), vehicleScalingFactor), "", vehicleScaling)
        End If

        Dim pedScalingFactor As Integer = vehicleScaling.PedestrianFlowScalingFactor.Value
        If pedScalingFactor <> 100 Then
            'MSG-ML-36 Data Integrity
            listOfFailures.AddIssue(dataFileTransyt, ViewMode.Information, String.Format(Localisation.Translator.Translate("Traffic Options")), String.Format(Localisation.Translator.Translate("Flow scaling factor for Pedestrians is not set to 100% (current value: {0})"), pedScalingFactor), "", vehicleScaling)
        End If

        Dim cruiseScalingFactor As Integer = vehicleScaling.Advanced.CruiseScalingFactor.Value
        If cruiseScalingFactor <> 100 Then
            'MSG-ML-36 Data Integrity
            listOfFailures.AddIssue(dataFileTransyt, ViewMode.Information, String.Format(Localisation.Translator.Translate("Traffic Options")), String.Format(Localisation.Translator.Translate("Cruise scaling factor is not set to 100% (current value: {0})"), cruiseScalingFactor), "", vehicleScaling)
        End If

        ' When the flag is False, the message tells the user that every stop weighting is taken as
        ' 100 percent. This notice is filed under "Link Options" and attached to the flag's
        ' parent, not to the traffic options section used by the scaling notices.
        Dim UseLinkStopWeightings As BoolDataItem = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.UseLinkStopWeightings
        If Not UseLinkStopWeightings.Value Then
            ' MSG-ML-36 Data Integrity
            listOfFailures.AddIssue(dataFileTransyt, ViewMode.Information, String.Format(Localisation.Translator.Translate("Link Options")), String.Format(Localisation.Translator.Translate("Stop Weightings for individual links are NOT in use. All Stop Weightings are assumed to be 100%")), "", UseLinkStopWeightings.Parent)
        End If

        ' Same rule as the stop weighting flag, applied to delay weightings. Both notices can
        ' appear together.
        Dim UseLinkDelayWeightings As BoolDataItem = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.UseLinkDelayWeightings
        If Not UseLinkDelayWeightings.Value Then
            ' MSG-ML-36 Data Integrity
            listOfFailures.AddIssue(dataFileTransyt, ViewMode.Information, String.Format(Localisation.Translator.Translate("Link Options")), String.Format(Localisation.Translator.Translate("Delay Weightings for individual links are NOT in use. All Delay Weightings are assumed to be 100%")), "", UseLinkDelayWeightings.Parent)
        End If

    End Sub
#End Region

End Class
End Namespace
