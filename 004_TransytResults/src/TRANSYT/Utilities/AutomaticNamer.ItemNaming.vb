Imports TRANSYTDataModel.TRANSYTData
Imports Framework.GenericClasses.Geometry
Imports Framework.DataModel.Types
Imports App.RouteCreation
Imports App.TransytHelpers
Imports ItemEditors

Namespace TRANSYT.Utilities

Partial Public Class AutomaticNamer

    ''' <summary>
    ''' Included nodes are numbered in list order after the selection prefix: prefix "J" gives J1,
    ''' J2 and so on. Excluded nodes keep their names and use no number.
    ''' </summary>
    Private Function NameNodes(ByVal list_Nodes As List(Of RenamingItem)) As List(Of RenamingItem)
        Dim allRenamingItems As New List(Of RenamingItem)
        Dim nodeCounter As Integer = 1
        For Each nodeItem As RenamingItem In list_Nodes
            If nodeItem.IsIncluded Then
                nodeItem.ProposedName = SpecialCharacters & options.SelectionRenamingPrefix & nodeCounter.ToString()
                allRenamingItems.Add(nodeItem)
                nodeCounter += 1
            End If
        Next
        TagClashingIds(allRenamingItems)
        Return allRenamingItems
    End Function

    ''' <summary>
    ''' A controller takes the name of the node whose arms, links or crossings it controls; a
    ''' node's second and later controllers add "-2", "-3" and so on. Controllers on no node, or
    ''' excluded, keep their names.
    ''' </summary>
    Private Function NameControllers(ByVal list_Controllers As List(Of RenamingItem), ByVal List_Nodes As List(Of RenamingItem)) As List(Of RenamingItem)
        Dim allRenamingItems As New List(Of RenamingItem)
        Dim network As TRANSYTDataModel.TRANSYTData.Network = transytFile.TransytData.Network

        ' The node of every controlled arm, link and crossing, keyed by controller.
        Dim nodesByController As New Dictionary(Of String, HashSet(Of String))
        Dim addPair = Sub(controller As ControllerStream, nodeId As String)
                          If controller Is Nothing OrElse String.IsNullOrEmpty(nodeId) Then Return
                          If Not nodesByController.ContainsKey(controller.UniqueID.Value) Then nodesByController.Add(controller.UniqueID.Value, New HashSet(Of String))
                          nodesByController(controller.UniqueID.Value).Add(nodeId)
                      End Sub
        For Each networkArm As Arm In network.Arms.Arms
            For Each stream As TrafficStream In networkArm.TrafficStreams.TrafficStreams
                addPair(stream.ControllerStreamObj, networkArm.TrafficNode.Value)
            Next
        Next
        For Each networkLink As Link In network.Links.Links
            addPair(networkLink.ControllerStreamObj, networkLink.TrafficNode.Value)
        Next
        For Each crossing As PedestrianCrossing In network.PedestrianCrossings.PedestrianCrossings
            addPair(crossing.ControllerStreamObj, crossing.TrafficNode.Value)
        Next

        Dim unusedControllers As New HashSet(Of RenamingItem)(list_Controllers)
        For Each nodeItem As RenamingItem In List_Nodes
            Dim controllerCounter As Integer = 1
            For Each controllerItem As RenamingItem In list_Controllers
                If Not unusedControllers.Contains(controllerItem) OrElse Not controllerItem.IsIncluded Then Continue For
                If Not nodesByController.ContainsKey(controllerItem.ExistingName) OrElse Not nodesByController(controllerItem.ExistingName).Contains(nodeItem.ExistingName) Then Continue For

                controllerItem.ProposedName = SpecialCharacters & nodeItem.ExistingName
                If controllerCounter > 1 Then controllerItem.ProposedName &= "-" & controllerCounter.ToString()
                controllerCounter += 1
                unusedControllers.Remove(controllerItem)
                allRenamingItems.Add(controllerItem)
            Next
        Next
        TagClashingIds(allRenamingItems)
        Return allRenamingItems
    End Function

    ''' <summary>
    ''' Named as NameLinks names links: the arms of each parent are ordered clockwise around it,
    ''' unnoded upstream arms are pulled in after the arm they feed, and included arms are numbered
    ''' after the parent's name (J1 gives J101, J102; an exit takes its entry's number with "x").
    ''' </summary>
    Private Function NameArms(ByVal list_Arms As List(Of RenamingItem), ByVal list_Parents As List(Of RenamingItem)) As List(Of RenamingItem)
        Dim allRenamingItems As New List(Of RenamingItem)
        Dim unusedArms As New HashSet(Of RenamingItem)(list_Arms)

        For Each parentItem As RenamingItem In list_Parents
            Dim strPrefix As String = SpecialCharacters & parentItem.ExistingName
            Dim ArmRenamings As New List(Of RenamingItem)

            For Each armItem As RenamingItem In list_Arms
                If unusedArms.Contains(armItem) AndAlso armItem.IsMatchingItem(parentItem) Then
                    If parentItem.Position IsNot Nothing AndAlso armItem.Positions.Count > 0 Then
                        armItem.Angle = (armItem.Positions.Last.Value - parentItem.Position.Value).Normalized().SignedAngle(New Vector3D(0, 1)) * 180 / Math.PI
                        If armItem.Angle < 0 Then armItem.Angle += 360
                    End If
                    ArmRenamings.Add(armItem)
                    unusedArms.Remove(armItem)
                End If
            Next
            ArmRenamings = ArmRenamings.OrderBy(Function(x) x.Angle).ToList

            For Each armItem As RenamingItem In ArmRenamings.ToList
                FollowArmSources(armItem, ArmRenamings, unusedArms, parentItem)
            Next

            Dim armCounter As Integer = 1
            For Each ai As RenamingItem In ArmRenamings
                If ai.IsIncluded Then
                    Dim armNumString As String = armCounter.ToString("D2")
                    If Me.options.UseCompassNamingMode Then
                        ai.ProposedName = strPrefix & GetCompassDirection(ai) & armNumString
                    Else
                        ai.ProposedName = strPrefix & armNumString
                    End If
                    allRenamingItems.Add(ai)
                    If Not ai.AssociatedExit Is Nothing Then
                        If Me.options.UseCompassNamingMode Then
                            ai.AssociatedExit.ProposedName = strPrefix & GetCompassDirection(ai.AssociatedExit) & armNumString & "x"
                        Else
                            ai.AssociatedExit.ProposedName = strPrefix & armNumString & "x"
                        End If
                        allRenamingItems.Add(ai.AssociatedExit)
                    End If
                    armCounter += 1
                End If
            Next
        Next
        TagClashingIds(allRenamingItems)
        Return allRenamingItems
    End Function

    ''' <summary>
    ''' The streams of each parent (on its node, under its controller, fed by its link, or the
    ''' road user class item itself) are numbered 1, 2, ... within their arm, in list order, with
    ''' their movements (L, T, R) added when AddMovementsToTrafficStreams is set.
    ''' </summary>
    Private Function NameTrafficStreams(ByVal list_Streams As List(Of RenamingItem), ByVal list_Parents As List(Of RenamingItem), ByVal parentType As RenamingItemType) As List(Of RenamingItem)
        Dim allRenamingItems As New List(Of RenamingItem)
        Dim unusedStreams As New HashSet(Of RenamingItem)(list_Streams)
        Dim countersByArm As New Dictionary(Of Arm, Integer)

        For Each parentItem As RenamingItem In list_Parents
            For Each streamItem As RenamingItem In list_Streams
                If Not unusedStreams.Contains(streamItem) OrElse Not streamItem.IsIncluded Then Continue For
                Dim stream As TrafficStream = DirectCast(streamItem.Item, TrafficStream)
                Dim streamArm As Arm = stream.Parent.Parent

                Dim belongs As Boolean = False
                Select Case parentType
                    Case RenamingItemType.Node
                        belongs = streamArm.TrafficNode.Value = parentItem.ExistingName
                    Case RenamingItemType.Controller
                        belongs = stream.ControllerStreamObj IsNot Nothing AndAlso stream.ControllerStreamObj.UniqueID.Value = parentItem.ExistingName
                    Case RenamingItemType.Link
                        belongs = stream.Sources.Sources.Any(Function(source) source.SourceType.Value = TransytResults.SourceTypeNode.SourceKind.Link AndAlso source.SourceLink.Value = parentItem.ExistingName)
                    Case RenamingItemType.RoadUserClass
                        belongs = parentItem.Item Is streamItem.Item
                End Select
                If Not belongs Then Continue For

                If Not countersByArm.ContainsKey(streamArm) Then countersByArm.Add(streamArm, 1)
                Dim streamNumber As String = countersByArm(streamArm).ToString()
                countersByArm(streamArm) += 1

                If options.AddMovementsToTrafficStreams Then
                    NameByMovements(New List(Of RenamingItem) From {streamItem})
                    streamItem.ProposedName = SpecialCharacters & streamNumber & streamItem.ProposedName
                Else
                    streamItem.ProposedName = SpecialCharacters & streamNumber
                End If
                unusedStreams.Remove(streamItem)
                allRenamingItems.Add(streamItem)
            Next
        Next
        TagClashingIds(allRenamingItems)
        Return allRenamingItems
    End Function

    ''' <summary>
    ''' The arm item of the traffic stream with this ID, or Nothing when the stream is unknown, its
    ''' arm is on a node (it is named under its own node), or the arm is not among the items.
    ''' </summary>
    Private Function FindUnnodedTrafficStreamItem(ByVal trafficStreamId As String, ByVal items As HashSet(Of RenamingItem)) As RenamingItem
        Dim stream As TrafficStream = transytFile.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(trafficStreamId))
        If stream Is Nothing Then Return Nothing
        Dim streamArm As Arm = stream.Parent.Parent
        If Not String.IsNullOrEmpty(streamArm.TrafficNode.Value) Then Return Nothing
        For Each candidate As RenamingItem In items
            If candidate.Item Is streamArm Then Return candidate
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' As in NameLinks: an item whose current ID equals one of the proposed names is first given a
    ''' temporary copy tag, so the renames cannot collide with an existing ID.
    ''' </summary>
    Private Sub TagClashingIds(ByVal renamedItems As List(Of RenamingItem))
        Dim proposedNames As New HashSet(Of String)(From ai In renamedItems Select ai.ProposedName)
        For Each ai As RenamingItem In renamedItems
            Dim itemId As MetaUniqueID = DirectCast(ai.Item, Core.IUniquelyIdentified).UniqueID
            If proposedNames.Contains(itemId.Value) Then
                DataItemEditorFactory.Create(transytFile, itemId).ParseAndSet(NextCopyTag(), True, True, False, DataItemEditor.ChangeLogMode.Silent, False)
            End If
        Next
    End Sub

End Class

End Namespace
