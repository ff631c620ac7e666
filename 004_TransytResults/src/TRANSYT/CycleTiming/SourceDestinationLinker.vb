' Fills in the destination of every link source and traffic stream source from the link or stream
' that owns it, so each source names where it leads.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace Transyt.CycleTiming
Friend Class SourceDestinationLinker

    Public Shared Sub LinkSourcesToDestinations(dataFile As DataFileTransyt)

        ' add link to every link source
        For Each link As Link In dataFile.TransytData.Network.Links.Links
            For Each linkSourcesSource As LinkSourcesSource In link.Sources.Sources
                linkSourcesSource.DestinationLink.Value = link.UniqueID.Value
            Next
        Next

        ' add trafficstream to every trafficstream source
        For Each arm As Arm In dataFile.TransytData.Network.Arms.Arms
            For Each stream As TrafficStream In arm.TrafficStreams.TrafficStreams
                For Each streamSource As TrafficStreamSourcesSource In stream.Sources.Sources
                    ' Streams are named by their DisplayID string, the same form SyncMovements
                    ' compares movement destinations against.
                    streamSource.DestinationTrafficStream.Value = stream.DisplayID.ToString()
                Next
            Next
        Next

    End Sub

End Class
End Namespace
