Imports TRANSYTDataModel
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYT.DataFileNS

Namespace TransytImport
Friend Module LinkTraversalHelper
    ''' <summary>
    ''' traverse the attached Links of the given <see cref="Link" />, identifying all upstream (conjested) links
    ''' </summary>
    ''' <param name="stopLink">The <see cref="Link" /> to find up stream congestion from</param>
    ''' <param name="listLinks">Return list of congestions</param>
    Public Sub CollectStoplineLinks(ByVal stopLink As Link, ByVal listLinks As List(Of Link))
        ' listLinks is both the result and the visited set. A link already present is not expanded
        ' again, which stops cycles; recursion depth grows with chain length.
        For Each child In stopLink.StoplineLinkObj
            If Not listLinks.Contains(child) Then
                listLinks.Add(child)

                ' add upstream links from child
                For Each down In child.DownstreamLinkObjs
                    ' Climbs two parents from each downstream to reach its owner, then recurses
                    ' into every Link-type upstream of that owner's stop-line links.
                    For Each linkOfDown In down.Parent.Parent.StoplineLinkObj
                        For Each src In linkOfDown.UpstreamLinkObj
                            If src.SourceType.Value = TransytResults.SourceTypeProperty.SourceTypeKind.Link Then
                                Dim lnk As Link = DirectCast(src.UpstreamObj, Link)
                                If lnk IsNot Nothing Then
                                    LinkTraversalHelper.CollectStoplineLinks(lnk, listLinks)
                                End If
                            End If
                        Next
                    Next
                Next
            End If
        Next
    End Sub


    ''' <summary>
    ''' Finds if the given <paramref name="candidate" /> has a matching link origin node to link destination (Possible feeder link)
    ''' </summary>
    ''' <param name="candidate">The link to comparison</param>
    ''' <returns>True when there is a matching link, otherwise false</returns>
    ''' <remarks>
    ''' <para>The method finds if the given <paramref name="candidate" />'s origin node has the same node as any link's destination</para>
    ''' <para>If the given <paramref name="candidate" /> doesn't have an origin node then the method returns false</para>
    ''' </remarks>
    Private Function LinkHasMatchingIntoNode(ByVal candidate As Link) As Boolean
        For Each src In candidate.UpstreamLinkObj
            If src.SourceType.Value = TransytResults.SourceTypeProperty.SourceTypeKind.Link Then
                Dim lnk As Link = DirectCast(src.UpstreamObj, Link)
                ' True on the first Link-type upstream whose TrafficNode value equals the
                ' candidate's own.
                If candidate.TrafficNode.Value = lnk.TrafficNode.Value Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Searches the given <paramref name="networkData" /> to find the first link that isn't included inside <paramref name="listLinks" /> that has an origin link
    ''' </summary>
    ''' <param name="networkData">The <see cref="TRANSYTDATA" /> for link searching</param>
    ''' <param name="listLinks">A list of <see cref="Link" />s that can't be searched</param>
    ''' <returns>When a link is found then it is returned, otherwise if nothing is found returns a null</returns>
    Private Function GetFirstLinkWithIntoNode(ByVal networkData As TRANSYTDATA, ByVal listLinks As List(Of Link)) As Link
        For Each candidateLink In networkData.Network.Links.Links
            ' Returns the first match in collection order.
            If Not listLinks.Contains(candidateLink) AndAlso LinkHasMatchingIntoNode(candidateLink) Then
                Return candidateLink
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Gives every link still holding the "&lt;&lt;ReplaceMe&gt;&gt;" placeholder and feeding another link a
    ''' traffic node: the links entering the same junction (its stop-line chain) share one node,
    ''' the node already held by a link of the chain when there is one, otherwise a new node.
    ''' </summary>
    Public Sub AssignPlaceholderTrafficNodes(ByVal transytFile As DataFileTransyt)
        For Each placeholderLink As Link In New List(Of Link)(transytFile.TransytData.Network.Links.Links)
            If placeholderLink.TrafficNode.Value = "<<ReplaceMe>>" AndAlso placeholderLink.DownstreamLinkObjs.Count > 0 Then
                Dim chainLinks As New List(Of Link)
                CollectStoplineLinks(placeholderLink, chainLinks)

                Dim trafficNodeId As String = ""
                For Each chainLink In chainLinks
                    If chainLink.TrafficNode.Value <> "" AndAlso chainLink.TrafficNode.Value <> "<<ReplaceMe>>" Then
                        trafficNodeId = chainLink.TrafficNode.Value
                        Exit For
                    End If
                Next
                If trafficNodeId = "" Then
                    trafficNodeId = AddTrafficNode(transytFile.TransytData).UniqueID.Value
                End If

                For Each chainLink In chainLinks
                    If chainLink.TrafficNode.Value = "<<ReplaceMe>>" Then
                        chainLink.TrafficNode.Value = trafficNodeId
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' A link fed by a link with the same traffic node would start and end at that node. Each such
    ''' link found moves, with the links entering the same junction that share its node, to a new
    ''' traffic node; links already moved are not searched again.
    ''' </summary>
    Public Sub SeparateSelfFedTrafficNodes(ByVal transytFile As DataFileTransyt)
        Dim movedLinks As New List(Of Link)
        Dim candidateLink As Link = GetFirstLinkWithIntoNode(transytFile.TransytData, movedLinks)
        While candidateLink IsNot Nothing
            Dim sharedNodeId As String = candidateLink.TrafficNode.Value
            Dim chainLinks As New List(Of Link)
            CollectStoplineLinks(candidateLink, chainLinks)

            Dim trafficNodeId As String = AddTrafficNode(transytFile.TransytData).UniqueID.Value
            For Each chainLink In chainLinks
                If chainLink.TrafficNode.Value = sharedNodeId Then
                    chainLink.TrafficNode.Value = trafficNodeId
                End If
            Next

            movedLinks.Add(candidateLink)
            movedLinks.AddRange(chainLinks)
            candidateLink = GetFirstLinkWithIntoNode(transytFile.TransytData, movedLinks)
        End While
    End Sub

    ''' <summary>
    ''' Adds a traffic node under the lowest whole-number ID that no traffic node or link uses.
    ''' </summary>
    Private Function AddTrafficNode(ByVal networkData As TRANSYTDATA) As TrafficNode
        Dim usedIds As New HashSet(Of String)
        For Each existingNode In networkData.Network.TrafficNodes.TrafficNodes
            usedIds.Add(existingNode.UniqueID.Value)
        Next
        For Each existingLink In networkData.Network.Links.Links
            usedIds.Add(existingLink.TrafficNode.Value)
        Next

        Dim nodeNumber As Integer = 1
        While usedIds.Contains(CStr(nodeNumber))
            nodeNumber += 1
        End While

        Dim newNode As New TrafficNode(networkData.Network.TrafficNodes)
        newNode.UniqueID.Value = CStr(nodeNumber)
        networkData.Network.TrafficNodes.TrafficNodes.Add(newNode)
        networkData.RefreshCache()

        Return newNode
    End Function

    Public Sub ClearPlaceholderTrafficNodes(ByVal transytFile As DataFileTransyt)
        'place holder links may exist in V15 xml after converting from v11 cards. Blank the trafficNode again if no downstream node
        For Each placeholderLink As Link In transytFile.TransytData.Network.Links.Links
            ' All four conditions must hold, including an exact match on the "<<ReplaceMe>>" text.
            If Not placeholderLink.IsSignalControlled.Value AndAlso placeholderLink.DownstreamTrafficNodeObj Is Nothing _
                AndAlso placeholderLink.TrafficNode.Value = "<<ReplaceMe>>" AndAlso placeholderLink.Downstreams.Count = 0 _
            Then
                placeholderLink.TrafficNode.Value = ""
            End If
        Next

        ' Raised once after the loop, even when no link changed.
        transytFile.RaiseRefresh(True, Nothing)
    End Sub

End Module
End Namespace
