Namespace RouteGraph
''' <summary>
''' A node of a route graph. Weight is the cost of passing through the node (a link's length);
''' DijkstraNode holds the node's state in the last shortest path search.
''' </summary>
Public Interface IGraphNode
    Property DijkstraNode As DijkstraNodeData
    ReadOnly Property Downstreams As IEnumerable(Of IGraphNode)
    ReadOnly Property Weight As Double
    ''' <summary>
    ''' The model item the node stands for.
    ''' </summary>
    ReadOnly Property XNode As Core.IModelObject
End Interface
End Namespace
