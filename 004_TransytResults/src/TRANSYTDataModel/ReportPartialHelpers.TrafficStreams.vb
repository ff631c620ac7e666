' Flattens the nested network model into plain arrays for report code, one array per kind of
' record. Traffic-stream data comes from walking each arm and then its streams, and most stream
' getters reuse GetTrafficStreams, so they follow its order. Single-select queries give one entry
' per parent, aligned index-for-index with it. Nested From clauses and Where filters give arrays
' whose positions no longer match their parents.
#Region "Imports"

Imports TRANSYTDataModel.TRANSYTData

#End Region

Namespace TRANSYTDataModel
Partial Public Module ReportPartialHelpers

#Region "Public Methods"

    ''' <summary>
    ''' One entry per traffic stream, in GetTrafficStreams order, so index i here describes stream i
    ''' there.
    ''' </summary>
    Public Function GetBusesAdvanced(network As Network) As ICollection(Of BusesAdvanced)
        Dim instance = GetTrafficStreams(network)
        Return (From x In instance Select x.Buses.Advanced).ToArray()
    End Function

    Public Function GetTrams(network As Network) As ICollection(Of Trams)
        Dim instance = GetTrafficStreams(network)
        Return (From x In instance Select x.Trams).ToArray()
    End Function

    Public Function GetTramsAdvanced(network As Network) As ICollection(Of TramsAdvanced)
        Dim instance = GetTrafficStreams(network)
        Return (From x In instance Select x.Trams.Advanced).ToArray()
    End Function

    Public Function GetTrafficStreamModellingsAdvanced(network As Network) As ICollection(Of TrafficStreamModellingAdvanced)
        Dim instance = GetTrafficStreams(network)
        Return (From x In instance Select x.Modelling.Advanced).ToArray()
    End Function

    ''' <summary>
    ''' Flattens each stream's source list: a stream with three sources adds three entries and one
    ''' with none adds nothing, so positions do not match streams.
    ''' </summary>
    Public Function GetTrafficStreamSources2(network As Network) As ICollection(Of TrafficStreamSourcesSource)
        Dim instance = GetTrafficStreams(network)
        Return (From x In instance From y In x.Sources.Sources Select y).ToArray()
    End Function

    ''' <summary>
    ''' Unlike GetTrafficStreamSources2, this takes one entry object per stream and keeps stream
    ''' order.
    ''' </summary>
    Public Function GetTrafficStreamSourceEntries(network As Network) As ICollection(Of TrafficStreamSourcesEntry)
        Dim instance = GetTrafficStreams(network)
        Return (From x In instance Select x.Sources.Entry).ToArray()
    End Function

    Public Function GetTrafficStreamGiveWayData(network As Network) As ICollection(Of TrafficStreamGiveWayData)
        Dim instance = GetTrafficStreams(network)
        ' Only streams that hold give-way data contribute, so this array can be shorter than
        ' GetTrafficStreams and indexes need not line up.
        Return (From x In instance Where x.GiveWayData IsNot Nothing Select x.GiveWayData).ToArray()
    End Function

    Public Function GetTrafficStreamModellings(network As Network) As ICollection(Of TrafficStreamModelling)
        Dim instance = GetTrafficStreams(network)
        Return (From x In instance Select x.Modelling).ToArray()
    End Function

    ''' <summary>
    ''' Arms are visited in collection order, and each arm's streams follow in theirs; arms with 2
    ''' and 3 streams give 5 entries, the first two from the first arm. The result is a fixed-size
    ''' array, so adding to the returned ICollection throws NotSupportedException.
    ''' </summary>
    Public Function GetTrafficStreams(network As Network) As ICollection(Of TrafficStream)
        Return (From x In network.Arms.Arms From y In x.TrafficStreams.TrafficStreams Select y).ToArray()
    End Function

    ''' <summary>
    ''' Walks the arms itself rather than calling GetTrafficStreams, but in the same order, so
    ''' entries align with that array.
    ''' </summary>
    Public Function GetTrafficStreamSignals(network As Network) As ICollection(Of TrafficStreamSignals)
        Dim instance = network.Arms.Arms
        Return (From x In instance From y In x.TrafficStreams.TrafficStreams Select y.Signals).ToArray()
    End Function

    Public Function GetPedestrianCrossings(network As Network) As ICollection(Of PedestrianCrossing)
        Dim instance = network.PedestrianCrossings.PedestrianCrossings
        Return (From x In instance Select x).ToArray()
    End Function

    ''' <summary>
    ''' Sides of all crossings are joined in crossing order, so this array can be longer than
    ''' GetPedestrianCrossings.
    ''' </summary>
    Public Function GetPedestrianCrossingSides(network As Network) As ICollection(Of Side)
        Dim instance = network.PedestrianCrossings.PedestrianCrossings
        Return (From x In instance From y In x.Sides Select y).ToArray()
    End Function

    Public Function GetPedestrianCrossingSignals(network As Network) As ICollection(Of PedestrianCrossingSignals)
        Dim instance = network.PedestrianCrossings.PedestrianCrossings
        Return (From x In instance Select x.Signals).ToArray()
    End Function

    ''' <summary>
    ''' Same walk as GetPedestrianCrossingSides, so modelling i belongs to side i there.
    ''' </summary>
    Public Function GetSideModellings(network As Network) As ICollection(Of SideModelling)
        Dim instance = network.PedestrianCrossings.PedestrianCrossings
        Return (From x In instance From y In x.Sides Select y.Modelling).ToArray()
    End Function

    Public Function GetLinkFlares(network As Network) As ICollection(Of LinkFlaresFlare)
        Dim instance = network.Links.Links
        Return (From x In instance From y In x.Flares.Flares Select y).ToArray()
    End Function

    Public Function GetLinkGiveWayDataConflicts(network As Network) As ICollection(Of LinkGiveWayDataConflict)
        Dim instance = network.Links.Links
        ' Links without give-way data contribute no conflicts; the others add all of theirs, in
        ' link order.
        Return (From x In instance Where x.GiveWayData IsNot Nothing From y In x.GiveWayData.Conflicts Select y).ToArray()
    End Function

    Public Function GetTrafficStreamFlares(network As Network) As ICollection(Of TrafficStreamFlaresFlare)
        Dim instance = GetTrafficStreams(network)
        Return (From x In instance From y In x.Flares.Flares Select y).ToArray()
    End Function

    ''' <summary>
    ''' Links without modelling data are skipped, so indexes need not match the link list.
    ''' </summary>
    Public Function GetLinkModellingsAdvanced(network As Network) As ICollection(Of LinkModellingAdvanced)
        Dim instance = network.Links.Links
        Return (From x In instance Where x.Modelling IsNot Nothing Select x.Modelling.Advanced).ToArray()
    End Function

#End Region

End Module

End Namespace
