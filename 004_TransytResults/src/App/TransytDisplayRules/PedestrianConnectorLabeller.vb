' Replaces the report heading of a pedestrian crossing connector with a label naming both
' crossings it joins. Each crossing value passes through
' TransytOutlineRules.ReplaceBlankWithQuestionMark first, and the previous heading text is
' discarded. Sections for any other item are returned unchanged.
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataFileNS
Imports Core
Imports DataEditorFields
Imports OutlineRulesApp

Namespace App.TransytDisplayRules
    Class PedestrianConnectorLabeller

        Shared Function LabelPedestrianConnector(ByVal dataFile As DataFile, ByVal connector As PedestrianCrossingConnector, ByVal item As IModelObject, ByVal section As ReportSection) As ReportSection

            If TypeOf item Is PedestrianCrossingConnector Then
                section.Heading = String.Format(Localisation.Translator.Translate("Pedestrian Crossing Connector {0} <--> {1}"), TransytOutlineRules.ReplaceBlankWithQuestionMark(connector.PedestrianCrossing1.Value), TransytOutlineRules.ReplaceBlankWithQuestionMark(connector.PedestrianCrossing2.Value))
            End If


            Return section
        End Function
    End Class
End Namespace
