Imports Core
Imports TRANSYTDataModel.TRANSYTData

Namespace RouteGraph
''' <summary>
''' Class container for dijkstra network
''' </summary>
Friend Class RoutingGraph

    ''' <summary>
    ''' Downstream builders scan this whole network, not only the elements that were turned into
    ''' nodes.
    ''' </summary>
    Private _network As Network
    ''' <summary>
    ''' Data nodes -> Dijkstra elements
    ''' </summary>
    Private _dataNodesToDijkstra As New Dictionary(Of IModelObject, RouteNode)
    ''' <summary>
    ''' Stores the referenced downstreams of each dijkstra element
    ''' </summary>
    Private _referencedDownstreams As New Dictionary(Of RouteNode, IEnumerable(Of IModelObject))

    Public ReadOnly Property Network As Network
        Get
            Return Me._network
        End Get
    End Property


    Sub New(networkIn As Network)
        Me._network = networkIn
    End Sub

    ''' <summary>
    ''' Gets an enumerable of the dijkstra values
    ''' </summary>
    ''' <value>data nodes to Dijkstra elements relation</value>
    Public ReadOnly Property DataNodesToDijkstra() As IDictionary(Of IModelObject, RouteNode)
        Get
            Return Me._dataNodesToDijkstra
        End Get
    End Property

    ''' <summary>
    ''' Method to add a key to get for the downstream
    ''' </summary>
    ''' <param name="dijkstraElement">dijkstra element</param>
    Default Public Property ReferencedDownstreams(dijkstraElement As RouteNode) As IEnumerable(Of IModelObject)
        Get
            ' Returns Nothing for an element that never had downstreams assigned, so iterating the
            ' result needs a registered element.
            If (Me._referencedDownstreams.ContainsKey(dijkstraElement)) Then
                Return Me._referencedDownstreams(dijkstraElement)
            End If
            Return Nothing
        End Get
        Set(value As IEnumerable(Of IModelObject))
            ' The first assignment wins. Later assignments for the same element are silently
            ' ignored.
            If Not Me._referencedDownstreams.ContainsKey(dijkstraElement) Then
                Me._referencedDownstreams.Add(dijkstraElement, value)
            End If
        End Set
    End Property
End Class

''' <summary>
''' Class container for DijkstraElements
''' </summary>
Friend MustInherit Class RouteNode

    ''' <summary>
    ''' Starts as an empty array, so a node that is never connected enumerates no downstreams
    ''' instead of Nothing.
    ''' </summary>
    Protected DownstreamNodes As IEnumerable(Of IGraphNode) = New IGraphNode() {}


    Public Sub SetDownstreams(downstreams As IEnumerable(Of IGraphNode))
        ' Replaces any earlier downstreams with the given reference.
        Me.DownstreamNodes = downstreams
    End Sub


End Class
End Namespace
