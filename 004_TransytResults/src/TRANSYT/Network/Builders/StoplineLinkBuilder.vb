' Builds lookup tables keyed by each stopline in the given collection. BuildStoplineLinks and
' BuildStoplineGroupMap relate stoplines through shared StoplineGroups. BuildUpstreamStoplines
' lists the feeders of giveway CTM links. BuildConflictStoplines gathers downstream,
' giveway-conflict, coordinated and walk-on-red relations. Every method seeds a list for every
' stopline before its main loops, so a group, source or conflict naming a stopline outside the
' collection makes Item throw KeyNotFoundException. Contains checks keep each list free of
' duplicates, at the cost of a linear scan per addition.
Namespace Transyt.Network.Builders
Friend Class StoplineLinkBuilder
    ''' <summary>
    ''' Each list starts with its own stopline, then takes in every entry and exit of each group the
    ''' stopline belongs to. Being in two groups gives the union of both. For a group with entries A
    ''' and B and exit X, the lists are A [A, B, X], B [B, A, X] and X [X, A, B].
    ''' </summary>
    Public Shared Function BuildStoplineLinks(ByVal ilinks As System.Collections.Generic.ICollection(Of Cpdm.Stoplines.Approach), ByVal ilanetransitions As System.Collections.Generic.ICollection(Of App.NetworkSimulation.StoplineGroup)) As System.Collections.Generic.Dictionary(Of Cpdm.Stoplines.Approach, System.Collections.Generic.List(Of Cpdm.Stoplines.Approach))
        Dim dictionary As New System.Collections.Generic.Dictionary(Of Cpdm.Stoplines.Approach, System.Collections.Generic.List(Of Cpdm.Stoplines.Approach))()
        For Each linkioin As Cpdm.Stoplines.Approach In ilinks
            dictionary.Add(linkioin, New System.Collections.Generic.List(Of Cpdm.Stoplines.Approach))
            dictionary.Item(linkioin).Add(linkioin)
        Next
        For Each nodeioin As App.NetworkSimulation.StoplineGroup In ilanetransitions
            For Each entry As Cpdm.Stoplines.Approach In nodeioin.EntryStoplines
                For Each otherEntry As Cpdm.Stoplines.Approach In nodeioin.EntryStoplines
                    If Not dictionary.Item(entry).Contains(otherEntry) Then
                        dictionary.Item(entry).Add(otherEntry)
                    End If
                Next
                For Each otherEntry2 As Cpdm.Stoplines.Approach In nodeioin.ExitStoplines
                    If Not dictionary.Item(entry).Contains(otherEntry2) Then
                        dictionary.Item(entry).Add(otherEntry2)
                    End If
                Next
            Next
            For Each exitStopline As Cpdm.Stoplines.Approach In nodeioin.ExitStoplines
                For Each otherEntry3 As Cpdm.Stoplines.Approach In nodeioin.EntryStoplines
                    If Not dictionary.Item(exitStopline).Contains(otherEntry3) Then
                        dictionary.Item(exitStopline).Add(otherEntry3)
                    End If
                Next
                For Each otherExit As Cpdm.Stoplines.Approach In nodeioin.ExitStoplines
                    If Not dictionary.Item(exitStopline).Contains(otherExit) Then
                        dictionary.Item(exitStopline).Add(otherExit)
                    End If
                Next
            Next
        Next
        Return dictionary
    End Function
    ''' <summary>
    ''' Maps each stopline to the groups naming it as entry or exit, in group order. A stopline in
    ''' no group keeps an empty list.
    ''' </summary>
    Public Shared Function BuildStoplineGroupMap(ByVal ilinks As System.Collections.Generic.ICollection(Of Cpdm.Stoplines.Approach), ByVal ilanetransitions As System.Collections.Generic.ICollection(Of App.NetworkSimulation.StoplineGroup)) As System.Collections.Generic.Dictionary(Of Cpdm.Stoplines.Approach, System.Collections.Generic.List(Of App.NetworkSimulation.StoplineGroup))
        Dim dictionary As New System.Collections.Generic.Dictionary(Of Cpdm.Stoplines.Approach, System.Collections.Generic.List(Of App.NetworkSimulation.StoplineGroup))()
        For Each linkioin As Cpdm.Stoplines.Approach In ilinks
            dictionary.Add(linkioin, New System.Collections.Generic.List(Of App.NetworkSimulation.StoplineGroup))
        Next
        For Each transitionIn As App.NetworkSimulation.StoplineGroup In ilanetransitions
            For Each link As Cpdm.Stoplines.Approach In transitionIn.EntryStoplines
                If Not dictionary.Item(link).Contains(transitionIn) Then
                    dictionary.Item(link).Add(transitionIn)
                End If
            Next
            For Each link2 As Cpdm.Stoplines.Approach In transitionIn.ExitStoplines
                If Not dictionary.Item(link2).Contains(transitionIn) Then
                    dictionary.Item(link2).Add(transitionIn)
                End If
            Next
        Next
        Return dictionary
    End Function
    ''' <summary>
    ''' Only GivewayCtmLink stoplines get entries. Each gets the stopline at the upstream end of
    ''' every upstream source on each of its links; all others keep empty lists.
    ''' </summary>
    Public Shared Function BuildUpstreamStoplines(ByVal ilinks As System.Collections.Generic.ICollection(Of Cpdm.Stoplines.Approach)) As System.Collections.Generic.Dictionary(Of Cpdm.Stoplines.Approach, System.Collections.Generic.List(Of Cpdm.Stoplines.Approach))
        Dim dictionary As New System.Collections.Generic.Dictionary(Of Cpdm.Stoplines.Approach, System.Collections.Generic.List(Of Cpdm.Stoplines.Approach))()
        For Each linkioin As Cpdm.Stoplines.Approach In ilinks
            dictionary.Add(linkioin, New System.Collections.Generic.List(Of Cpdm.Stoplines.Approach))
        Next
        For Each stopline As Cpdm.Stoplines.Approach In ilinks
            If TypeOf stopline Is GivewayCtm.GivewayCtmLink Then
                For Each link As App.Stoplines.StoplineBase In stopline.links
                    For Each flowProfileIn As Cpdm.Sources.LinkSourceBase In link.UpstreamSources
                        If Not dictionary.Item(stopline).Contains(flowProfileIn.UpstreamLink.StoplineVbmixed) Then
                            dictionary.Item(stopline).Add(flowProfileIn.UpstreamLink.StoplineVbmixed)
                        End If
                    Next
                Next
            End If
        Next
        Return dictionary
    End Function
    ''' <summary>
    ''' Fills the lists in four passes, each adding to what the earlier ones put in.
    ''' </summary>
    Public Shared Function BuildConflictStoplines(ByVal ilinks As System.Collections.Generic.ICollection(Of Cpdm.Stoplines.Approach)) As System.Collections.Generic.Dictionary(Of Cpdm.Stoplines.Approach, System.Collections.Generic.List(Of Cpdm.Stoplines.Approach))
        Dim dictionary As New System.Collections.Generic.Dictionary(Of Cpdm.Stoplines.Approach, System.Collections.Generic.List(Of Cpdm.Stoplines.Approach))()
        For Each linkioin As Cpdm.Stoplines.Approach In ilinks
            dictionary.Add(linkioin, New System.Collections.Generic.List(Of Cpdm.Stoplines.Approach))
        Next
        ' First pass: the stopline at the downstream end of each downstream source of each link.
        For Each stopline As Cpdm.Stoplines.Approach In ilinks
            For Each link As App.Stoplines.StoplineBase In stopline.links
                For Each profile As Cpdm.Sources.LinkSourceBase In link.DownstreamSources
                    If Not dictionary.Item(stopline).Contains(profile.DownstreamLink.StoplineVbmixed) Then
                        dictionary.Item(stopline).Add(profile.DownstreamLink.StoplineVbmixed)
                    End If
                Next
            Next
        Next
        ' Conflicts point back: a stopline whose link lists a giveway conflict is added to the
        ' conflicting giveway stopline's list, not to its own.
        For Each parentLink As Cpdm.Stoplines.Approach In ilinks
            For Each link2 As App.Stoplines.StoplineBase In parentLink.links
                If link2.GivewayData IsNot Nothing Then
                    For Each conflict As App.Stoplines.GivewayConflict In link2.GivewayData.Conflicts
                        If Not dictionary.Item(conflict.GivewayLink.StoplineVbmixed).Contains(parentLink) Then
                            dictionary.Item(conflict.GivewayLink.StoplineVbmixed).Add(parentLink)
                        End If
                    Next
                End If
            Next
        Next
        For Each linkioin As Cpdm.Stoplines.Approach In ilinks
            ' Iterates over a copy because coordinated stoplines are appended to the same list
            ' inside the loop, and changing a list being enumerated throws
            ' InvalidOperationException. Entries appended here are not searched again in this
            ' pass.
            For Each objectToSearch As Cpdm.Stoplines.Approach In New System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)(dictionary.Item(linkioin))
                If TypeOf objectToSearch Is Cpdm.Control.StoplineModel Or TypeOf objectToSearch Is Cpdm.Control.PdmFlareController Then
                    Dim searchedObjs As New System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)()
                    ' The search can reach linkioin itself through an upstream source, in which
                    ' case it is added to its own list.
                    Transyt.Network.Builders.StoplineLinkBuilder.CollectCoordinatedStoplines(objectToSearch, searchedObjs)
                    For Each coordinationTarget As Cpdm.Stoplines.Approach In searchedObjs
                        If Not dictionary.Item(linkioin).Contains(coordinationTarget) Then
                            dictionary.Item(linkioin).Add(coordinationTarget)
                        End If
                    Next
                End If
            Next
        Next
        ' For each stopline with walk-on-red data, each conflicting input link is matched by id
        ' against the collection, and the walk-on-red stopline is added to the matched stopline's
        ' list. Every stopline sharing that id receives it.
        For Each linkioin2 As Cpdm.Stoplines.Approach In ilinks
            If linkioin2.InputData.WalkOnRedData IsNot Nothing Then
                Dim stoplineOut As NetworkModel.PedestrianCrossingInfo = linkioin2.InputData.WalkOnRedData
                For i As Integer = 0 To stoplineOut._conflicts.Count - 1
                    Dim otherEntry As NetworkModel.CtmLink = stoplineOut._conflicts.Item(i)._stopline
                    For Each link4 As Cpdm.Stoplines.Approach In ilinks
                        If link4.InputData._id = otherEntry._id AndAlso Not dictionary.Item(link4).Contains(linkioin2) Then
                            dictionary.Item(link4).Add(linkioin2)
                        End If
                    Next
                Next
            End If
        Next
        Return dictionary
    End Function
    ''' <summary>
    ''' Depth-first search that records a stopline only if it is a StoplineModel or
    ''' PdmFlareController not yet listed; the Contains check also ends cycles. A PdmFlareController
    ''' follows only downstream sources, while a StoplineModel follows both downstream and upstream
    ''' sources. A chain of such stoplines joined either way is collected, stopping at any other
    ''' kind, and the start object is included.
    ''' </summary>
    Private Shared Sub CollectCoordinatedStoplines(ByVal iillowestparentobject As Cpdm.Stoplines.Approach, ByVal isearchedobs As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach))
        If (TypeOf iillowestparentobject Is Cpdm.Control.StoplineModel Or TypeOf iillowestparentobject Is Cpdm.Control.PdmFlareController) AndAlso Not isearchedobs.Contains(iillowestparentobject) Then
            isearchedobs.Add(iillowestparentobject)
            If TypeOf iillowestparentobject Is Cpdm.Control.PdmFlareController Then
                For Each link As App.Stoplines.StoplineBase In iillowestparentobject.links
                    For Each flowProfile As Cpdm.Sources.LinkSourceBase In link.DownstreamSources
                        Transyt.Network.Builders.StoplineLinkBuilder.CollectCoordinatedStoplines(flowProfile.DownstreamLink.StoplineVbmixed, isearchedobs)
                    Next
                Next
            End If
            If TypeOf iillowestparentobject Is Cpdm.Control.StoplineModel Then
                For Each link2 As App.Stoplines.StoplineBase In iillowestparentobject.links
                    For Each downstreamProfile As Cpdm.Sources.LinkSourceBase In link2.DownstreamSources
                        Transyt.Network.Builders.StoplineLinkBuilder.CollectCoordinatedStoplines(downstreamProfile.DownstreamLink.StoplineVbmixed, isearchedobs)
                    Next
                    For Each upstreamProfile As Cpdm.Sources.LinkSourceBase In link2.UpstreamSources
                        Transyt.Network.Builders.StoplineLinkBuilder.CollectCoordinatedStoplines(upstreamProfile.UpstreamLink.StoplineVbmixed, isearchedobs)
                    Next
                Next
            End If
        End If
    End Sub
End Class
End Namespace
