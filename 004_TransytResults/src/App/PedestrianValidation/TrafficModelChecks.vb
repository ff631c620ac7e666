' Passes the network data to whichever external simulation connectors are attached to the data
' file. Every message a connector returns becomes an error under "Traffic Model". Either
' connector, both or neither may be present; with neither, nothing is reported.
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults

Namespace App.PedestrianValidation
Friend Class TrafficModelChecks

#Region "Shared functions"
    Public Shared Sub ReportTrafficModelConnectors(ByVal listOfFailures As ValidationIssueCollector, ByVal dataFileTransyt As Global.TRANSYT.DataFileNS.DataFileTransyt)

        ' The traffic model setting is read only to place each issue: every connector message is
        ' attached to this setting's parent.
        Dim trafficmodel As MetaEnumerationTrafficModel = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel

        If dataFileTransyt.AimsunConnector IsNot Nothing Then
            For Each message In dataFileTransyt.AimsunConnector.ValidateConnection(dataFileTransyt.TransytData)
                listOfFailures.AddIssue(dataFileTransyt, ViewMode.Error2, String.Format(Localisation.Translator.Translate("Traffic Model")), message, "", trafficmodel.Parent)
            Next
        End If

        If dataFileTransyt.VissimConnector IsNot Nothing Then
            For Each message In dataFileTransyt.VissimConnector.ValidateNetwork(dataFileTransyt.TransytData)
                listOfFailures.AddIssue(dataFileTransyt, ViewMode.Error2, String.Format(Localisation.Translator.Translate("Traffic Model")), message, "", trafficmodel.Parent)
            Next
        End If


    End Sub

#End Region

End Class
End Namespace
