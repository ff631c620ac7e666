' Warns when network timings restrict cycle times to SCOOT values but the network cycle time is
' not one of the fifteen listed values. The warning is attached to the network timings object.
' Nothing is checked when the restriction is off.
Imports Localisation
Imports TRANSYT.DataFileNS

Namespace App.PedestrianValidation
Friend Class RestrictedCycleTimeValidator

    Public Shared Sub ValidateRestrictedCycleTimes(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        ' For example, with the option ticked, a cycle time of 90 gives the warning and 88 does
        ' not.
        If dataFile.TransytData.Network.NetworkOptions.NetworkTimings.RestrictToSCOOTCycleTimes.Value AndAlso Not New List(Of Integer)(New Integer() {32, 36, 40, 44, 48, 52, 56, 60, 64, 72, 80, 88, 96, 112, 120}).Contains(dataFile.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value) Then
            issues.AddIssue(dataFile, ValidationResults.ViewMode.Warning, String.Format(Translator.Translate("Network Timings"), New Object(-1) {}), String.Format(Translator.Translate("Network cycle time has been restricted. Please enter valid SCOOT cycle time or untick the restrict cycle time option."), New Object(-1) {}), "", dataFile.TransytData.Network.NetworkOptions.NetworkTimings)
        End If
    End Sub

End Class
End Namespace
