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
