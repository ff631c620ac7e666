' Checks the give-way conflict data of every give-way link and traffic stream in a data file, and
' records an error issue for each controlling reference that cannot be resolved or is not allowed.
' ValidateGiveWayControls walks all links, then every traffic stream of every arm. It hands each
' conflict to CheckConflict with a display label and the owner's own ID, so a conflict can be
' tested for pointing back at its owner. Links pass only a link ID and traffic streams only a
' stream ID, leaving the other Nothing. Results go only to the shared issue collector; the data
' file itself is not modified.
Namespace App.PedestrianValidation
Friend Class ControllingLinkValidator
    ''' <summary>
    ''' Issues are added in visiting order: all links first, then traffic streams arm by arm.
    ''' </summary>
    Public Shared Sub ValidateGiveWayControls(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt)
        For Each link As TRANSYTDataModel.TRANSYTData.Link In dataFile.TransytData.Network.Links.Links
            CheckLink(issues, dataFile, link)
        Next
        For Each arm As TRANSYTDataModel.TRANSYTData.Arm In dataFile.TransytData.Network.Arms.Arms
            For Each trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream In arm.TrafficStreams.TrafficStreams
                CheckTrafficStream(issues, dataFile, trafficStream)
            Next
        Next
    End Sub
    Private Shared Sub CheckLink(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal link As TRANSYTDataModel.TRANSYTData.Link)
        ' Links that are not give-way are skipped, so their conflict data is never inspected.
        If link.IsGiveWay.Value Then
            Dim linkGiveWayData As TRANSYTDataModel.TRANSYTData.LinkGiveWayData = link.GiveWayData
            ' The label is translated before the ID is inserted, so a translation must keep the
            ' {0} placeholder; for link 5 the English label reads "Link 5".
            Dim str As String = String.Format(Localisation.Translator.Translate("Link {0}"), link.UniqueID.Value)
            For Each conflict As TransytResults.IConflict In linkGiveWayData.Conflicts
                ' Passing Nothing for the traffic-stream ID makes CheckConflict skip its
                ' same-stream checks for link conflicts.
                CheckConflict(issues, dataFile, conflict, str, link.UniqueID.Value, Nothing)
            Next
        End If
    End Sub
    Private Shared Sub CheckTrafficStream(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream)
        If trafficStream.IsGiveWay.Value Then
            Dim giveWayData As TRANSYTDataModel.TRANSYTData.TrafficStreamGiveWayData = trafficStream.GiveWayData
            Dim str As String = String.Format(Localisation.Translator.Translate("Traffic Stream {0}"), trafficStream.DisplayID.ToString)
            ' The conflict list depends on the kind of opposed traffic. By movement, each movement
            ' has its own conflict list; for all traffic, the single AllMovements list is used.
            Select Case giveWayData.OpposedTraffic.Value
                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement
                    For Each movement As TRANSYTDataModel.TRANSYTData.Movement In giveWayData.Movements
                        For Each conflict As TransytResults.IConflict In movement.Conflicts
                            ' Conflicts from every movement share one label, so issues from
                            ' different movements of the same stream carry the same description.
                            CheckConflict(issues, dataFile, conflict, str, Nothing, trafficStream.DisplayID)
                        Next
                    Next
                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic
                    For Each conflict As TransytResults.IConflict In giveWayData.AllMovements.Conflicts
                        CheckConflict(issues, dataFile, conflict, str, Nothing, trafficStream.DisplayID)
                    Next
                Case Else
                    ' Any other opposed-traffic value aborts the whole validation with an
                    ' exception instead of recording an issue.
                    Throw New NotImplementedException("Unknown Enum Value")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Checks one conflict according to its controlling kind, adding Error2 issues under the
    ''' "Give-Way Data" heading, each tagged with the conflict. An early Return after an issue skips
    ''' the remaining checks for that conflict. For example, a missing controlling link skips the
    ''' same-link and major-link checks, because there is no link object to inspect.
    ''' </summary>
    Private Shared Sub CheckConflict(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal conflict As TransytResults.IConflict, ByVal description As String, ByVal ownLinkID As String, ByVal ownTrafficStreamID As App.TransytHelpers.ArmTrafficStreamId)
        Select Case conflict.ControllingType.Value
            Case TransytResults.ControllingTypeNode.ControllingKind.Link, TransytResults.ControllingTypeNode.ControllingKind.LinkShare
                Dim controllingLinkID As String = conflict.ControllingLink.Value
                ' Link and LinkShare both look up the controlling link by its stored ID string.
                Dim link As TRANSYTDataModel.TRANSYTData.Link = dataFile.TransytData.Network.FindLink(controllingLinkID)
                If link Is Nothing Then
                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("{0}: Controlling Link {1} is missing."), description, controllingLinkID), "", conflict)
                    Return
                End If
                ' This check does not return, so the LinkShare test below still runs for the same
                ' conflict.
                If ownLinkID IsNot Nothing AndAlso controllingLinkID = ownLinkID Then
                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("{0}: Controlling Link cannot refer to link {1} as it is the same link."), description, controllingLinkID), "", conflict)
                End If
                ' Only the LinkShare kind is tested here: a found link whose MajorLinkObj is set
                ' is reported as a minor link. The plain Link kind never reaches this issue.
                If conflict.ControllingType.Value = TransytResults.ControllingTypeNode.ControllingKind.LinkShare AndAlso link.MajorLinkObj IsNot Nothing Then
                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("{0}: Controlling Link {1} is a minor link, Controlling Links must be major links."), description, link.UniqueID.Value), "", conflict)
                    Return
                End If
            Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStream
                Dim controllingTrafficStreamID As String = conflict.ControllingTrafficStream.Value
                ' The stored string is parsed into an ArmTrafficStreamId for the lookup. The raw
                ' string is kept for the missing-stream message, so the message shows exactly what
                ' was stored.
                Dim trafficStreamID As New App.TransytHelpers.ArmTrafficStreamId(controllingTrafficStreamID)
                Dim trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream = dataFile.TransytData.Network.FindTrafficStream(trafficStreamID)
                If trafficStream Is Nothing Then
                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("{0}: GControlling Traffic Stream {1} is missing."), description, controllingTrafficStreamID), "", conflict)
                    Return
                End If
                ' IDs are compared by their ToString forms, so two separately built ID objects for
                ' the same stream still match. Only traffic-stream owners pass a non-Nothing ID.
                If ownTrafficStreamID IsNot Nothing AndAlso trafficStreamID.ToString = ownTrafficStreamID.ToString Then
                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("{0}: Controlling Traffic Stream cannot refer to Traffic Stream {1} as it is the same Traffic Stream."), description, trafficStreamID.ToString), "", conflict)
                    Return
                End If
            Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStreamMovement
                Dim controllingTrafficStreamFromID As String = conflict.ControllingFromTrafficStream.Value
                Dim controllingTrafficStreamToID As String = conflict.ControllingToTrafficStream.Value
                Dim trafficStreamFromID As New App.TransytHelpers.ArmTrafficStreamId(controllingTrafficStreamFromID)
                Dim trafficStreamToID As New App.TransytHelpers.ArmTrafficStreamId(controllingTrafficStreamToID)
                ' Both ends are looked up before any check, so a missing From and a missing To can
                ' each be reported for the same conflict.
                Dim controllingTrafficStreamFrom As TRANSYTDataModel.TRANSYTData.TrafficStream = dataFile.TransytData.Network.FindTrafficStream(trafficStreamFromID)
                Dim controllingTrafficStreamTo As TRANSYTDataModel.TRANSYTData.TrafficStream = dataFile.TransytData.Network.FindTrafficStream(trafficStreamToID)
                If controllingTrafficStreamFrom Is Nothing Then
                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("{0}: Controlling From Traffic Stream {1} is missing."), description, controllingTrafficStreamFromID), "", conflict)
                End If
                ' Only the From end is compared with the owner's own stream.
                If ownTrafficStreamID IsNot Nothing AndAlso trafficStreamFromID.ToString = ownTrafficStreamID.ToString Then
                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("{0}: Controlling Traffic Stream cannot refer to {1} as it is the same Traffic Stream."), description, trafficStreamFromID.ToString), "", conflict)
                End If
                If controllingTrafficStreamTo Is Nothing Then
                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("{0}: Controlling To Traffic Stream {1} is missing."), description, controllingTrafficStreamToID), "", conflict)
                    ' A missing To end returns here, so the cycle-time comparison runs only when
                    ' the To stream exists.
                    Return
                Else
                    ' Cycle times are compared only when both ends were found, so a missing From
                    ' skips the comparison. For example, From at 90 and To at 60 adds one issue
                    ' naming both values.
                    If controllingTrafficStreamTo IsNot Nothing AndAlso controllingTrafficStreamFrom IsNot Nothing Then
                        Dim cycleTimeFrom As Integer = controllingTrafficStreamFrom.Modelling.Advanced.CycleTime.Value
                        Dim cycleTimeTo As Integer = controllingTrafficStreamTo.Modelling.Advanced.CycleTime.Value
                        If cycleTimeFrom <> cycleTimeTo Then
                            issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("{0}: Controlling From Traffic Stream {1} is running cycle time {2} but Controlling To Traffic Stream {3} is running cycle time {4}."), New Object() {description, trafficStreamFromID.ToString, cycleTimeFrom.ToString, controllingTrafficStreamToID.ToString, cycleTimeTo.ToString}), "", conflict)
                            Return
                        End If
                    End If
                End If
            Case Else
                ' An unknown controlling kind throws, which stops validation of all remaining
                ' conflicts, links and streams.
                Throw New NotImplementedException("Unknown Control Type")
        End Select
    End Sub
End Class
End Namespace
