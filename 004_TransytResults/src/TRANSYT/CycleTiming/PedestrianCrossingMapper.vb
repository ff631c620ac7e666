' Prepares the network's pedestrian crossings for modelling. It syncs the pedestrian link
' exclusion option and applies dispersal defaults. It then builds a two-way lookup of crossing
' connectors keyed by crossing ID and passes it to SetupCrossing for each crossing in turn.
Imports TRANSYTDataModel

Namespace Transyt.CycleTiming
    Partial Friend Class PedestrianCrossingMapper

        Public Shared Sub ApplyPedestrianCrossings(ByVal data_file As TRANSYT.DataFileNS.DataFileTransyt)
            ' Excluding pedestrian modelling also forces pedestrian links to be excluded; when it
            ' is not excluded, that option is left as it was.
            If data_file.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.ExcludePedestrianModelling.IsTrue Then
                data_file.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.ExcludePedestrianLinks.Value = True
            End If

            DispersalDefaults.ApplyDispersalDefaults(data_file)

            'Add crossing connectors to the crossings
            Dim crossing_connector_dictionary As New Dictionary(Of String, Dictionary(Of String, TRANSYTData.PedestrianCrossingConnector))
            ' Each connector is stored under both of its crossings, e.g. a connector joining A and
            ' B goes in as [A][B] and [B][A]. If several connectors join the same pair, the first
            ' one listed is kept, and a connector joining a crossing to itself is stored once.
            For Each ped_crossing_connector As TRANSYTData.PedestrianCrossingConnector In data_file.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors
                Dim crossing_1_str As String = ped_crossing_connector.PedestrianCrossing1.Value
                Dim crossing_2_str As String = ped_crossing_connector.PedestrianCrossing2.Value
                If crossing_connector_dictionary.ContainsKey(crossing_1_str) = False Then
                    crossing_connector_dictionary.Add(crossing_1_str, New Dictionary(Of String, TRANSYTData.PedestrianCrossingConnector))
                End If
                If crossing_connector_dictionary.ContainsKey(crossing_2_str) = False Then
                    crossing_connector_dictionary.Add(crossing_2_str, New Dictionary(Of String, TRANSYTData.PedestrianCrossingConnector))
                End If
                If crossing_connector_dictionary(crossing_1_str).ContainsKey(crossing_2_str) = False Then
                    crossing_connector_dictionary(crossing_1_str).Add(crossing_2_str, ped_crossing_connector)
                End If
                If crossing_connector_dictionary(crossing_2_str).ContainsKey(crossing_1_str) = False Then
                    crossing_connector_dictionary(crossing_2_str).Add(crossing_1_str, ped_crossing_connector)
                End If
            Next

            For Each ped_crossing As TRANSYTData.PedestrianCrossing In data_file.TransytData.Network.PedestrianCrossings.PedestrianCrossings
                SetupCrossing(data_file, ped_crossing, crossing_connector_dictionary)
            Next
        End Sub
    End Class
End Namespace
