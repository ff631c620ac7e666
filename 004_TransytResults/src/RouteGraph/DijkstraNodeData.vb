Namespace RouteGraph
''' <summary>
''' A node's state in a shortest path search from Origin: the cost of the best path found to it from the
''' origin (its own weight included), the node before it on that path, and whether that cost is
''' final.
''' </summary>
Public Class DijkstraNodeData
    Public Origin As IGraphNode = Nothing
    Public Distance As Double = Double.PositiveInfinity
    Public Previous As IGraphNode = Nothing
    Public Settled As Boolean = False
End Class
End Namespace
