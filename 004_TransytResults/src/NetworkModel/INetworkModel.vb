' The simulated network: signal plan, links as Approaches, stoplines as CtmLinks, flare trees,
' signalized networks and the number of time segments, with lookups by ID and by data-model
' object.
Namespace NetworkModel
    Public Interface INetworkModel
        ReadOnly Property signals As SignalControl.SignalPlan
        ReadOnly Property links As ICollection(Of Approach)
        ReadOnly Property stoplines As ICollection(Of CtmLink)
        ReadOnly Property stoplinesByID(ByVal id As String) As CtmLink
        ReadOnly Property FlareTrees As ICollection(Of StoplineNode)
        ReadOnly Property NumberOfTimesegments As Integer
        ReadOnly Property networks As ICollection(Of SignalizedNetwork)
        ReadOnly Property LinksUnmerged(ByVal id As String) As Approach
        ''' <summary>
        ''' linksByID is the default property, so indexing the model with an ID looks up a link;
        ''' LinksUnmerged also takes an ID.
        ''' </summary>
        Default ReadOnly Property linksByID(ByVal id As String) As Approach
        ''' <summary>
        ''' Links fed from another network, with the links feeding them and their flow multipliers.
        ''' </summary>
        ReadOnly Property NetworkConnections As List(Of Tuple(Of Approach, List(Of Tuple(Of Approach, Double))))
        ''' <summary>
        ''' The Find functions map a data-model link, traffic stream or side to its Approach or
        ''' CtmLink, one of them going by the opposite side.
        ''' </summary>
        Function FindLink(ByVal link As TRANSYTDataModel.TRANSYTData.ILink) As Approach
        Function FindStopline(ByVal link As TRANSYTDataModel.TRANSYTData.ILink) As CtmLink
        Function FindStoplineByStream(ByVal stream As TRANSYTDataModel.TRANSYTData.TrafficStream) As CtmLink
        Function FindStoplineBySide(ByVal side As TRANSYTDataModel.TRANSYTData.Side) As CtmLink
        Function FindStoplineByOppositeSide(ByVal side As TRANSYTDataModel.TRANSYTData.Side) As CtmLink
        Sub Dispose()
    End Interface
End Namespace
