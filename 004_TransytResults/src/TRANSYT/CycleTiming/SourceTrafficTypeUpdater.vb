' Copies each link's traffic type down to its entry and all its sources. Links set to BySource, or
' to any type not tested here, keep whatever source traffic types their entry and sources already
' hold, so per-source settings survive only on those links.
Imports TransytResults
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace Transyt.CycleTiming
    Friend Class SourceTrafficTypeUpdater

        Public Shared Sub ApplySourceTrafficTypes(dataFile As DataFileTransyt)
            Dim linkTrafficType As LinkTrafficTypeSetting.TrafficType

            For Each link As Link In dataFile.TransytData.Network.Links.Links
                ' The type is read once per link; each matched branch sets the entry first and
                ' then every source, so afterwards all sources of such a link share the entry's
                ' type.
                linkTrafficType = link.TrafficType.Value
                If linkTrafficType = LinkTrafficTypeSetting.TrafficType.Normal Then
                    link.Sources.Entry.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal
                    For Each source As LinkSourcesSource In link.Sources.Sources
                        source.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal
                    Next
                ElseIf linkTrafficType = LinkTrafficTypeSetting.TrafficType.Bus Then
                    ' Bus and Tram map to the plural Buses and Trams values, while Normal and
                    ' Pedestrian keep the same name on both sides.
                    link.Sources.Entry.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                    For Each busSource As LinkSourcesSource In link.Sources.Sources
                        busSource.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                    Next
                ElseIf linkTrafficType = LinkTrafficTypeSetting.TrafficType.Tram Then
                    link.Sources.Entry.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams
                    For Each tramSource As LinkSourcesSource In link.Sources.Sources
                        tramSource.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams
                    Next
                ElseIf linkTrafficType = LinkTrafficTypeSetting.TrafficType.Pedestrian Then
                    link.Sources.Entry.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Pedestrian
                    For Each pedestrianSource As LinkSourcesSource In link.Sources.Sources
                        pedestrianSource.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Pedestrian
                    Next
                ElseIf linkTrafficType = LinkTrafficTypeSetting.TrafficType.BySource Then

                End If
            Next
        End Sub
    End Class
End Namespace
