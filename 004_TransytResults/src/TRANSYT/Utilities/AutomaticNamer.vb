' Proposes new names for the links, arms, traffic streams and other items of a TRANSYT network,
' numbering child items in order around a chosen parent item. BuildRenamingList passes each item
' group to a naming routine chosen by the options. For links, NameLinks orders each node's links
' by bearing around the node, pulls in upstream links that have no node, attaches exits taken from
' OD matrices, and can mark roundabout circulating links found by OrderRoundaboutLinks, which
' detects loops with the recursive FindCirculators. Existing link IDs that clash with a proposed
' name are first moved to a temporary tag from NextCopyTag, whose counter persists for the life of
' the instance.
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYT.DataFileNS
Imports Framework.GenericClasses.Geometry
Imports Framework.DataModel.Types
Imports App.Utilities
Imports App.RouteCreation
Imports App.TransytHelpers
Imports ItemEditors
Imports TransytResults

Namespace TRANSYT.Utilities

Partial Public Class AutomaticNamer

    Private transytFile As DataFileTransyt
    Private options As RenamingOptions
    ''' <summary>
    ''' Sequence number for temporary copy tags; it starts at 1 and only ever increases, so tags
    ''' issued by one instance stay distinct.
    ''' </summary>
    Private CopyTagCounter As Integer
    ''' <summary>
    ''' Text placed before the node name at the start of every proposed link name.
    ''' </summary>
    Private SpecialCharacters As String = ""

    Sub New(ByVal dataFileIn As DataFileTransyt, ByVal optionsIn As RenamingOptions)
        transytFile = dataFileIn
        options = optionsIn
        CopyTagCounter = 1
    End Sub

    ''' <summary>
    ''' Returns the links that lie on a loop of link-to-link sources, sorted by bearing around the
    ''' loop's centre. Returns Nothing when no loop exists or when the source-type check below
    ''' rejects the loop.
    ''' </summary>
    Public Function OrderRoundaboutLinks() As List(Of Link)

        ' Find Roundabout Links
        Dim AllCirculatorLinks As New HashSet(Of Link)
        ' Each link starts its own walk with a fresh visited set, so what one walk has visited
        ' cannot hide a loop from another.
        For Each networkLink In transytFile.TransytData.Network.Links.Links
            Dim tempHashSet As New HashSet(Of Link)
            ' Passing True lets the walk leave its starting link at once; any later step back onto
            ' that link proves it lies on a loop and adds it to AllCirculatorLinks.
            FindCirculators(networkLink, networkLink, tempHashSet, AllCirculatorLinks, True)
        Next

        ' Check that they are a Roundabout
        If AllCirculatorLinks.Count > 0 Then

            ' For now only named if all circulator links are signal-controlled roundabouts (havent tried if unsignalled roundabouts yet)
            Dim SignaledCirculatorLinks As New List(Of String)
            ' For each circulator, only the first source of the numerically selected kind whose
            ' source link is also a circulator is recorded, so each circulator adds at most one
            ' ID.
            For Each circulatorLink In AllCirculatorLinks
                For Each source In circulatorLink.Sources.Sources
                    If source.SourceType.Value = CType(116, SourceTypeProperty.SourceTypeKind) Then
                        Dim SourceLinkID As String = source.SourceLink.Value
                        Dim SourceLink As Link = transytFile.TransytData.Network.FindLink(SourceLinkID)
                        If AllCirculatorLinks.Contains(SourceLink) Then
                            SignaledCirculatorLinks.Add(SourceLink.UniqueID.Value)
                            Exit For
                        End If
                    End If
                Next
            Next

            ' Check all Circulators are Signal-Controlled Roundabout
            If SignaledCirculatorLinks.Count = AllCirculatorLinks.Count Then

                'Find Order Links
                SignaledCirculatorLinks.Sort()

                ' Calculate Clocking.
                Dim roundaboutCentrePoint As Vector3D = FindCentrePoint(AllCirculatorLinks)
                ' Declared here but never filled.
                Dim AllCirculatorExitLinks As New List(Of Link) ' No Support for unsignalled roundabouts yet (Need to work out how to find order of arms and exits including if some not present in network)
                ' Keyed by link ID, so each link gets one bearing even if it appears twice.
                Dim ClockingLink As New Dictionary(Of String, Tuple(Of Link, Double))
                For Each circulatorLink In AllCirculatorLinks
                    Dim linkID As String = circulatorLink.UniqueID.Value
                    If Not ClockingLink.ContainsKey(linkID) Then
                        ' Bearing of the link's last bend seen from the bounding-box centre,
                        ' measured from the +Y axis and converted from radians to degrees.
                        Dim angle As Double = (circulatorLink.Netcon.Bends.Bends.Last.Position.Value - roundaboutCentrePoint).Normalized().SignedAngle(New Vector3D(0, 1)) * 180 / Math.PI
                        ' Moves negative results into 0 to 360 degrees; for example, -90 becomes
                        ' 270.
                        If angle < 0 Then angle = angle + 360
                        ClockingLink.Add(linkID, New Tuple(Of Link, Double)(circulatorLink, angle))
                    End If
                Next

                ' Ascending sort by bearing, so the list starts from the link whose end lies
                ' nearest the +Y direction.
                Dim OrderedLinks As List(Of Link) = (From objects In ClockingLink.Values Order By objects.Item2 Select objects.Item1).ToList

                ' Return Links
                Return OrderedLinks
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Centre of the axis-aligned box around every bend of each stream's grandparent network
    ''' connection.
    ''' </summary>
    Private Function FindCentrePoint(ByVal streams As HashSet(Of TrafficStream)) As Vector3D

        Dim maxX As Double = Double.MinValue
        Dim maxY As Double = Double.MinValue

        Dim minX As Double = Double.MaxValue
        Dim minY As Double = Double.MaxValue

        For Each stream As TrafficStream In streams
            For Each bend In stream.Parent.Parent.Netcon.Bends.Bends
                If bend.Position.Value.x > maxX Then maxX = bend.Position.Value.x
                If bend.Position.Value.y > maxY Then maxY = bend.Position.Value.y

                If bend.Position.Value.x < minX Then minX = bend.Position.Value.x
                If bend.Position.Value.y < minY Then minY = bend.Position.Value.y
            Next
        Next

        ' Midpoint of the box; for example, x from 10 to 30 gives (30 - 10) / 2 + 10 = 20.
        Return New Vector3D((maxX - minX) / 2 + minX, (maxY - minY) / 2 + minY)

    End Function

    ''' <summary>
    ''' Centre of the axis-aligned box around every bend of the given links, used as the pivot for
    ''' roundabout bearings.
    ''' </summary>
    Private Function FindCentrePoint(ByVal links As HashSet(Of Link)) As Vector3D

        Dim maxX As Double = Double.MinValue
        Dim maxY As Double = Double.MinValue

        Dim minX As Double = Double.MaxValue
        Dim minY As Double = Double.MaxValue

        For Each linkIn As Link In links
            For Each bend In linkIn.Netcon.Bends.Bends
                If bend.Position.Value.x > maxX Then maxX = bend.Position.Value.x
                If bend.Position.Value.y > maxY Then maxY = bend.Position.Value.y

                If bend.Position.Value.x < minX Then minX = bend.Position.Value.x
                If bend.Position.Value.y < minY Then minY = bend.Position.Value.y
            Next
        Next

        Return New Vector3D((maxX - minX) / 2 + minX, (maxY - minY) / 2 + minY)

    End Function

    ''' <summary>
    ''' Recursive function that goes through sources until all accessible Traffic Streams found.
    ''' </summary>
    Private Sub FindCirculators(ByVal currentStream As TrafficStream, ByVal originalStream As TrafficStream, ByVal HashSet_TempInputLinks As HashSet(Of TrafficStream), ByVal HashSet_SignaledInputLinks As HashSet(Of TrafficStream), Optional ByVal PerLoopsOK As Boolean = False)
        ' Reaching the starting stream again on a recursive step means it sits on a loop. It is
        ' added once and the branch stops, whether or not it was already recorded.
        If currentStream.Equals(originalStream) And Not PerLoopsOK Then
            If Not HashSet_SignaledInputLinks.Contains(currentStream) Then
                HashSet_SignaledInputLinks.Add(currentStream)
                Exit Sub
            Else
                Exit Sub
            End If
        End If

        ' The visited set ends walks around loops that do not pass through the start, so the
        ' recursion cannot run forever.
        If HashSet_TempInputLinks.Contains(currentStream) = False Then
            HashSet_TempInputLinks.Add(currentStream)
            If currentStream.Sources.Sources.Count > 0 Then
                For Each trafficStreamSource In currentStream.Sources.Sources
                    If trafficStreamSource.SourceType.Value = SourceTypeNode.SourceKind.TrafficStream Then
                        Dim uniqueTrafficStreamID As New ArmTrafficStreamId(trafficStreamSource.SourceTrafficStream.Value)
                        ' Recursive calls leave PerLoopsOK at False, so only the first call may
                        ' pass the starting stream.
                        FindCirculators(transytFile.TransytData.Network.FindTrafficStream(uniqueTrafficStreamID), originalStream, HashSet_TempInputLinks, HashSet_SignaledInputLinks)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recursive function that goes through sources until all accessible Links found.
    ''' </summary>
    Private Sub FindCirculators(ByVal currentLink As Link, ByVal originalLink As Link, ByVal HashSet_TempInputLinks As HashSet(Of Link), ByVal HashSet_SignaledInputLinks As HashSet(Of Link), Optional ByVal PerLoopsOK As Boolean = False)
        ' A path that returns to the start link marks that link as a circulator. Only the original
        ' link is ever added to the result set, never the links met along the way.
        If currentLink.Equals(originalLink) And Not PerLoopsOK Then
            If Not HashSet_SignaledInputLinks.Contains(currentLink) Then
                HashSet_SignaledInputLinks.Add(currentLink)
                Exit Sub
            Else
                Exit Sub
            End If
        End If

        ' Links already visited in this walk are skipped, so cycles that do not include the start
        ' still end.
        If HashSet_TempInputLinks.Contains(currentLink) = False Then
            HashSet_TempInputLinks.Add(currentLink)
            If currentLink.Sources.Sources.Count > 0 Then
                For Each linkSource In currentLink.Sources.Sources
                    If linkSource.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link Then
                        Dim linkID As String = linkSource.SourceLink.Value
                        ' Only sources of Link kind are followed; other source kinds end that
                        ' branch.
                        FindCirculators(transytFile.TransytData.Network.FindLink(linkID), originalLink, HashSet_TempInputLinks, HashSet_SignaledInputLinks)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Combines the proposed names of every enabled item type into one sortable list. Nodes are
    ''' named first, then controllers, arms, links, traffic streams and road user classes. Arms,
    ''' links and streams are grouped under whichever item type options.ParentForNaming selects; any
    ''' other value leaves that group out.
    ''' </summary>
    Private Function BuildRenamingList(ByVal itemsByRegion As Dictionary(Of RenamingItemType, List(Of RenamingItem))) As SortableBindingList(Of RenamingItem)

        Dim AllItems As New List(Of RenamingItem)

        ' Node and controller names depend on both the group being present and the matching
        ' Include option, while the later groups check presence only.
        If itemsByRegion.ContainsKey(RenamingItemType.Node) And options.IncludeNodes Then ' Nodes
            AllItems.AddRange(NameNodes(itemsByRegion(RenamingItemType.Node)))
        End If

        If itemsByRegion.ContainsKey(RenamingItemType.Controller) And options.IncludeControllers Then ' Controllers
            AllItems.AddRange(NameControllers(itemsByRegion(RenamingItemType.Controller), itemsByRegion(RenamingItemType.Node)))
        End If

        If itemsByRegion.ContainsKey(RenamingItemType.Arm) Then ' Arms
            If options.ParentForNaming = RenamingItemType.Controller Then
                AllItems.AddRange(NameArms(itemsByRegion(RenamingItemType.Arm), itemsByRegion(RenamingItemType.Controller)))
            ElseIf options.ParentForNaming = RenamingItemType.Node Then
                AllItems.AddRange(NameArms(itemsByRegion(RenamingItemType.Arm), itemsByRegion(RenamingItemType.Node)))
            End If
        End If

        If itemsByRegion.ContainsKey(RenamingItemType.Link) Then ' Links
            If options.ParentForNaming = RenamingItemType.Controller Then
                AllItems.AddRange(NameLinks(itemsByRegion(RenamingItemType.Link), itemsByRegion(RenamingItemType.Controller)))
            ElseIf options.ParentForNaming = RenamingItemType.Node Then
                AllItems.AddRange(NameLinks(itemsByRegion(RenamingItemType.Link), itemsByRegion(RenamingItemType.Node)))
            End If
        End If

        If itemsByRegion.ContainsKey(RenamingItemType.TrafficStream) Then ' Traffic Streams
            If options.ParentForNaming = RenamingItemType.Controller Then
                AllItems.AddRange(NameTrafficStreams(itemsByRegion(RenamingItemType.TrafficStream), itemsByRegion(RenamingItemType.Controller), RenamingItemType.Controller))
            ElseIf options.ParentForNaming = RenamingItemType.Node Then
                AllItems.AddRange(NameTrafficStreams(itemsByRegion(RenamingItemType.TrafficStream), itemsByRegion(RenamingItemType.Node), RenamingItemType.Node))
            ElseIf options.ParentForNaming = RenamingItemType.RoadUserClass Then
                AllItems.AddRange(NameTrafficStreams(itemsByRegion(RenamingItemType.TrafficStream), itemsByRegion(RenamingItemType.RoadUserClass), RenamingItemType.RoadUserClass))
            ElseIf options.ParentForNaming = RenamingItemType.Link Then
                AllItems.AddRange(NameTrafficStreams(itemsByRegion(RenamingItemType.TrafficStream), itemsByRegion(RenamingItemType.Link), RenamingItemType.Link))
            End If
        End If

        If itemsByRegion.ContainsKey(RenamingItemType.RoadUserClass) Then ' Road User Classes
            AllItems.AddRange(NameByMovements(itemsByRegion(RenamingItemType.RoadUserClass)))
        End If

        Return New SortableBindingList(Of RenamingItem)(AllItems)
    End Function

    ''' <summary>
    ''' Names every link matched to each node item as node name plus a two-digit sequence number,
    ''' ordered by bearing around the node. Upstream node-less links and exit links are placed in
    ''' the same sequence. Links that match no node and are never reached from a matched link get no
    ''' name.
    ''' </summary>
    Private Function NameLinks(ByVal list_Links As List(Of RenamingItem), ByVal List_Nodes As List(Of RenamingItem)) As List(Of RenamingItem)
        Dim allRenamingItems As New List(Of RenamingItem)
        Dim assignedPrefixes As New HashSet(Of String)
        Dim unusedLinks As New HashSet(Of RenamingItem)(list_Links)

        Dim circulatingLinks As List(Of Link) = New List(Of Link)

        ' When roundabout mode is off, or no signalled roundabout is found, the list stays empty
        ' and no link is flagged as circulating.
        If Me.options.UseRoundaboutMode Then
            circulatingLinks = OrderRoundaboutLinks()
            If circulatingLinks Is Nothing Then circulatingLinks = New List(Of Link)
        End If

        For Each nodeItem As RenamingItem In List_Nodes
            Dim strPrefix As String = SpecialCharacters & nodeItem.ExistingName
            Dim LinkRenamings As New List(Of RenamingItem)

            ' Find connected Links and Order Them
            For Each linkItem As RenamingItem In list_Links
                If linkItem.IsMatchingItem(nodeItem) Then
                    ' Bearing of the link's last position seen from the node, from +Y, in degrees
                    ' 0 to 360; sorting on it numbers the node's links in angular order.
                    linkItem.Angle = (linkItem.Positions.Last.Value - nodeItem.Position.Value).Normalized().SignedAngle(New Vector3D(0, 1)) * 180 / Math.PI
                    If linkItem.Angle < 0 Then linkItem.Angle += 360
                    LinkRenamings.Add(linkItem)
                    ' Removing matched links here stops FollowLinkSources from pulling a link that
                    ' belongs to a node into another node's chain.
                    unusedLinks.Remove(linkItem)
                    linkItem.IsCirculating = circulatingLinks.Contains(linkItem.Item)
                End If
            Next
            LinkRenamings = LinkRenamings.OrderBy(Function(x) x.Angle).ToList

            ' Rename Links
            For Each linkItem As RenamingItem In LinkRenamings.ToList
                FollowLinkSources(linkItem, LinkRenamings, unusedLinks, nodeItem)
            Next
            ' Circulating and other links use separate counters. With prefix "A", the sequence
            ' ordinary, circulating, ordinary gives A01, A01c, A02; in compass mode the direction
            ' goes before the number, as in AN01.
            Dim linkCounter As Integer = 1
            Dim linkCirculatorCounter As Integer = 1
            For Each ai As RenamingItem In LinkRenamings
                ' Excluded items get no name and do not advance either counter, so included names
                ' stay gap-free.
                If ai.IsIncluded Then
                    Dim linkNumString As String = ""
                    If ai.IsCirculating Then
                        linkNumString = linkCirculatorCounter.ToString("D2") & "c"
                    Else
                        linkNumString = linkCounter.ToString("D2")
                    End If
                    If Me.options.UseCompassNamingMode Then
                        ai.ProposedName = strPrefix & GetCompassDirection(ai) & linkNumString
                    Else
                        ai.ProposedName = strPrefix & linkNumString
                    End If
                    assignedPrefixes.Add(ai.ProposedName)
                    allRenamingItems.Add(ai)
                    ' An exit attached by FollowLinkSources takes the entry's number with an "x"
                    ' suffix, e.g. A01x, so entry and exit pair up by name.
                    If Not ai.AssociatedExit Is Nothing Then
                        If Me.options.UseCompassNamingMode Then
                            ai.AssociatedExit.ProposedName = strPrefix & GetCompassDirection(ai.AssociatedExit) & linkNumString & "x"
                        Else
                            ai.AssociatedExit.ProposedName = strPrefix & linkNumString & "x"
                        End If
                        assignedPrefixes.Add(ai.AssociatedExit.ProposedName)
                        allRenamingItems.Add(ai.AssociatedExit)
                    End If

                    If ai.IsCirculating Then
                        linkCirculatorCounter += 1
                    Else
                        linkCounter += 1
                    End If
                End If
            Next
        Next
        ' Second pass: any link whose current ID already equals a name proposed in this batch is
        ' first renamed to a unique copy tag, so applying the new names later cannot collide with
        ' it.
        Dim tempLink As Link
        For Each ai As RenamingItem In allRenamingItems
            tempLink = ai.Item
            If assignedPrefixes.Contains(tempLink.UniqueID.Value) Then
                DataItemEditorFactory.Create(transytFile, tempLink.UniqueID).ParseAndSet(NextCopyTag(), True, True, False, DataItemEditor.ChangeLogMode.Silent, False)
            End If
        Next
        Return allRenamingItems
    End Function

    ''' <summary>
    ''' Same chain building as FollowLinkSources, but at arm level, over the sources of every
    ''' traffic stream on the arm. Source arms without a node are inserted right after the current
    ''' item and followed depth-first. A stream with no sources but an entry gets its OD-matrix exit
    ''' attached instead.
    ''' </summary>
    Private Sub FollowArmSources(ByVal currentItem As RenamingItem, ByVal orderedItems As List(Of RenamingItem), ByVal unusedItems As HashSet(Of RenamingItem), ByVal parentItem As RenamingItem)
        Dim currentArm As Arm = currentItem.Item
        Dim LinkRenamings As New HashSet(Of RenamingItem)
        For Each stream As TrafficStream In currentArm.TrafficStreams.TrafficStreams
            If stream.Sources.Sources.Count > 0 Then
                For Each trafficStreamSource In stream.Sources.Sources
                    If trafficStreamSource.SourceType.Value = SourceTypeNode.SourceKind.TrafficStream Then
                        Dim sourceItem As RenamingItem = Me.FindUnnodedTrafficStreamItem(trafficStreamSource.SourceTrafficStream.Value, unusedItems)
                        If Not sourceItem Is Nothing Then
                            Dim existingLinkName As String = sourceItem.GetIdentifierFor(parentItem.ItemType)
                            ' A source already identified with a different parent ends the whole
                            ' method, so the arm's remaining streams and sources are not examined.
                            If Not String.IsNullOrEmpty(existingLinkName) AndAlso Not existingLinkName = parentItem.ExistingName Then Exit Sub
                            ' Inserting at the index after the current item keeps a chain
                            ' together. With two sources, the second lands between the current
                            ' item and the first source's chain.
                            orderedItems.Insert(orderedItems.IndexOf(currentItem) + 1, sourceItem)
                            unusedItems.Remove(sourceItem)
                            FollowArmSources(sourceItem, orderedItems, unusedItems, parentItem)
                        End If
                    End If
                Next
            Else
                If Not stream.Sources.Entry Is Nothing Then
                    Dim exitItem As RenamingItem = Me.FindExitItem(stream.DisplayID.ToString, unusedItems, RenamingItemType.Arm)
                    If Not exitItem Is Nothing Then
                        currentItem.AssociatedExit = exitItem
                        unusedItems.Remove(exitItem)
                    End If
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Extends a node's ordered link list with its upstream links, depth-first. Each source link
    ''' that has no traffic node and is still unused goes directly after the link it feeds. A link
    ''' with no sources but an entry instead receives its paired exit link from the OD matrices.
    ''' </summary>
    Private Sub FollowLinkSources(ByVal currentItem As RenamingItem, ByVal orderedItems As List(Of RenamingItem), ByVal unusedItems As HashSet(Of RenamingItem), ByVal parentItem As RenamingItem)
        Dim currentLink As Link = currentItem.Item
        Dim LinkRenamings As New HashSet(Of RenamingItem)
        If currentLink.Sources.Sources.Count > 0 Then
            For Each linkSource In currentLink.Sources.Sources
                If linkSource.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link Then
                    Dim sourceItem As RenamingItem = Me.FindUnnodedLinkItem(linkSource.SourceLink.Value, unusedItems)
                    If Not sourceItem Is Nothing Then
                        Dim existingLinkName As String = sourceItem.GetIdentifierFor(parentItem.ItemType)
                        ' Stops at the first source already identified with a different parent;
                        ' later sources of this link are not followed.
                        If Not String.IsNullOrEmpty(existingLinkName) AndAlso Not existingLinkName = parentItem.ExistingName Then Exit Sub
                        ' Placing the source right after its target makes a feeder chain number
                        ' consecutively, e.g. 01, 02, 03 down the chain.
                        orderedItems.Insert(orderedItems.IndexOf(currentItem) + 1, sourceItem)
                        unusedItems.Remove(sourceItem)
                        FollowLinkSources(sourceItem, orderedItems, unusedItems, parentItem)
                    End If
                End If
            Next
        Else
            If Not currentLink.Sources.Entry Is Nothing Then
                Dim exitItem As RenamingItem = Me.FindExitItem(currentLink.UniqueID.Value, unusedItems, RenamingItemType.Link)
                If Not exitItem Is Nothing Then
                    currentItem.AssociatedExit = exitItem
                    unusedItems.Remove(exitItem)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing at once for a link that has a traffic node. Otherwise it searches the
    ''' still-unused items linearly for the same unique ID; Nothing means the link was already taken
    ''' or is absent.
    ''' </summary>
    Private Function FindUnnodedLinkItem(ByVal linkId As String, ByVal items As HashSet(Of RenamingItem)) As RenamingItem
        Dim ts As Link = transytFile.TransytData.Network.FindLink(linkId)
        If Not String.IsNullOrEmpty(ts.TrafficNode.Value) Then Return Nothing
        For Each candidate As RenamingItem In items
            If CType(candidate.Item, Link).UniqueID.Value = ts.UniqueID.Value Then Return candidate
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Scans every location of every OD matrix. The first location whose entries include entryId
    ''' and whose first exit is not empty decides the result. The search stops there even when that
    ''' exit is not found among the unused items.
    ''' </summary>
    Private Function FindExitItem(ByVal entryId As String, ByVal items As HashSet(Of RenamingItem), ByVal region As RenamingItemType) As RenamingItem
        For Each ODmatrixToExamine As ODMatrix In Me.transytFile.TransytData.Network.ODMatrices.ODMatrixs
            For Each od As ODMatrixLocationsLocation In ODmatrixToExamine.Locations.Locations
                If od.Entries.ValueCsv.Contains(entryId) AndAlso Not String.IsNullOrEmpty(od.Exits.ValueCsv.FirstOrDefault) Then
                    If region = RenamingItemType.Arm Then
                        Return Me.FindUnnodedTrafficStreamItem(od.Exits.ValueCsv.FirstOrDefault, items)
                    Else
                        Return Me.FindUnnodedLinkItem(od.Exits.ValueCsv.FirstOrDefault, items)
                    End If
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Compass sector of the direction from the item's first to its last position, measured from +Y
    ''' in degrees 0 to 360.
    ''' </summary>
    Private Function GetCompassDirection(ByVal item As RenamingItem) As String
        Dim direction As String = ""
        Dim metaAngle As Double = (item.Positions.Last.Value - item.Positions.First.Value).Normalized().SignedAngle(New Vector3D(0, 1)) * 180 / Math.PI
        If metaAngle < 0 Then metaAngle += 360

        ' Eight 45-degree sectors centred on N at 0 degrees; for example, 30 gives NE and 350
        ' gives N, and an exact boundary such as 22.5 falls in the lower sector. A NaN angle
        ' matches no branch and yields an empty string.
        If metaAngle > 337.5 Or metaAngle <= 22.5 Then
            direction = "N"
        ElseIf metaAngle > 22.5 And metaAngle <= 67.5 Then
            direction = "NE"
        ElseIf metaAngle > 67.5 And metaAngle <= 112.5 Then
            direction = "E"
        ElseIf metaAngle > 112.5 And metaAngle <= 157.5 Then
            direction = "SE"
        ElseIf metaAngle > 157.5 And metaAngle <= 202.5 Then
            direction = "S"
        ElseIf metaAngle > 202.5 And metaAngle <= 247.5 Then
            direction = "SW"
        ElseIf metaAngle > 247.5 And metaAngle <= 292.5 Then
            direction = "W"
        ElseIf metaAngle > 292.5 And metaAngle <= 337.5 Then
            direction = "NW"
        End If

        Return direction
    End Function

    ''' <summary>
    ''' Names each item after the lane movements present on any of its stream's lanes, always in L,
    ''' T, R order. Left plus ahead gives "LT", all three give "LTR", and none gives an empty name.
    ''' </summary>
    Private Function NameByMovements(ByVal items As List(Of RenamingItem)) As List(Of RenamingItem)
        Dim allRenamingItems As New List(Of RenamingItem)
        For Each currentItem As RenamingItem In items
            Dim stream As TrafficStream = currentItem.Item
            Dim LeftUserMovement As Boolean = False
            Dim AheadUserMovement As Boolean = False
            Dim RightUserMovement As Boolean = False
            For Each lane As TrafficStreamLanesLane In stream.Lanes.Lanes
                If lane.Netcon.LeftUserMovement.IsTrue Then LeftUserMovement = True
                If lane.Netcon.AheadUserMovement.IsTrue Then AheadUserMovement = True
                If lane.Netcon.RightUserMovement.IsTrue Then RightUserMovement = True
            Next
            Dim strPrefix As String = ""
            If LeftUserMovement Then strPrefix = "L"
            If AheadUserMovement Then strPrefix += "T"
            If RightUserMovement Then strPrefix += "R"
            currentItem.ProposedName = CStr(strPrefix)
            allRenamingItems.Add(currentItem)
        Next
        Return allRenamingItems
    End Function


    ''' <summary>
    ''' Yields "xyz" plus a five-digit counter, e.g. xyz00001 on the first call, then xyz00002. Each
    ''' call consumes a number.
    ''' </summary>
    Private Function NextCopyTag() As String
        Dim copyTag As String = "xyz" & CopyTagCounter.ToString("d5")
        Me.CopyTagCounter += 1
        Return copyTag
    End Function


End Class

End Namespace
