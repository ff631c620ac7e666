Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel
Imports ValidationResults

Namespace TRANSYT.FileValidation.Validators
Partial Public Class ValidatorTrafficNodes

    ''' <summary>
    ''' The link rule applied to arms: an arm with no traffic node is reported (as Info) only when
    ''' one of its streams has downstream objects and is not an OD exit; a node ID that resolves to
    ''' no node is a Warning.
    ''' </summary>
    Private Shared Sub validateArms(errors As ValidationIssueCollector, dataFile As DataFileTransyt, downstreamExits As List(Of String))
        For Each arm As TRANSYTData.Arm In dataFile.TransytData.Network.Arms.Arms
            Dim armId As String = DirectCast(arm, Core.IUniquelyIdentified).UniqueID.Value
            If arm.TrafficNode.Value = "" Then
                Dim hasDownstream As Boolean = arm.TrafficStreams.TrafficStreams.Any(Function(stream) stream.DownstreamObj.Count > 0 AndAlso Not downstreamExits.Contains(stream.DisplayID.ToString()))
                If hasDownstream Then
                    errors.AddIssue(dataFile, ViewMode.Information,
                                   String.Format(Translator.Translate("Arm Data")),
                                   String.Format(Translator.Translate("Arm {0} does not specify a traffic node."), armId),
                                   "", arm)
                End If
            ElseIf arm.TrafficNodeObj Is Nothing Then
                errors.AddIssue(dataFile, ViewMode.Warning,
                               String.Format(Translator.Translate("Arm Data")),
                               String.Format(Translator.Translate("Arm {0}: Traffic Node ID {1} is missing."), armId, arm.TrafficNode.Value),
                               "", arm)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A crossing may stand alone, so only a traffic node ID that resolves to no node is reported,
    ''' as a Warning.
    ''' </summary>
    Private Shared Sub validatePedestrianCrossing(errors As ValidationIssueCollector, dataFile As DataFileTransyt, pedCrossing As TRANSYTData.PedestrianCrossing)
        If pedCrossing.TrafficNode.Value <> "" AndAlso dataFile.TransytData.Network.GetTrafficNode(pedCrossing.TrafficNode.Value) Is Nothing Then
            errors.AddIssue(dataFile, ViewMode.Warning,
                           String.Format(Translator.Translate("Pedestrian Crossing Data")),
                           String.Format(Translator.Translate("Pedestrian Crossing {0}: Traffic Node ID {1} is missing."), pedCrossing.UniqueID.Value, pedCrossing.TrafficNode.Value),
                           "", pedCrossing)
        End If
    End Sub

End Class
End Namespace
