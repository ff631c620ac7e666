' Runs the controlling-item checks across the whole network. Each link, then each traffic stream
' of every arm, goes to a shared validator, and then each pedestrian crossing goes to the crossing
' signal checks. All three report into the same issue collector.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace App.PedestrianValidation
Friend Class ControllingItemsValidator

    Public Shared Sub ValidateControllingItems(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        For Each currentLink As Link In dataFile.TransytData.Network.Links.Links
            Global.TRANSYT.FileValidation.Validators.ValidatorSignalsControllingItemsExistLink.Validate(issues, dataFile, currentLink)
        Next

        ' Traffic streams are reached only through their arm, so they are checked arm by arm, in
        ' arm order.
        For Each currentArm As Arm In dataFile.TransytData.Network.Arms.Arms
            For Each stream As TrafficStream In currentArm.TrafficStreams.TrafficStreams
                Global.TRANSYT.FileValidation.Validators.ValidatorSignalsControllingItemsExistTrafficStream.Validate(issues, dataFile, stream)
            Next
        Next

        For Each crossing As PedestrianCrossing In dataFile.TransytData.Network.PedestrianCrossings.PedestrianCrossings
            PedestrianCrossingSignalChecks.ValidateCrossingSignals(issues, dataFile, crossing)
        Next
    End Sub

End Class
End Namespace
