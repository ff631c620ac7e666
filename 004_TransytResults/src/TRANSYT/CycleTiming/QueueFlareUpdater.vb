' Recomputes the effective storage of each queue-probability flare on links and on arm traffic
' streams, then turns on the quick-flares option if either collection holds any flare.
Imports App.RouteCreation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace Transyt.CycleTiming
Friend Class QueueFlareUpdater
    Public Shared Sub UpdateQueueFlareStorage(dataFile As DataFileTransyt)
        Dim flag As Boolean = False
        For Each link As Link In dataFile.TransytData.Network.Links.Links
            For Each flare As LinkFlaresFlare In link.Flares.Flares
                ' flag is set for every flare, including those skipped below. Quick flares are
                ' enabled whenever any flare exists.
                flag = True
                ' Flares not using queue probability keep whatever EffectiveStorage they already
                ' had.
                If Not (flare.UseQueProb.Value) Then Continue For
                ' PercentageOfTraffic is a percent, e.g. 25 is passed as 0.25.
                flare.EffectiveStorage.Value = QueueStorageCalculator.ExpectedFlareStorage(flare.MaximumVehicles.Value, flare.PercentageOfTraffic.Value / 100)
            Next
        Next
        ' Flares on arm traffic streams get the same test and calculation as link flares.
        For Each arm As Arm In dataFile.TransytData.Network.Arms.Arms
            For Each stream As TrafficStream In arm.TrafficStreams.TrafficStreams
                For Each streamFlare As TrafficStreamFlaresFlare In stream.Flares.Flares
                    flag = True
                    If Not (streamFlare.UseQueProb.Value) Then Continue For
                    streamFlare.EffectiveStorage.Value = QueueStorageCalculator.ExpectedFlareStorage(streamFlare.MaximumVehicles.Value, streamFlare.PercentageOfTraffic.Value / 100)
                Next
            Next
        Next

        ' If no link or stream has a flare, EnableQuickFlares keeps its previous value rather than
        ' being set to False.
        If flag Then
            dataFile.TransytData.Options.ModelAndResults.EnableQuickFlares.Value = True
        End If

    End Sub
End Class
End Namespace
