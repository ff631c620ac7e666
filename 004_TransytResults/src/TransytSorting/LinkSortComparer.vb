' Sorts model objects by the Link each one resolves to. The sort mode picks a grouping key (major
' link, controller stream or traffic node) that is compared before the link's own ID. Links within
' a group, and every link in Default mode, fall back to ordering by ID with the application-wide
' comparer.
Namespace TransytSorting
    Class LinkSortComparer : Implements IComparer(Of Core.IModelObject)
        Public Enum LinkSortMode
            [Default] = 0
            ByMajorLink = 1
            ByMajorLinkOwnFirst = 2
            ByControllerStream = 3
            ByTrafficNode = 4
        End Enum
        Private _sortMode As LinkSortMode = LinkSortMode.[Default]
        Public Property SortMode() As LinkSortMode
            Get
                Return _sortMode
            End Get
            Set(ByVal value As LinkSortMode)
                _sortMode = value
            End Set
        End Property
        ''' <summary>
        ''' Copies the items into a new list before sorting, so the caller's collection keeps its
        ''' order. Equal links may end up in either order, because List.Sort is not stable.
        ''' </summary>
        Public Function SortLinks(ByVal items As ICollection(Of Core.IModelObject)) As List(Of Core.IModelObject)
            Dim returnValue As New List(Of Core.IModelObject)(items)
            returnValue.Sort(Me)
            Return returnValue
        End Function
        Public Function Compare(ByVal x As Core.IModelObject, ByVal y As Core.IModelObject) As Integer Implements IComparer(Of Core.IModelObject).Compare
            'Get links
            Dim link1 As TRANSYTDataModel.TRANSYTData.Link
            Dim link2 As TRANSYTDataModel.TRANSYTData.Link
            link1 = App.FileLoading.DataFileUtilities.UtilItemFinding.FindItemByKey(x, App.FileLoading.DataItemKind.Link, False, False)
            link2 = App.FileLoading.DataFileUtilities.UtilItemFinding.FindItemByKey(y, App.FileLoading.DataItemKind.Link, False, False)
            ' Or evaluates both lookups, and an ArgumentException is thrown if either item does
            ' not resolve to a Link.
            If link1 Is Nothing Or link2 Is Nothing Then
                Throw New ArgumentException("Not a Link!")
            End If

            'Compare link names
            Dim LinkName1 As String
            Dim LinkName2 As String
            LinkName1 = link1.UniqueID.Value
            LinkName2 = link2.UniqueID.Value
            If LinkName1 = LinkName2 Then
                Return 0
            End If

            'if sort order is major links or major links but arms in opp order
            If _sortMode = LinkSortMode.ByMajorLink Or _sortMode = LinkSortMode.ByMajorLinkOwnFirst Then
                Dim MajorLink1 As String
                Dim MajorLink2 As String
                MajorLink1 = link1.MajorLink.Value
                MajorLink2 = link2.MajorLink.Value
                If MajorLink1 = "" Then
                    MajorLink1 = LinkName1
                End If
                If MajorLink2 = "" Then
                    MajorLink2 = LinkName2
                End If

                'check if loop necessary (major link or first child)
                If MajorLink1 = MajorLink2 And _sortMode = LinkSortMode.ByMajorLinkOwnFirst Then
                    If LinkName1 = MajorLink2 Then
                        Return -1 'link 1 is the major link 
                    ElseIf LinkName2 = MajorLink1 Then
                        Return 1 'link 2 is major link

                    End If
                End If

                If MajorLink1 <> MajorLink2 Then
                    Return App.Common.AppState.Comparer.Compare(MajorLink1, MajorLink2)
                End If

            End If
            If _sortMode = LinkSortMode.ByControllerStream Then

                Dim ControllerStream1 As String
                Dim ControllerStream2 As String
                ' Controller stream values are compared as plain strings from each link's Signals.
                ' Links that share a value are ordered by ID.
                ControllerStream1 = link1.Signals.ControllerStream.Value
                ControllerStream2 = link2.Signals.ControllerStream.Value
                If ControllerStream1 <> ControllerStream2 Then
                    Return App.Common.AppState.Comparer.Compare(ControllerStream1, ControllerStream2)
                End If

            End If

            If _sortMode = LinkSortMode.ByTrafficNode Then
                Dim trafficNode1 As String
                Dim trafficNode2 As String
                ' Links on different traffic nodes are ordered by node value. Links on the same
                ' node fall through to ordering by ID.
                trafficNode1 = link1.TrafficNode.Value
                trafficNode2 = link2.TrafficNode.Value
                If trafficNode1 <> trafficNode2 Then
                    Return App.Common.AppState.Comparer.Compare(trafficNode1, trafficNode2)
                End If

            End If

            ' otherwise default to alphabetic
            Return App.Common.AppState.Comparer.Compare(LinkName1, LinkName2)

        End Function
    End Class
End Namespace
