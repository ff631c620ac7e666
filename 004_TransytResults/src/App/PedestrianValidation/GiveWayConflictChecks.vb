' Checks that, for give-way links and traffic streams with UseRR67 set, all conflicts that resolve
' to the same controlling stopline carry matching Conflict Shift and Conflict Duration values.
' ValidateAllConflicts walks every link and then every traffic stream of every arm, passing each
' to a private checker along with the shared issue collector. Each checker resolves every conflict
' to a controlling object and groups conflicts by that object in a dictionary. It then compares
' each conflict in a group with the group's first one and adds one error per mismatch. The
' traffic-stream checker does this per movement or once for all traffic, depending on
' OpposedTraffic.
Namespace App.PedestrianValidation

''' <summary>
''' Checks links and traffic streams that use the stepwise opposed offside-turn model. Every
''' conflict sharing one controlling stopline must have the same Conflict Shift and Conflict
''' Duration. Findings are added to the collector as errors, and nothing is returned.
''' </summary>
Friend Class GiveWayConflictChecks

    ''' <summary>
    ''' Links are checked before traffic streams, so link issues come first in the collector.
    ''' </summary>
    Public Shared Sub ValidateAllConflicts(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt)
        ' Every link in the network is visited here; links that are not give-way or lack UseRR67
        ' are filtered inside ValidateLinkConflicts rather than in this loop.
        For Each link In dataFile.TransytData.Network.Links.Links
            ValidateLinkConflicts(issues, dataFile, link)
        Next
        For Each arm In dataFile.TransytData.Network.Arms.Arms
            ' Only streams listed under an arm's TrafficStreams are visited.
            For Each trafficStream In arm.TrafficStreams.TrafficStreams
                ValidateTrafficStreamConflicts(issues, dataFile, trafficStream)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds a dictionary from resolved controlling object to the conflicts it controls, then
    ''' checks each group against its first member. Example: conflict A (link L1, shift 2, duration
    ''' 5), conflict B (minor-shared link L2 whose major link is L1, shift 2, duration 6) and
    ''' conflict C (traffic stream S, shift 4, duration 5) give groups L1 {A, B} and S {C}. Only B
    ''' is flagged, for duration; C is alone in its group, so its different shift is never compared.
    ''' </summary>
    Private Shared Sub ValidateLinkConflicts(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal link As TRANSYTDataModel.TRANSYTData.Link)
        ' Only give-way links with UseRR67 set are checked. Any other link adds no issue.
        If link.IsGiveWay.Value AndAlso link.GiveWayData.UseRR67.Value Then
            ' Keyed on the resolved controlling object, so conflicts that reach the same stopline
            ' by different kinds end up in one group.
            Dim MapObjectToListOfConflicts = New Dictionary(Of Object, List(Of TransytResults.IConflict))()
            ' Conflicts are taken in list order, which fixes which conflict becomes the reference
            ' of each group.
            For Each conflict In link.GiveWayData.Conflicts
                Dim controllingObject As Object = Nothing
                Select Case conflict.ControllingType.Value
                    Case TransytResults.ControllingTypeNode.ControllingKind.Link, TransytResults.ControllingTypeNode.ControllingKind.LinkShare
                        Dim controllingLink As TRANSYTDataModel.TRANSYTData.Link
                        ' If no link matches, controllingLink is Nothing, the minor-share step is
                        ' skipped and the conflict ends up in no group.
                        controllingLink = dataFile.TransytData.Network.FindLink(conflict.ControllingLink.Value)
                        ' A minor shared link is replaced by its major link, so conflicts
                        ' controlled by either one fall into one group and must agree.
                        If controllingLink IsNot Nothing AndAlso controllingLink.IsMinorShared.Value Then
                            ' If MajorLinkObj is Nothing, the conflict is likewise left ungrouped.
                            controllingLink = controllingLink.MajorLinkObj
                        End If
                        controllingObject = controllingLink

                    Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStream
                        ' The stored controlling value is wrapped in an ArmTrafficStreamId for the
                        ' lookup; if the lookup returns Nothing, the conflict joins no group.
                        controllingObject = dataFile.TransytData.Network.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(conflict.ControllingTrafficStream.Value))

                    ' For a movement conflict, only the from-stream decides the group.
                    Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStreamMovement
                        controllingObject = dataFile.TransytData.Network.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(conflict.ControllingFromTrafficStream.Value))

                    ' An unrecognised controlling kind stops the whole validation with an
                    ' exception instead of adding an issue.
                    Case Else
                        Throw New NotImplementedException("Unknown Type of Conflict")
                End Select

                ' A conflict whose controller resolves to Nothing joins no group and is never
                ' compared.
                If controllingObject IsNot Nothing Then
                    ' The dictionary groups by the key's Equals and GetHashCode, so two conflicts
                    ' share a group only when their resolved objects compare equal.
                    If Not MapObjectToListOfConflicts.ContainsKey(controllingObject) Then
                        MapObjectToListOfConflicts.Add(controllingObject, New List(Of TransytResults.IConflict)())
                    End If
                    MapObjectToListOfConflicts(controllingObject).Add(conflict)
                End If

            Next


            For Each keyValuePair In MapObjectToListOfConflicts
                ' The first conflict in each group is the reference. With shifts 3, 2, 2 in that
                ' order, the two conflicts with 2 are flagged, not the one with 3. A group is only
                ' created when a conflict is added, so index 0 always exists.
                Dim conflictShift As Integer = keyValuePair.Value(0).ConflictShift.Value
                Dim conflictDuration As Integer = keyValuePair.Value(0).ConflictDuration.Value

                ' The reference conflict is itself in this loop but always matches, so it is never
                ' flagged; each mismatched conflict gets its own issue.
                For Each conflict In keyValuePair.Value
                    If conflict.ConflictShift.Value <> conflictShift Then
                        ' The issue is attached to the offending conflict rather than the link,
                        ' and the message names the link by its UniqueID.
                        issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Link {0} is using the stepwise opposed offside-turn model, for each controlling stopline the Conflict Shift must be the same."), link.UniqueID.Value), "", conflict)
                    End If

                    ' Shift and duration are tested separately, so a conflict that differs in both
                    ' gets two errors.
                    If conflict.ConflictDuration.Value <> conflictDuration Then
                        ' A duration mismatch adds the same kind of error with the Duration
                        ' message, attached to the same conflict.
                        issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Link {0} is using the stepwise opposed offside-turn model, for each controlling stopline the Conflict Duration must be the same."), link.UniqueID.Value), "", conflict)
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies the same rule as ValidateLinkConflicts to a traffic stream's conflicts.
    ''' OpposedTraffic decides whether these are held per movement or for all traffic together.
    ''' </summary>
    Private Shared Sub ValidateTrafficStreamConflicts(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream)
        ' A stream that fails this gate adds no issue and its OpposedTraffic value is never read,
        ' so an unknown OpposedTraffic value throws only for give-way streams with UseRR67 set.
        If trafficStream.IsGiveWay.Value AndAlso trafficStream.GiveWayData.UseRR67.Value Then
            ' Created once per stream; the Movement branch clears it for each movement, while the
            ' AllTraffic branch uses it as created.
            Dim MapObjectToListOfConflicts = New Dictionary(Of Object, List(Of TransytResults.IConflict))()
            Select Case trafficStream.GiveWayData.OpposedTraffic.Value
                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement
                    For Each movement In trafficStream.GiveWayData.Movements
                        ' Clearing here keeps groups per movement, so two movements controlled by
                        ' the same stopline may use different shifts and durations without error.
                        MapObjectToListOfConflicts.Clear()
                        For Each conflict In movement.Conflicts
                            Dim controllingObject As Object = Nothing
                            ' Controller resolution matches ValidateLinkConflicts, including the
                            ' minor-shared to major-link step, the ungrouped Nothing case and the
                            ' exception for an unknown kind.
                            Select Case conflict.ControllingType.Value
                                Case TransytResults.ControllingTypeNode.ControllingKind.Link, TransytResults.ControllingTypeNode.ControllingKind.LinkShare
                                    Dim controllingLink As TRANSYTDataModel.TRANSYTData.Link
                                    controllingLink = dataFile.TransytData.Network.FindLink(conflict.ControllingLink.Value)
                                    If controllingLink IsNot Nothing AndAlso controllingLink.IsMinorShared.Value Then
                                        controllingLink = controllingLink.MajorLinkObj
                                    End If
                                    controllingObject = controllingLink

                                Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStream
                                    controllingObject = dataFile.TransytData.Network.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(conflict.ControllingTrafficStream.Value))

                                Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStreamMovement
                                    ' As in the link check, a movement controller is grouped by
                                    ' its from-stream alone, so conflicts naming different
                                    ' movements out of the same stream share a group.
                                    controllingObject = dataFile.TransytData.Network.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(conflict.ControllingFromTrafficStream.Value))

                                Case Else
                                    Throw New NotImplementedException("Unknown Type of Conflict")
                            End Select

                            If controllingObject IsNot Nothing Then
                                If Not MapObjectToListOfConflicts.ContainsKey(controllingObject) Then
                                    MapObjectToListOfConflicts.Add(controllingObject, New List(Of TransytResults.IConflict)())
                                End If
                                MapObjectToListOfConflicts(controllingObject).Add(conflict)
                            End If
                        Next

                        For Each keyValuePair In MapObjectToListOfConflicts
                            Dim conflictShift As Integer = keyValuePair.Value(0).ConflictShift.Value
                            Dim conflictDuration As Integer = keyValuePair.Value(0).ConflictDuration.Value

                            For Each conflict In keyValuePair.Value
                                If conflict.ConflictShift.Value <> conflictShift Then
                                    ' Traffic-stream messages identify the stream by DisplayID,
                                    ' whereas link messages use UniqueID.
                                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Traffic Stream {0} is using the stepwise opposed offside-turn model, for each controlling stopline the Conflict Shift must be the same."), trafficStream.DisplayID.ToString()), "", conflict)
                                End If

                                If conflict.ConflictDuration.Value <> conflictDuration Then
                                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Traffic Stream {0} is using the stepwise opposed offside-turn model, for each controlling stopline the Conflict Duration must be the same."), trafficStream.DisplayID.ToString()), "", conflict)
                                End If
                            Next
                        Next
                    Next

                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic
                    ' All-traffic conflicts form a single set of groups for this stream.
                    For Each conflict In trafficStream.GiveWayData.AllMovements.Conflicts
                        ' Resolution and grouping repeat the Movement branch, but over one
                        ' conflict list, so no Clear is needed.
                        Dim controllingObject As Object = Nothing
                        Select Case conflict.ControllingType.Value
                            Case TransytResults.ControllingTypeNode.ControllingKind.Link, TransytResults.ControllingTypeNode.ControllingKind.LinkShare
                                Dim controllingLink As TRANSYTDataModel.TRANSYTData.Link
                                controllingLink = dataFile.TransytData.Network.FindLink(conflict.ControllingLink.Value)
                                If controllingLink IsNot Nothing AndAlso controllingLink.IsMinorShared.Value Then
                                    controllingLink = controllingLink.MajorLinkObj
                                End If
                                controllingObject = controllingLink

                            Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStream
                                controllingObject = dataFile.TransytData.Network.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(conflict.ControllingTrafficStream.Value))

                            Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStreamMovement
                                controllingObject = dataFile.TransytData.Network.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(conflict.ControllingFromTrafficStream.Value))

                            Case Else
                                Throw New NotImplementedException("Unknown Type of Conflict")
                        End Select

                        If controllingObject IsNot Nothing Then
                            If Not MapObjectToListOfConflicts.ContainsKey(controllingObject) Then
                                MapObjectToListOfConflicts.Add(controllingObject, New List(Of TransytResults.IConflict)())
                            End If
                            MapObjectToListOfConflicts(controllingObject).Add(conflict)
                        End If
                    Next

                    ' An empty AllMovements conflict list leaves the dictionary empty and adds no
                    ' issue.
                    For Each keyValuePair In MapObjectToListOfConflicts
                        Dim conflictShift As Integer = keyValuePair.Value(0).ConflictShift.Value
                        Dim conflictDuration As Integer = keyValuePair.Value(0).ConflictDuration.Value

                        For Each conflict In keyValuePair.Value
                            If conflict.ConflictShift.Value <> conflictShift Then
                                issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Traffic Stream {0} is using the stepwise opposed offside-turn model, for each controlling stopline the Conflict Shift must be the same."), trafficStream.DisplayID.ToString()), "", conflict)
                            End If

                            If conflict.ConflictDuration.Value <> conflictDuration Then
                                issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Traffic Stream {0} is using the stepwise opposed offside-turn model, for each controlling stopline the Conflict Duration must be the same."), trafficStream.DisplayID.ToString()), "", conflict)
                            End If
                        Next
                    Next

                ' Any other OpposedTraffic value throws, stopping validation.
                Case Else
                    Throw New NotImplementedException("Unknown Movement Type")
            End Select
        End If

    End Sub

End Class

End Namespace
