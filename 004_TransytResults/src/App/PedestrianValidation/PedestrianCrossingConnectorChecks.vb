' Checks every pedestrian crossing connector in the network and reports errors to the issue
' collector in two cases: when either end's crossing side cannot be found, or when both ends
' resolve to sides of the same crossing. ValidateCrossingConnectors walks the network's connector
' list and hands each connector to ValidateConnector, which does the lookups and adds the issues.
' Nothing is returned; every result goes through the collector.
Namespace App.PedestrianValidation

Friend Class PedestrianCrossingConnectorChecks

    Public Shared Sub ValidateCrossingConnectors(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt)
        ' Connectors are checked independently, so one bad connector does not stop the rest from
        ' being reported.
        For Each pcc In dataFile.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors
            ValidateConnector(issues, dataFile, pcc)
        Next
    End Sub

    Private Shared Sub ValidateConnector(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal connector As TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector)
        ' Each end's stored value is wrapped as a PedestrianSideId and resolved against the
        ' network; Nothing means no matching side was found.
        Dim pedestrianCrossingSide1 = dataFile.TransytData.Network.FindPedestrianCrossingSide(New App.TransytHelpers.PedestrianSideId(connector.PedestrianCrossing1.Value))
        Dim pedestrianCrossingSide2 = dataFile.TransytData.Network.FindPedestrianCrossingSide(New App.TransytHelpers.PedestrianSideId(connector.PedestrianCrossing2.Value))

        ' The two missing-side checks are separate, so a connector with both ends unresolved gets
        ' two errors, each naming its own end's value.
        If pedestrianCrossingSide1 Is Nothing Then
            issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Pedestrian Crossing Connector Data"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Pedestrian Crossing Connector {0}: Pedestrian Crossing Side {1} is missing. (It should be of the form 1:2)"), DirectCast(connector, Framework.DataModel.IHasIndex).Index.Value, connector.PedestrianCrossing1.Value), "", connector)
        End If

        If pedestrianCrossingSide2 Is Nothing Then
            issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Pedestrian Crossing Connector Data"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Pedestrian Crossing Connector {0}: Pedestrian Crossing Side {1} is missing. (It should be of the form 1:2)"), DirectCast(connector, Framework.DataModel.IHasIndex).Index.Value, connector.PedestrianCrossing2.Value), "", connector)
        End If

        ' Parent is only read once both sides have resolved; sides with an equal Parent mean the
        ' connector loops back onto one crossing.
        If (pedestrianCrossingSide1 IsNot Nothing) And (pedestrianCrossingSide2 IsNot Nothing) AndAlso (pedestrianCrossingSide1.Parent.Equals(pedestrianCrossingSide2.Parent)) Then
            issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Pedestrian Crossing Connector Data"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Pedestrian Crossing Connector {0}: Both ends of this connector connect to the same pedestrian crossing?"), DirectCast(connector, Framework.DataModel.IHasIndex).Index.Value, connector.PedestrianCrossing1.Value), "", connector)
        End If
    End Sub

End Class

End Namespace
