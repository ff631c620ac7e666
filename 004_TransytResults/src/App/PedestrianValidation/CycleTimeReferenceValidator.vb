' Validates the cycle-time settings of a TRANSYT data file and records each problem as an error in
' a shared issue collector. The first passes check that every named master controller and source
' controller stream can be found. The later passes compare cycle times: give-way links and traffic
' streams against the item controlling each of their conflicts, and signal-controlled items
' against their controller stream. Give-way conflicts go through a private chain of helpers:
' resolve the controlling item, read both cycle times, then report any mismatch. No state is kept
' between calls, so every finding goes straight into the collector passed in.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults

Namespace App.PedestrianValidation
''' <summary>
''' Holds only shared members and no fields, so results depend only on the collector and data file
''' passed to the public entry point.
''' </summary>
Friend Class CycleTimeReferenceValidator

    ''' <summary>
    ''' Checks that every cycle time reference resolves. It then checks that signal-controlled and
    ''' give-way items run the same cycle time as what controls them.
    ''' </summary>
    Public Shared Sub ValidateCycleTimeReferences(ByVal issues As ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        ' The issue is attached to the advanced optimisation options object, the place where the
        ' master controller value is held.
        Dim value As String = dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.MasterController.Value
        ' An empty master controller means none is set and is not reported.
        If value <> "" AndAlso dataFile.TransytData.Network.GetControllerStream(value) Is Nothing Then
            issues.AddIssue(dataFile, ViewMode.Error2, String.Format(Localisation.Translator.Translate("Optimisation Options"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Master Controller '{0}' cannot be found"), value), "", dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced)
        End If

        ' One issue is added per referring stream. If A and D both take their cycle time from B,
        ' and B takes its own from C, B gets two issues.
        For Each stream As ControllerStream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams
            ' Only one level of indirection is allowed. If A takes its cycle time from B and B
            ' from C, the issue is attached to B.
            If stream.CycleTimeSource.Value = BendContracts.CycleTimeSetting.CycleTimeSource.ControllerStream Then
                ' A missing source is reported on the referring stream itself, unlike the chained
                ' case below, which is reported on the source.
                Dim sourceStream As ControllerStream = dataFile.TransytData.Network.GetControllerStream(stream.CycleTimeControllerStream.Value)
                If sourceStream Is Nothing Then
                    issues.AddIssue(dataFile, ViewMode.Error2, String.Format(Localisation.Translator.Translate("Controller Stream"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Controller Stream {0}, is set to take cycle time from Controller Stream '{1}' but this Controller Stream does not exist."), stream.UniqueID.Value, stream.CycleTimeControllerStream.Value), "", stream)
                ElseIf sourceStream.CycleTimeSource.Value = BendContracts.CycleTimeSetting.CycleTimeSource.ControllerStream Then
                    issues.AddIssue(dataFile, ViewMode.Error2, String.Format(Localisation.Translator.Translate("Controller Stream"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Controller Stream {0}, uses cycle time from Controller Stream '{1}' but this Controller Stream takes its cycle time from another source (Multiple levels of indirection are not allowed)."), stream.UniqueID.Value, sourceStream.UniqueID.Value), "", sourceStream)
                End If
            End If
        Next

        ' AndAlso short-circuits, so the controller stream lookup runs only for links that are
        ' neither minor shared nor on automatic cycle time.
        For Each currentLink As Link In dataFile.TransytData.Network.Links.Links
            ' Minor shared links and links on automatic cycle time are skipped, since they name no
            ' source stream.
            If Not currentLink.IsMinorShared.Value AndAlso Not currentLink.Modelling.Advanced.AutoCycleTime.Value AndAlso dataFile.TransytData.Network.GetControllerStream(currentLink.Modelling.Advanced.CycleTimeControllerStream.Value) Is Nothing Then
                issues.AddIssue(dataFile, ViewMode.Error2, String.Format(Localisation.Translator.Translate("Link Modelling"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Link {0}, is set to take cycle time from Controller Stream '{1}' but this Controller Stream does not exist."), currentLink.UniqueID.Value, currentLink.Modelling.Advanced.CycleTimeControllerStream.Value), "", currentLink.Modelling.Advanced)
            End If
        Next

        For Each currentArm As Arm In dataFile.TransytData.Network.Arms.Arms
            For Each stream As TrafficStream In currentArm.TrafficStreams.TrafficStreams
                ' Unlike the link pass, there is no minor-shared test here. The message names the
                ' stream by DisplayID rather than UniqueID.
                If Not stream.Modelling.Advanced.AutoCycleTime.Value AndAlso dataFile.TransytData.Network.GetControllerStream(stream.Modelling.Advanced.CycleTimeControllerStream.Value) Is Nothing Then
                    issues.AddIssue(dataFile, ViewMode.Error2, String.Format(Localisation.Translator.Translate("TrafficStream Modelling"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("TrafficStream {0}, is set to take cycle time from Controller Stream '{1}' but this Controller Stream does not exist."), stream.DisplayID.ToString(), stream.Modelling.Advanced.CycleTimeControllerStream.Value), "", stream.Modelling.Advanced)
                End If
            Next
        Next

        ' A give-way link's cycle time must match that of each conflict's controlling item.
        For Each currentLink As Link In dataFile.TransytData.Network.Links.Links
            ' Each conflict on a give-way link is checked against the link's own modelled cycle
            ' time.
            If currentLink.IsGiveWay.Value Then
                For Each conflict As TransytResults.IConflict In currentLink.GiveWayData.Conflicts
                    CheckConflictCycleTime(issues, dataFile, conflict, currentLink)
                Next
            End If
        Next

        For Each currentArm As Arm In dataFile.TransytData.Network.Arms.Arms
            For Each stream As TrafficStream In currentArm.TrafficStreams.TrafficStreams
                ' The opposed-traffic setting decides where the conflicts are read from: per
                ' movement, or one list for all traffic.
                If stream.IsGiveWay.Value Then
                    ' Any opposed-traffic type other than these two throws, which aborts
                    ' validation of the whole file.
                    Select Case stream.GiveWayData.OpposedTraffic.Value
                        ' Walks the conflicts of each movement separately.
                        Case TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement
                            CheckMovementConflicts(issues, dataFile, stream)
                        ' Walks the single conflict list that covers all movements.
                        Case TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic
                            CheckAllMovementsConflicts(issues, dataFile, stream)
                        Case Else
                            Throw New NotImplementedException("Unknown Movement Type")
                    End Select
                End If
            Next
        Next

        ' This pass uses the link's ControllerStreamObj, not a lookup by the cycle-time source
        ' name used in the earlier reference checks. A link at 90 whose controller stream runs 60
        ' is reported with both numbers.
        For Each currentLink As Link In dataFile.TransytData.Network.Links.Links
            If currentLink.IsSignalControlled.Value Then
                Dim linkStream As ControllerStream = currentLink.ControllerStreamObj
                ' Items with no controller stream object are skipped here, so only resolved pairs
                ' are compared.
                If linkStream IsNot Nothing AndAlso currentLink.Modelling.Advanced.CycleTime.Value <> linkStream.CycleTime.Value Then
                    issues.AddIssue(dataFile, ViewMode.Error2, String.Format(Localisation.Translator.Translate("Link Modelling"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Link {0}, is running cycle time {1} but its Controller Stream is running cycle time {2}."), currentLink.UniqueID.Value, currentLink.Modelling.Advanced.CycleTime.Value, linkStream.CycleTime.Value), "", currentLink.Modelling.Advanced)
                End If
            End If
        Next

        ' Same comparison as the link pass above, applied to signal-controlled traffic streams.
        ' Each mismatch is attached to the stream's advanced modelling object.
        For Each currentArm As Arm In dataFile.TransytData.Network.Arms.Arms
            For Each stream As TrafficStream In currentArm.TrafficStreams.TrafficStreams
                If stream.IsSignalControlled.Value Then
                    Dim controllerStreamObj As ControllerStream = stream.ControllerStreamObj
                    If controllerStreamObj IsNot Nothing AndAlso stream.Modelling.Advanced.CycleTime.Value <> controllerStreamObj.CycleTime.Value Then
                        issues.AddIssue(dataFile, ViewMode.Error2, String.Format(Localisation.Translator.Translate("TrafficStream Modelling"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("TrafficStream {0}, is running cycle time {1} but its Controller Stream is running cycle time {2}."), stream.DisplayID.ToString(), stream.Modelling.Advanced.CycleTime.Value, controllerStreamObj.CycleTime.Value), "", stream.Modelling.Advanced)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Every conflict in the all-movements list is compared with the stream's own cycle time.
    ''' </summary>
    Private Shared Sub CheckAllMovementsConflicts(ByVal issues As ValidationIssueCollector, ByVal dataFile As DataFileTransyt, ByVal stream As TrafficStream)
        For Each conflict As TransytResults.IConflict In stream.GiveWayData.AllMovements.Conflicts
            CheckConflictCycleTime(issues, dataFile, conflict, stream)
        Next
    End Sub

    ''' <summary>
    ''' Conflicts are not merged across movements. If two movements each have a conflict with the
    ''' same mismatched controller, the stream gets two identical issues.
    ''' </summary>
    Private Shared Sub CheckMovementConflicts(ByVal issues As ValidationIssueCollector, ByVal dataFile As DataFileTransyt, ByVal stream As TrafficStream)
        For Each mov As Movement In stream.GiveWayData.Movements
            For Each conflict As TransytResults.IConflict In mov.Conflicts
                CheckConflictCycleTime(issues, dataFile, conflict, stream)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The item passed in is the give-way object itself, a link or a traffic stream. Its own cycle
    ''' time is the one compared, and it is the object the issue is attached to.
    ''' </summary>
    Private Shared Sub CheckConflictCycleTime(ByVal issues As ValidationIssueCollector, ByVal dataFile As DataFileTransyt, ByVal conflict As TransytResults.IConflict, ByVal item As Framework.DataModel.IisConnectableObject)
        ' A controlling item that cannot be resolved produces no report.
        Dim controllingItem As Framework.DataModel.IisConnectableObject = CycleTimeReferenceValidator.GetControllingItem(dataFile, conflict)
        If controllingItem Is Nothing Then
            Return
        End If
        ' GetCycleTime throws for anything other than a link or a traffic stream.
        Dim controllingCycle As Integer = CycleTimeReferenceValidator.GetCycleTime(controllingItem)
        ' Both cycle times come from the same Modelling.Advanced.CycleTime field, so links and
        ' traffic streams are compared on equal terms.
        Dim ownCycle As Integer = CycleTimeReferenceValidator.GetCycleTime(item)
        ' Both objects are cast to IModelObject for their display names, so a non-model object
        ' here throws.
        Dim controllingName As String = CType(controllingItem, Core.IModelObject).Schema.DisplayName
        Dim ownName As String = CType(item, Core.IModelObject).Schema.DisplayName
        ' IDs come from the connectable-object interface, while the display names come from each
        ' object's schema.
        CycleTimeReferenceValidator.ReportCycleTimeMismatch(issues, dataFile, controllingCycle, ownCycle, controllingName, ownName, controllingItem.ID, item.ID, CType(item, Core.IModelObject))
    End Sub

    Private Shared Function GetControllingItem(ByVal dataFile As DataFileTransyt, ByVal conflict As TransytResults.IConflict) As Framework.DataModel.IisConnectableObject
        ' Link and LinkShare read the same ControllingLink value, so both resolve through
        ' FindLink.
        Select Case conflict.ControllingType.Value
            ' A shared-link controller resolves to its link. A movement controller resolves to the
            ' traffic stream the movement comes from.
            Case TransytResults.ControllingTypeNode.ControllingKind.Link, TransytResults.ControllingTypeNode.ControllingKind.LinkShare
                Return dataFile.TransytData.Network.FindLink(conflict.ControllingLink.Value)
            Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStream
                ' The stored traffic-stream reference is wrapped in an ArmTrafficStreamId before
                ' the network lookup. A lookup that finds nothing returns Nothing, which the
                ' caller skips.
                Return dataFile.TransytData.Network.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(conflict.ControllingTrafficStream.Value))
            Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStreamMovement
                ' For a movement controller the FromTrafficStream value is used, not
                ' ControllingTrafficStream.
                Return dataFile.TransytData.Network.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(conflict.ControllingFromTrafficStream.Value))
            Case Else
                ' Any other controlling kind throws, which stops validation of the whole file, as
                ' the opposed-traffic switch does.
                Throw New NotImplementedException("Unknown controlling type.")
        End Select
    End Function

    ''' <summary>
    ''' Tries TrafficStream first, then Link. Both types expose the cycle time through the same
    ''' path.
    ''' </summary>
    Private Shared Function GetCycleTime(ByVal item As Framework.DataModel.IisConnectableObject) As Integer
        Dim stream As TrafficStream = TryCast(item, TrafficStream)
        If stream IsNot Nothing Then
            Return stream.Modelling.Advanced.CycleTime.Value
        End If
        Dim itemLink As Link = TryCast(item, Link)
        If itemLink IsNot Nothing Then
            Return itemLink.Modelling.Advanced.CycleTime.Value
        End If
        ' Reached only for objects that are neither a traffic stream nor a link.
        Throw New NotImplementedException("Unsupported Item")
    End Function

    ''' <summary>
    ''' Takes the already-resolved cycle times, names and IDs, so it does no lookups of its own. The
    ''' target decides which object the issue is attached to.
    ''' </summary>
    Private Shared Sub ReportCycleTimeMismatch(ByVal issues As ValidationIssueCollector, ByVal dataFile As DataFileTransyt, ByVal controllingCycle As Integer, ByVal ownCycle As Integer, ByVal controllingName As String, ByVal ownName As String, ByVal controllingId As String, ByVal ownId As String, ByVal target As Core.IModelObject)
        ' Equal cycle times add nothing. Example: a stream at 60 controlled by a link at 90 gets
        ' one error naming both.
        If controllingCycle <> ownCycle Then
            ' The heading template is translated first and ownName is inserted afterwards, so the
            ' heading follows the item's schema display name. Example: a traffic stream item gets
            ' its stream display name before "Modelling".
            issues.AddIssue(dataFile, ViewMode.Error2, String.Format(Localisation.Translator.Translate("{0} Modelling"), ownName), String.Format(Localisation.Translator.Translate("{0} {1} is running cycle time {2} but its Give-Way Controlling {3} {4} is running cycle time {5}."), ownName, ownId, ownCycle, controllingName, controllingId, controllingCycle), "", target)
        End If
    End Sub

End Class
End Namespace
