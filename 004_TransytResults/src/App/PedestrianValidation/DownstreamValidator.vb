' Checks that each give-way-by-movement traffic stream has movements that match its downstream
' traffic streams one to one, and that those downstream streams run its cycle time.
' CheckDownstreamTrafficStreams visits every traffic stream of every arm. CheckTrafficStream
' resolves each movement's destination ID to a stream and collects the stream's downstream traffic
' streams. It then compares the two sets in both directions, adding Error2 issues to the shared
' collector. Streams that are not give-way, or that are opposed by all traffic, produce no issues
' here.
Imports App.TransytHelpers
Namespace App.PedestrianValidation
Friend Class DownstreamValidator
    Public Shared Sub CheckDownstreamTrafficStreams(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt)
        For Each arm As TRANSYTDataModel.TRANSYTData.Arm In dataFile.TransytData.Network.Arms.Arms
            For Each trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream In arm.TrafficStreams.TrafficStreams
                CheckTrafficStream(issues, dataFile, trafficStream)
            Next trafficStream
        Next arm
    End Sub
    Private Shared Sub CheckTrafficStream(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream)
        If trafficStream.IsGiveWay.Value Then
            Dim trafficStreamGiveWayData As TRANSYTDataModel.TRANSYTData.TrafficStreamGiveWayData = trafficStream.GiveWayData
            ' Only the by-movement case is checked, since all-traffic give-way has no
            ' per-destination movements to match.
            If trafficStreamGiveWayData.OpposedTraffic.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement Then
                Dim downStreams As New List(Of TRANSYTDataModel.TRANSYTData.TrafficStream)
                ' Maps each movement to its resolved destination stream, or to Nothing where the
                ' ID matches no stream. Because keys are movements, two movements with the same
                ' destination are both kept.
                Dim movementFroms As New Dictionary(Of TRANSYTDataModel.TRANSYTData.Movement, TRANSYTDataModel.TRANSYTData.TrafficStream)
                For Each movement As TRANSYTDataModel.TRANSYTData.Movement In trafficStreamGiveWayData.Movements
                    Dim trafficStreamIDTo As ArmTrafficStreamId = Nothing
                    Dim trafficStreamTo As TRANSYTDataModel.TRANSYTData.TrafficStream = Nothing
                    Dim destinationTrafficStreamID As String = movement.DestinationTrafficStream.Value
                    trafficStreamIDTo = New ArmTrafficStreamId(destinationTrafficStreamID)
                    trafficStreamTo = dataFile.TransytData.Network.FindTrafficStream(trafficStreamIDTo)
                    ' Dictionary.Add throws if the same movement object appears twice in
                    ' Movements.
                    movementFroms.Add(movement, trafficStreamTo)
                Next movement
                Dim hasContradictingLink As Boolean = False
                ' Any downstream link makes by-movement give-way invalid, and only one issue is
                ' raised however many links there are.
                If trafficStream.DownstreamLinkObjs.Count > 0 Then
                    hasContradictingLink = True
                End If
                For Each downStreamItem In trafficStream.DownstreamTrafficStreamObjs
                    Dim downSteam As TRANSYTDataModel.TRANSYTData.TrafficStream = downStreamItem.DownstreamObj
                    downStreams.Add(downSteam)
                Next downStreamItem
                If hasContradictingLink Then
                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("Traffic Stream {0}: Give-Way By Movement requires all downstream items to be Traffic Streams."), trafficStream.DisplayID.ToString), "", trafficStream)
                End If
                '' Checking if all movements have traffic streams
                For Each kvp As KeyValuePair(Of TRANSYTDataModel.TRANSYTData.Movement, TRANSYTDataModel.TRANSYTData.TrafficStream) In movementFroms
                    If kvp.Value Is Nothing Then
                        issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("Traffic Stream {0}: Movement {1} Traffic Stream is missing."), trafficStream.DisplayID.ToString, kvp.Key.DestinationTrafficStream.Value), "", kvp.Key)
                    Else
                        ' A destination that resolves but is not among the stream's downstream
                        ' traffic streams is reported against the movement, using the
                        ' destination's display ID.
                        If Not downStreams.Contains(kvp.Value) Then
                            issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("Traffic Stream {0}: Movement {1} Traffic Stream is not a downstream to this Traffic Stream."), trafficStream.DisplayID.ToString, kvp.Value.DisplayID.ToString), "", kvp.Key)
                        End If
                    End If
                Next kvp
                '' Checking if all downstream items of this traffic stream have movements
                For Each downstream As TRANSYTDataModel.TRANSYTData.TrafficStream In downStreams
                    ' This is the reverse direction: each downstream stream needs at least one
                    ' movement aimed at it, otherwise an issue is tagged on the upstream stream.
                    ' ContainsValue scans every value, so its cost grows with the number of
                    ' movements.
                    If Not movementFroms.ContainsValue(downstream) Then
                        issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("Traffic Stream {0}: Destination Traffic Stream {1} does not have a valid Give-Way Movement."), trafficStream.DisplayID.ToString, downstream.DisplayID.ToString), "", trafficStream)
                    End If
                    ' Cycle time is checked for every downstream stream, including ones already
                    ' reported as lacking a movement. For example, an upstream stream at 90 with a
                    ' downstream stream at 120 adds an issue that names the downstream stream
                    ' first.
                    If downstream.Modelling.Advanced.CycleTime.Value <> trafficStream.Modelling.Advanced.CycleTime.Value Then
                        issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("Traffic Stream {0} is running cycle time {1} but its immediate upstream Traffic Stream {2} is running cycle time {3}."), New Object() {downstream.DisplayID.ToString, downstream.Modelling.Advanced.CycleTime.Value, trafficStream.DisplayID.ToString, trafficStream.Modelling.Advanced.CycleTime.Value}), "", trafficStream)
                    End If
                Next downstream
            End If
        End If
    End Sub
End Class
End Namespace
