' Grows a working set of stoplines outward from a starting list by following upstream and
' downstream dependency maps, and sorts that set by runtime type. The constructor seeds the set
' and puts every seed on both pending lists. PropagateUpstream and PropagateDownstream each take
' one stopline off its pending list, activate its neighbours that are not yet active, and queue
' those on both lists in turn. RemoveStopline takes a stopline out of the working set and queues
' its active neighbours in its place. Each stopline that joins also merges its timestep and node
' dependencies into two deduplicated lists, which only grow.
Imports App.Stoplines
Imports App.Traffic.Flow
Imports Cpdm.Control
Imports Cpdm.Sources
Imports Cpdm.Stoplines
Imports GivewayCtm
Imports Model.Pedestrians

Namespace App.NetworkSimulation
    Friend Class DependencyTracker

        ''' <summary>
        ''' Every stopline that has ever joined the working set. RemoveStopline leaves entries here,
        ''' so unlike _activeStoplines this list only grows.
        ''' </summary>
        Public _processedStoplines As List(Of Approach) = New List(Of Approach)
        ''' <summary>
        ''' Stoplines whose upstream dependencies are still to be followed. A stopline that joins is
        ''' added to both this list and _pendingDownstream.
        ''' </summary>
        Public _pendingUpstream As List(Of Approach) = New List(Of Approach)
        Public _pendingDownstream As List(Of Approach) = New List(Of Approach)
        ''' <summary>
        ''' The current working set. Its Contains check is what stops propagation from activating a
        ''' stopline twice.
        ''' </summary>
        Public _activeStoplines As List(Of Approach) = New List(Of Approach)

        ''' <summary>
        ''' These four lists hold the active stoplines split by runtime type. Each one is added to
        ''' and removed from alongside _activeStoplines.
        ''' </summary>
        Public _ctmStoplines As List(Of GivewayCtmLink) = New List(Of GivewayCtmLink)
        Public _sourceStoplines As List(Of GivewayLinkModel) = New List(Of GivewayLinkModel)
        Public _fixedStoplines As List(Of PdmFlareController) = New List(Of PdmFlareController)
        Public _priorityStoplines As List(Of PedestrianStopline) = New List(Of PedestrianStopline)

        ''' <summary>
        ''' The node groups and timestep dependencies of every stopline that has joined, each entry
        ''' held once. RemoveStopline does not take entries out.
        ''' </summary>
        Public _nodeDependencyList As List(Of StoplineGroup) = New List(Of StoplineGroup)
        Public _timestepDependencyList As List(Of Approach) = New List(Of Approach)

        ''' <summary>
        ''' Each input stopline must be a key of the timestep and node trees, or the Dictionary
        ''' indexer throws KeyNotFoundException. The upstream and downstream trees are only read
        ''' later. The input list gets no Contains check, so a stopline listed twice is added twice
        ''' to the active, processed and pending lists.
        ''' </summary>
        Public Sub New(ByVal stoplinesToCalcIn As List(Of Approach), ByVal upstreamDependancyTreeIn As Dictionary(Of Approach, List(Of Approach)), ByVal downstreamDependancyTreeIn As Dictionary(Of Approach, List(Of Approach)), ByVal nodeDependancyTreeIn As Dictionary(Of Approach, List(Of StoplineGroup)), ByVal timestepDependancyTreeIn As Dictionary(Of Approach, List(Of Approach)))
            Me._downstreamDependencyTree = downstreamDependancyTreeIn
            Me._upstreamDependencyTree = upstreamDependancyTreeIn
            Me._nodeDependencyTree = nodeDependancyTreeIn
            Me._timestepDependencyTree = timestepDependancyTreeIn
            For Each stopline As Approach In stoplinesToCalcIn
                Me._activeStoplines.Add(stopline)
                Me._processedStoplines.Add(stopline)
                ' A stopline goes into each typed list whose type it matches. A Nothing entry
                ' matches none of them, but the dictionary lookups below throw on a Nothing key.
                If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is GivewayLinkModel Then
                    Me._sourceStoplines.Add(DirectCast(stopline, GivewayLinkModel))
                End If
                If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is GivewayCtmLink Then
                    Me._ctmStoplines.Add(DirectCast(stopline, GivewayCtmLink))
                End If
                If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is PdmFlareController Then
                    Me._fixedStoplines.Add(DirectCast(stopline, PdmFlareController))
                End If
                If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is PedestrianStopline Then
                    Me._priorityStoplines.Add(DirectCast(stopline, PedestrianStopline))
                End If
                ' Seeds are queued in both directions, the same as stoplines that propagation adds
                ' later.
                Me._pendingUpstream.Add(stopline)
                Me._pendingDownstream.Add(stopline)
                ' Linear Contains checks keep the merged lists free of duplicates, at a cost that
                ' grows with list size.
                For Each nextstoptimer As Approach In Me._timestepDependencyTree(stopline)
                    If Not Me._timestepDependencyList.Contains(nextstoptimer) Then
                        Me._timestepDependencyList.Add(nextstoptimer)
                    End If
                Next
                For Each nextnode As StoplineGroup In Me._nodeDependencyTree(stopline)
                    If Not Me._nodeDependencyList.Contains(nextnode) Then
                        Me._nodeDependencyList.Add(nextnode)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Current must be a key of the upstream tree. With no upstream entries it returns False
        ''' and current stays on _pendingUpstream. Otherwise current leaves _pendingUpstream, each
        ''' inactive upstream dependency is registered as in the constructor, and the result is True
        ''' only if at least one was new. Example: with upstreams B and C and B already active, only
        ''' C is added and the result is True. With both active the result is False, but current has
        ''' still left the pending list.
        ''' </summary>
        Public Function PropagateUpstream(ByVal current As Approach) As Boolean

            If Me._upstreamDependencyTree(current).Count = 0 Then
                Return False
            Else
                Me._pendingUpstream.Remove(current)
                Dim added As Boolean = False
                For Each stopline As Approach In Me._upstreamDependencyTree(current)
                    If Not Me._activeStoplines.Contains(stopline) Then
                        Me._activeStoplines.Add(stopline)
                        Me._processedStoplines.Add(stopline)

                        If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is GivewayLinkModel Then
                            Me._sourceStoplines.Add(DirectCast(stopline, GivewayLinkModel))
                        End If
                        If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is GivewayCtmLink Then
                            Me._ctmStoplines.Add(DirectCast(stopline, GivewayCtmLink))
                        End If
                        If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is PdmFlareController Then
                            Me._fixedStoplines.Add(DirectCast(stopline, PdmFlareController))
                        End If
                        If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is PedestrianStopline Then
                            Me._priorityStoplines.Add(DirectCast(stopline, PedestrianStopline))
                        End If
                        ' A newly activated stopline is queued in both directions, so propagation
                        ' goes on spreading through it each way.
                        Me._pendingUpstream.Add(stopline)
                        Me._pendingDownstream.Add(stopline)

                        For Each nextstoptimer As Approach In Me._timestepDependencyTree(stopline)
                            If Not Me._timestepDependencyList.Contains(nextstoptimer) Then
                                Me._timestepDependencyList.Add(nextstoptimer)
                            End If
                        Next
                        For Each nextnode As StoplineGroup In Me._nodeDependencyTree(stopline)
                            If Not Me._nodeDependencyList.Contains(nextnode) Then
                                Me._nodeDependencyList.Add(nextnode)
                            End If
                        Next
                        added = True
                    End If
                Next
                Return added
            End If

        End Function

        ''' <summary>
        ''' Works like PropagateUpstream over the downstream tree. It also returns False, leaving
        ''' current on _pendingDownstream, when current.InputData.HasDownstreams is False. Or
        ''' evaluates both sides, so current must be a key of the downstream tree even in that case.
        ''' </summary>
        Public Function PropagateDownstream(ByVal current As Approach) As Boolean
            If Me._downstreamDependencyTree(current).Count = 0 Or Not current.InputData.HasDownstreams Then
                Return False
            Else
                Me._pendingDownstream.Remove(current)
                Dim added As Boolean = False
                For Each stopline As Approach In Me._downstreamDependencyTree(current)
                    If Not Me._activeStoplines.Contains(stopline) Then
                        Me._activeStoplines.Add(stopline)
                        Me._processedStoplines.Add(stopline)
                        If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is GivewayLinkModel Then
                            Me._sourceStoplines.Add(DirectCast(stopline, GivewayLinkModel))
                        End If
                        If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is GivewayCtmLink Then
                            Me._ctmStoplines.Add(DirectCast(stopline, GivewayCtmLink))
                        End If
                        If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is PdmFlareController Then
                            Me._fixedStoplines.Add(DirectCast(stopline, PdmFlareController))
                        End If
                        If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is PedestrianStopline Then
                            Me._priorityStoplines.Add(DirectCast(stopline, PedestrianStopline))
                        End If
                        Me._pendingUpstream.Add(stopline)
                        Me._pendingDownstream.Add(stopline)
                        For Each nextstoptimer As Approach In Me._timestepDependencyTree(stopline)
                            If Not Me._timestepDependencyList.Contains(nextstoptimer) Then
                                Me._timestepDependencyList.Add(nextstoptimer)
                            End If
                        Next
                        For Each nextnode As StoplineGroup In Me._nodeDependencyTree(stopline)
                            If Not Me._nodeDependencyList.Contains(nextnode) Then
                                Me._nodeDependencyList.Add(nextnode)
                            End If
                        Next
                        added = True
                    End If
                Next
                Return added
            End If
        End Function

        ''' <summary>
        ''' Drops the stopline from the active and typed lists only. It stays in _processedStoplines
        ''' and on any pending list, and its merged dependencies stay as well. If it was still
        ''' pending upstream, each active stopline that its links feed through DownstreamSources is
        ''' queued once for upstream propagation. If it was pending downstream, each active stopline
        ''' that feeds its links through UpstreamSources is queued once for downstream propagation.
        ''' </summary>
        Public Sub RemoveStopline(ByVal stopline As Approach)
            Me._activeStoplines.Remove(stopline)
            If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is GivewayLinkModel Then
                Me._sourceStoplines.Remove(DirectCast(stopline, GivewayLinkModel))
            End If
            If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is GivewayCtmLink Then
                Me._ctmStoplines.Remove(DirectCast(stopline, GivewayCtmLink))
            End If
            If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is PdmFlareController Then
                Me._fixedStoplines.Remove(DirectCast(stopline, PdmFlareController))
            End If
            If CObj(stopline) IsNot Nothing And TypeOf (stopline) Is PedestrianStopline Then
                Me._priorityStoplines.Remove(DirectCast(stopline, PedestrianStopline))
            End If
            If Me._pendingUpstream.Contains(stopline) Then
                ' Walks link by link. For each source that leaves one of this stopline's links,
                ' DownstreamLink.StoplineVbmixed is the stopline at the far end.
                For Each nextlink As StoplineBase In stopline.links
                    For Each nextsink As LinkSourceBase In nextlink.DownstreamSources
                        If Me._activeStoplines.Contains(nextsink.DownstreamLink.StoplineVbmixed) Then
                            If Not Me._pendingUpstream.Contains(nextsink.DownstreamLink.StoplineVbmixed) Then
                                Me._pendingUpstream.Add(nextsink.DownstreamLink.StoplineVbmixed)
                            End If
                        End If
                    Next
                Next
            End If
            If Me._pendingDownstream.Contains(stopline) Then
                For Each nextlink As StoplineBase In stopline.links
                    For Each nextsource As LinkSourceBase In nextlink.UpstreamSources
                        If Me._activeStoplines.Contains(nextsource.UpstreamLink.StoplineVbmixed) Then
                            If Not Me._pendingDownstream.Contains(nextsource.UpstreamLink.StoplineVbmixed) Then
                                Me._pendingDownstream.Add(nextsource.UpstreamLink.StoplineVbmixed)
                            End If
                        End If
                    Next
                Next
            End If
        End Sub


        ''' <summary>
        ''' Dependency maps keyed by stopline, supplied by the constructor. The empty dictionary
        ''' given to _nodeDependencyTree here is replaced there.
        ''' </summary>
        Private _timestepDependencyTree As Dictionary(Of Approach, List(Of Approach))
        Private _nodeDependencyTree As Dictionary(Of Approach, List(Of StoplineGroup)) = New Dictionary(Of Approach, List(Of StoplineGroup))
        Private _downstreamDependencyTree As Dictionary(Of Approach, List(Of Approach))
        Private _upstreamDependencyTree As Dictionary(Of Approach, List(Of Approach))

    End Class
End Namespace
