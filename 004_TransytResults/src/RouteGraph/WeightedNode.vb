' Wraps one model object as a route-graph node for a shortest-path search. Weight is not stored:
' each read calls the supplied function on the wrapped item, so it follows later changes to that
' item. Downstreams exposes the base class's downstream nodes, DijkstraNode holds whatever
' per-node data the search attaches, and XNode is reachable only through IGraphNode.
Namespace RouteGraph
Friend Class WeightedNode(Of T As Core.IModelObject)
    Inherits RouteNode
    Implements RouteGraph.IGraphNode

    Private _dataItem As T
    Private _weightFunction As Func(Of T, Double)
    Private _dijkstraNode As RouteGraph.DijkstraNodeData

    Public Sub New(ByVal dataItemIn As T, ByVal funcWeight As Func(Of T, Double))
        Me._dataItem = dataItemIn
        Me._weightFunction = funcWeight
    End Sub

    Public Property DijkstraNode As RouteGraph.DijkstraNodeData Implements RouteGraph.IGraphNode.DijkstraNode
        Get
            Return Me._dijkstraNode
        End Get
        Set(ByVal value As RouteGraph.DijkstraNodeData)
            Me._dijkstraNode = value
        End Set
    End Property

    Public ReadOnly Property Downstreams As IEnumerable(Of RouteGraph.IGraphNode) Implements RouteGraph.IGraphNode.Downstreams
        Get
            Return Me.DownstreamNodes
        End Get
    End Property

    Public ReadOnly Property Weight As Double Implements RouteGraph.IGraphNode.Weight
        Get
            Return Me._weightFunction(Me._dataItem)
        End Get
    End Property

    Private ReadOnly Property XNode As Core.IModelObject Implements RouteGraph.IGraphNode.XNode
        Get
            Return Me._dataItem
        End Get
    End Property

End Class
End Namespace
