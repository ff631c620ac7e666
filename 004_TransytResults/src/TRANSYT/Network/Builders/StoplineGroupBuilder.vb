' Splits stoplines into groups of entries and the exits they feed. CollectGroup grows each group
' by alternating between an entry's downstream stoplines and those exits' upstream stoplines.
' Candidates are taken from shared entry and exit pools, so a stopline joins at most one grown
' group. Stoplines with no upstreams or no downstreams are taken out of the pools first. A final
' filter keeps only groups with both entries and exits.
Namespace Transyt.Network.Builders
Friend Class StoplineGroupBuilder
    Public Shared Function BuildStoplineGroups(ByVal objectsList As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)) As System.Collections.Generic.List(Of App.NetworkSimulation.StoplineGroup)
        ' Copies, so removing candidates leaves objectsList itself unchanged.
        Dim entryCandidates As New System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)(objectsList)
        Dim exitCandidates As New System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)(objectsList)
        Dim groups As New System.Collections.Generic.List(Of App.NetworkSimulation.StoplineGroup)()
        Dim entries As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)
        Dim exits As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)
        Dim entries2 As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)
        Dim exits2 As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)
        ' A stopline with neither upstreams nor downstreams leaves both pools and gets two groups.
        For Each startingObject As Cpdm.Stoplines.Approach In objectsList
            If Not startingObject.InputData.HasUpstreams Then
                entries = New System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)()
                exits = New System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)()
                exitCandidates.Remove(startingObject)
                exits.Add(startingObject)
                ' This group has no entries, and the group made below has no exits. The final
                ' filter therefore drops both, and this loop's lasting effect is only the pool
                ' removals.
                groups.Add(New App.NetworkSimulation.StoplineGroup(entries, exits))
            End If
            If Not startingObject.InputData.HasDownstreams Then
                entries2 = New System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)()
                exits2 = New System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)()
                entryCandidates.Remove(startingObject)
                entries2.Add(startingObject)
                groups.Add(New App.NetworkSimulation.StoplineGroup(entries2, exits2))
            End If
        Next
        ' Each pass seeds a group with the first remaining entry. Entry A feeding exits X and Y,
        ' with entry B also feeding Y, gives entries A and B and exits X and Y. The loop ends once
        ' CollectGroup has used up the entry pool.
        If entryCandidates.Count > 0 Then
            Do
                Dim startingObject2 As Cpdm.Stoplines.Approach = entryCandidates.Item(0)
                entryCandidates.Remove(startingObject2)
                Dim entries3 As New System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)()
                Dim exits3 As New System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)()
                Transyt.Network.Builders.StoplineGroupBuilder.CollectGroup(entryCandidates, exitCandidates, entries3, exits3, startingObject2, True)
                groups.Add(New App.NetworkSimulation.StoplineGroup(entries3, exits3))
            Loop While entryCandidates.Count > 0
        End If
        Dim list As System.Collections.Generic.List(Of App.NetworkSimulation.StoplineGroup) = New System.Collections.Generic.List(Of App.NetworkSimulation.StoplineGroup)()
        For Each item As App.NetworkSimulation.StoplineGroup In groups
            ' And evaluates both sides. A grown group whose entries reach no exit left in the pool
            ' is also dropped here.
            If item.EntryStoplines.Count > 0 And item.ExitStoplines.Count > 0 Then
                list.Add(item)
            End If
        Next
        Return list
    End Function
    ''' <summary>
    ''' With isupstream True, startingObject is treated as an entry and its downstream sources lead
    ''' to exits. With False, it is an exit and its upstream sources lead to entries. The two added
    ''' lists stop a stopline from being listed twice in one group.
    ''' </summary>
    Private Shared Sub CollectGroup(ByVal ientrystoplines As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach), ByVal iexitstoplines As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach), ByVal ientriesadded As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach), ByVal iexitsadded As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach), ByVal startingObject As Cpdm.Stoplines.Approach, ByVal isupstream As Boolean)
        If isupstream Then
            If Not ientriesadded.Contains(startingObject) Then
                ientriesadded.Add(startingObject)
                For Each link As App.Stoplines.StoplineBase In startingObject.links
                    For Each source As Cpdm.Sources.LinkSourceBase In link.DownstreamSources
                        Dim stoplineVbmixed As Cpdm.Stoplines.Approach = source.DownstreamLink.StoplineVbmixed
                        ' The pool check and removal before recursing claim the stopline for this
                        ' group only, which also ends cycles between entries and exits.
                        If iexitstoplines.Contains(stoplineVbmixed) Then
                            iexitstoplines.Remove(stoplineVbmixed)
                            Transyt.Network.Builders.StoplineGroupBuilder.CollectGroup(ientrystoplines, iexitstoplines, ientriesadded, iexitsadded, stoplineVbmixed, False)
                        End If
                    Next
                Next
            End If
        ElseIf Not iexitsadded.Contains(startingObject) Then
            iexitsadded.Add(startingObject)
            For Each link2 As App.Stoplines.StoplineBase In startingObject.links
                For Each source2 As Cpdm.Sources.LinkSourceBase In link2.UpstreamSources
                    Dim stoplineVbmixed2 As Cpdm.Stoplines.Approach = source2.UpstreamLink.StoplineVbmixed
                    ' An entry reached here is removed from the pool, so the outer Do loop will
                    ' not seed another group with it.
                    If ientrystoplines.Contains(stoplineVbmixed2) Then
                        ientrystoplines.Remove(stoplineVbmixed2)
                        Transyt.Network.Builders.StoplineGroupBuilder.CollectGroup(ientrystoplines, iexitstoplines, ientriesadded, iexitsadded, stoplineVbmixed2, True)
                    End If
                Next
            Next
        End If
    End Sub
End Class
End Namespace
