Namespace RouteGraph
''' <summary>
''' Dijkstra's shortest paths over IGraphNode. The cost of a path is the sum of the weights of all
''' its nodes, origin and destination included; weights must not be negative.
''' </summary>
Public Class DijkstraSolver

    ''' <summary>
    ''' Finds the cheapest path from origin to every node reachable from it, leaving the result in
    ''' each reachable node's DijkstraNode. Nodes not reachable keep the state of an earlier search.
    ''' </summary>
    Private Shared Sub Solve(ByVal origin As IGraphNode)
        ' Fresh state for every node the search can reach, so results of an earlier search from
        ' another origin are not mixed in.
        Dim reachable As New HashSet(Of IGraphNode)
        Dim pending As New Stack(Of IGraphNode)
        pending.Push(origin)
        reachable.Add(origin)
        While pending.Count > 0
            Dim node As IGraphNode = pending.Pop()
            node.DijkstraNode = New DijkstraNodeData With {.Origin = origin}
            For Each downstream As IGraphNode In node.Downstreams
                If reachable.Add(downstream) Then pending.Push(downstream)
            Next
        End While

        origin.DijkstraNode.Distance = origin.Weight
        Dim open As New List(Of IGraphNode) From {origin}
        While open.Count > 0
            Dim nearest As IGraphNode = open(0)
            For Each candidate As IGraphNode In open
                If candidate.DijkstraNode.Distance < nearest.DijkstraNode.Distance Then nearest = candidate
            Next
            open.Remove(nearest)
            nearest.DijkstraNode.Settled = True

            For Each downstream As IGraphNode In nearest.Downstreams
                Dim state As DijkstraNodeData = downstream.DijkstraNode
                If state.Settled Then Continue For
                Dim distance As Double = nearest.DijkstraNode.Distance + downstream.Weight
                If distance < state.Distance Then
                    If Double.IsPositiveInfinity(state.Distance) Then open.Add(downstream)
                    state.Distance = distance
                    state.Previous = nearest
                End If
            Next
        End While
    End Sub

    ''' <summary>
    ''' The cheapest path from origin to destination, origin first, or Nothing where there is none.
    ''' </summary>
    Public Shared Function FindShortestPath(ByVal origin As IGraphNode, ByVal destination As IGraphNode) As List(Of IGraphNode)
        Solve(origin)
        ' Only a state written by this search counts: a node this search never reached may still
        ' hold one from a search from another origin.
        If destination.DijkstraNode Is Nothing OrElse destination.DijkstraNode.Origin IsNot origin OrElse Double.IsPositiveInfinity(destination.DijkstraNode.Distance) Then Return Nothing
        Dim path As New List(Of IGraphNode)
        Dim node As IGraphNode = destination
        While node IsNot Nothing
            path.Insert(0, node)
            node = node.DijkstraNode.Previous
        End While
        Return path
    End Function

End Class
End Namespace
