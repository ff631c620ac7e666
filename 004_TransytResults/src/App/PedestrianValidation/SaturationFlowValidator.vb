' Raises give-way warnings for a TRANSYT data file, checking every link first and then every
' traffic stream of every arm. CheckSaturationFlows walks the network and hands each give-way
' record to one of three checkers, one per record kind: a link's data, a stream's per-movement
' records, or a stream's single all-traffic record. Each checker call adds up to two warnings to
' the shared issue collector: one for a zero opposed maximum flow, and one for an opposed flow not
' below the unopposed flow. The second warning needs a signal-controlled owner and is dropped as
' soon as any conflict's controller is found and is not signal controlled. Nothing is returned;
' results exist only as entries added to the collector.
Imports App.TransytHelpers
Imports TransytResults
Imports FrameworkModelUnits.Flow
Namespace App.PedestrianValidation
''' <summary>
''' Warns about give-way data whose opposed maximum flow is zero, or is not below the unopposed
''' flow. Only warnings are raised here.
''' </summary>
Friend Class SaturationFlowValidator
    ''' <summary>
    ''' Each link passes its own GiveWayData. Traffic streams are dispatched on OpposedTraffic.
    ''' Unlike the controlling-link checks, an unknown OpposedTraffic value is skipped silently
    ''' rather than throwing.
    ''' </summary>
    Public Shared Sub CheckSaturationFlows(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt)
        ' Links are checked before any arm, so their warnings enter the collector first. Every
        ' link is passed in, including links that are not give-way, which CheckLink filters out
        ' itself.
        For Each link As TRANSYTDataModel.TRANSYTData.Link In dataFile.TransytData.Network.Links.Links
            CheckLink(issues, dataFile, link, link.GiveWayData)
        Next
        ' Each arm's streams are then checked in list order.
        For Each arm As TRANSYTDataModel.TRANSYTData.Arm In dataFile.TransytData.Network.Arms.Arms
            For Each trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream In arm.TrafficStreams.TrafficStreams
                ' OpposedTraffic picks which record is checked: the list of per-movement records
                ' or the one all-traffic record. The record not chosen is never read here.
                Select Case trafficStream.GiveWayData.OpposedTraffic.Value
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement
                        ' Each movement is checked on its own, so one stream can collect a pair of
                        ' warnings per movement, all labelled with the same stream DisplayID.
                        For Each movement As TRANSYTDataModel.TRANSYTData.Movement In trafficStream.GiveWayData.Movements
                            CheckMovement(issues, dataFile, trafficStream, movement)
                        Next movement
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic
                        CheckAllMovements(issues, dataFile, trafficStream, trafficStream.GiveWayData.AllMovements)
                End Select
            Next trafficStream
        Next arm
    End Sub
    ''' <summary>
    ''' The zero-flow test and the opposed-flow test are independent. An early Return inside the
    ''' second test cannot take back a warning the first test has already added.
    ''' </summary>
    Private Shared Sub CheckMovement(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal movement As TRANSYTDataModel.TRANSYTData.Movement)
        ' Streams that are not give-way get no checks at all, whatever their flows.
        If trafficStream.IsGiveWay.Value Then
            ' The zero-flow warning is skipped when UseRR67 is set. The Conflicts.Count > 0 test
            ' also guards Conflicts.First, which throws on an empty sequence.
            If (Not movement.Parent.UseRR67.Value AndAlso movement.MaxFlowAtGiveWay.Value.hour = 0) And movement.Conflicts.Count > 0 Then
                ' The zero-flow warning is attached to the movement's first conflict, not to the
                ' movement itself as the later warning is.
                issues.AddIssue(dataFile, ValidationResults.ViewMode.Warning, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("Traffic Stream {0}: Max Flow (Opposed) is set to 0, this means no flow can leave while the Traffic Stream is giving way."), trafficStream.DisplayID.ToString), "", movement.Conflicts.First)
            End If
            ' "Not IsLessThan" means opposed >= unopposed; for example, 1800 against 1800 warns.
            ' The check applies only when the owning item is signal controlled. A conflict whose
            ' controller is found and is not signal controlled suppresses the warning for the
            ' whole movement. A controller that cannot be found does not suppress it.
            If Not UnitFlowPCU.IsLessThan(movement.MaxFlowAtGiveWay.Value, movement.MaxFlowAtGiveWayUnopposed.Value) AndAlso movement.Parent.Parent.IsSignalControlled.Value Then
                ' Conflicts are visited in order, and the first controller that is found and is
                ' not signal controlled ends the method. For example, with conflicts on
                ' signal-controlled link L1 and then uncontrolled link L2, L1 passes and L2
                ' returns, so no warning is added. If L2 cannot be found, both pass and the
                ' warning is added.
                For Each conflict As IConflict In movement.Conflicts
                    Select Case conflict.ControllingType.Value
                        ' Link and LinkShare share one branch, and both read ControllingLink.
                        Case ControllingTypeNode.ControllingKind.Link, ControllingTypeNode.ControllingKind.LinkShare
                            Dim controllingLinkID As String = conflict.ControllingLink.Value
                            Dim controllingLink As TRANSYTDataModel.TRANSYTData.Link = dataFile.TransytData.Network.FindLink(controllingLinkID)
                            If controllingLink IsNot Nothing AndAlso Not controllingLink.IsSignalControlled.Value Then
                                Return
                            End If
                        Case ControllingTypeNode.ControllingKind.TrafficStream
                            Dim controllingStreamID As String = conflict.ControllingTrafficStream.Value
                            ' The stored ID string is wrapped in ArmTrafficStreamId because stream
                            ' lookup takes that key rather than a plain string.
                            Dim trafficStreamID As New ArmTrafficStreamId(controllingStreamID)
                            Dim controllingStream As TRANSYTDataModel.TRANSYTData.TrafficStream = dataFile.TransytData.Network.FindTrafficStream(trafficStreamID)
                            ' A stream that is found and signal controlled, or that is not found
                            ' at all, lets the loop go on to the next conflict.
                            If controllingStream IsNot Nothing AndAlso Not controllingStream.IsSignalControlled.Value Then
                                Return
                            End If
                        ' Only the From stream of a movement-controlled conflict is tested; the To
                        ' stream is not looked up here.
                        Case ControllingTypeNode.ControllingKind.TrafficStreamMovement
                            Dim fromStreamID As String = conflict.ControllingFromTrafficStream.Value
                            Dim toStreamID As String = conflict.ControllingToTrafficStream.Value
                            Dim fromTrafficStreamID As New ArmTrafficStreamId(fromStreamID)
                            Dim toTrafficStreamID As New ArmTrafficStreamId(toStreamID)
                            ' A From stream that cannot be found is treated like a
                            ' signal-controlled one, so the loop moves on.
                            Dim controllingStream As TRANSYTDataModel.TRANSYTData.TrafficStream = dataFile.TransytData.Network.FindTrafficStream(fromTrafficStreamID)
                            If controllingStream IsNot Nothing Then
                                If Not controllingStream.IsSignalControlled.Value Then
                                    Return
                                End If
                            End If
                        ' An unknown controlling kind throws and ends the validation pass.
                        Case Else
                            Throw New NotImplementedException("Unknown Conflict Control Type")
                    End Select
                Next conflict
                ' Reached when no conflict returned early, and also when the movement has no
                ' conflicts at all.
                issues.AddIssue(dataFile, ValidationResults.ViewMode.Warning, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("Traffic Stream {0}: Opposed Saturation Flow is the same as or greater than Unopposed Saturation Flow."), trafficStream.DisplayID.ToString), "", movement)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rules as CheckMovement, applied to the single all-traffic record.
    ''' </summary>
    Private Shared Sub CheckAllMovements(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal allMovementsData As AllMovements)
        ' Mirrors CheckMovement for the all-traffic record. It reads UseRR67 from Parent and
        ' IsSignalControlled from Parent.Parent, the same chain a movement record uses.
        If trafficStream.IsGiveWay.Value Then
            ' Not binds tighter than And, so this reads (Not UseRR67) And zero flow And has
            ' conflicts. The count test keeps Conflicts.First from running on an empty list.
            If Not allMovementsData.Parent.UseRR67.Value And allMovementsData.MaxFlowAtGiveWay.Value.hour = 0 And allMovementsData.Conflicts.Count > 0 Then
                ' As with a movement, the zero-flow warning is attached to the first conflict of
                ' the all-traffic record.
                issues.AddIssue(dataFile, ValidationResults.ViewMode.Warning, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("Traffic Stream {0}: Max Flow (Opposed) is set to 0, this means no flow can leave while the Traffic Stream is giving way."), trafficStream.DisplayID.ToString), "", allMovementsData.Conflicts.First)
            End If
            If Not UnitFlowPCU.IsLessThan(allMovementsData.MaxFlowAtGiveWay.Value, allMovementsData.MaxFlowAtGiveWayUnopposed.Value) AndAlso allMovementsData.Parent.Parent.IsSignalControlled.Value Then
                ' Which conflict triggers the Return does not change the outcome. However, an
                ' unknown kind placed after that conflict is never reached and so does not throw.
                For Each conflict As IConflict In allMovementsData.Conflicts
                    Select Case conflict.ControllingType.Value
                        Case ControllingTypeNode.ControllingKind.Link, ControllingTypeNode.ControllingKind.LinkShare
                            Dim controllingLinkID As String = conflict.ControllingLink.Value
                            Dim controllingLink As TRANSYTDataModel.TRANSYTData.Link = dataFile.TransytData.Network.FindLink(controllingLinkID)
                            If controllingLink IsNot Nothing AndAlso Not controllingLink.IsSignalControlled.Value Then
                                Return
                            End If
                        Case ControllingTypeNode.ControllingKind.TrafficStream
                            Dim controllingStreamID As String = conflict.ControllingTrafficStream.Value
                            Dim trafficStreamID As New ArmTrafficStreamId(controllingStreamID)
                            Dim controllingStream As TRANSYTDataModel.TRANSYTData.TrafficStream = dataFile.TransytData.Network.FindTrafficStream(trafficStreamID)
                            If controllingStream IsNot Nothing AndAlso Not controllingStream.IsSignalControlled.Value Then
                                Return
                            End If
                        ' Here a movement-controlled conflict never suppresses the warning.
                        Case ControllingTypeNode.ControllingKind.TrafficStreamMovement
                        Case Else
                            Throw New NotImplementedException("Unknown Conflict Control Type")
                    End Select
                Next conflict
                ' The warning is attached to the all-traffic record itself and labelled with the
                ' owning stream's DisplayID.
                issues.AddIssue(dataFile, ValidationResults.ViewMode.Warning, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("Traffic Stream {0}: Opposed Saturation Flow is the same as or greater than Unopposed Saturation Flow."), trafficStream.DisplayID.ToString), "", allMovementsData)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules as for traffic streams. The signal-controlled test reads the parent of
    ''' linkGiveWayData.
    ''' </summary>
    Private Shared Sub CheckLink(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal link As TRANSYTDataModel.TRANSYTData.Link, ByVal linkGiveWayData As TRANSYTDataModel.TRANSYTData.LinkGiveWayData)
        ' Only give-way links are checked. The give-way flag is read from the link, while all
        ' flows and conflicts come from linkGiveWayData.
        If link.IsGiveWay.Value Then
            ' UseRR67 is read straight from the link's give-way data, one level closer than the
            ' Parent.UseRR67 read for streams.
            If (Not linkGiveWayData.UseRR67.Value AndAlso linkGiveWayData.MaxFlowAtGiveWay.Value.hour = 0) And linkGiveWayData.Conflicts.Count > 0 Then
                ' Unlike the stream checks, this warning is attached to the give-way data rather
                ' than its first conflict. The link is named by UniqueID, boxed with CObj for the
                ' format arguments.
                issues.AddIssue(dataFile, ValidationResults.ViewMode.Warning, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("Link {0}: Opposed Saturation Flow is set to 0 this means no flow can leave while the Link is giving way."), CObj(link.UniqueID.Value)), "", linkGiveWayData)
            End If
            ' Flows compare the same way as for streams, so equal values such as 2000 against 2000
            ' still warn.
            If Not UnitFlowPCU.IsLessThan(linkGiveWayData.MaxFlowAtGiveWay.Value, linkGiveWayData.MaxFlowAtGiveWayUnopposed.Value) AndAlso linkGiveWayData.Parent.IsSignalControlled.Value Then
                For Each conflict As IConflict In linkGiveWayData.Conflicts
                    Select Case conflict.ControllingType.Value
                        Case ControllingTypeNode.ControllingKind.Link, ControllingTypeNode.ControllingKind.LinkShare
                            Dim controllingLinkID As String = conflict.ControllingLink.Value
                            Dim controllingLink As TRANSYTDataModel.TRANSYTData.Link = dataFile.TransytData.Network.FindLink(controllingLinkID)
                            ' A link that is found and signal controlled, or that is not found,
                            ' lets the loop continue to the next conflict.
                            If controllingLink IsNot Nothing AndAlso Not controllingLink.IsSignalControlled.Value Then
                                Return
                            End If
                        Case ControllingTypeNode.ControllingKind.TrafficStream
                            Dim controllingStreamID As String = conflict.ControllingTrafficStream.Value
                            Dim trafficStreamID As New ArmTrafficStreamId(controllingStreamID)
                            Dim controllingStream As TRANSYTDataModel.TRANSYTData.TrafficStream = dataFile.TransytData.Network.FindTrafficStream(trafficStreamID)
                            If controllingStream IsNot Nothing AndAlso Not controllingStream.IsSignalControlled.Value Then
                                Return
                            End If
                        ' A movement-controlled conflict never suppresses the link warning.
                        Case ControllingTypeNode.ControllingKind.TrafficStreamMovement
                        Case Else
                            Throw New NotImplementedException("Unknown Conflict Control Type")
                    End Select
                Next conflict
                ' Reached when no conflict returned early, including a link with no conflicts. The
                ' message is worded for a link and names it by UniqueID.
                issues.AddIssue(dataFile, ValidationResults.ViewMode.Warning, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object() {}), String.Format(Localisation.Translator.Translate("Link {0}: Opposed Saturation Flow is the same as or greater than Unopposed Saturation Flow."), CObj(link.UniqueID.Value)), "", linkGiveWayData)
            End If
        End If
    End Sub
End Class
End Namespace
