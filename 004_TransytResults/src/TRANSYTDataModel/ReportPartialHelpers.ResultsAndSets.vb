' Gathers flat arrays of network elements and their per-time-segment results for reports by
' walking the network's nested collections with LINQ. Each query ends in ToArray, so callers get a
' fixed snapshot built at call time. The results helpers leave the choice of entries to a
' caller-supplied predicate. The set lookups return Nothing when no set has the requested index.
Imports Core
Imports TransytResults
Imports TRANSYTDataModel.TRANSYTData

Namespace TRANSYTDataModel
    Partial Public Module ReportPartialHelpers
        Public Function GetLinkModellingsOfLinks(ByVal network As TRANSYTData.Network) As ICollection(Of LinkModellingAdvanced)
            ' Bus links here, tram links in GetLinkModellingsOfOtherLinks.
            Return (From link In network.Links.Links
                Where link.Modelling IsNot Nothing And link.IsBusLink
                Select link.Modelling.Advanced).ToArray()
        End Function

        Public Function GetLinkModellingsOfOtherLinks(ByVal network As TRANSYTData.Network) As ICollection(Of LinkModellingAdvanced)
            Return (From link In network.Links.Links
                Where link.Modelling IsNot Nothing AndAlso link.IsTramLink
                Select link.Modelling.Advanced).ToArray()
        End Function

        ''' <summary>
        ''' Flattens the results of every stream, in stream order and then results order, keeping
        ''' those the predicate accepts; for example, two streams with three and two results and a
        ''' predicate that accepts only each stream's first gives two items.
        ''' </summary>
        Public Function GetFilteredTrafficStreamResults(ByVal network As TRANSYTData.Network, ByVal predicate As Func(Of TrafficStreamResults, Boolean)) As ICollection(Of TrafficStreamResults)
            Return (From stream In GetTrafficStreams(network)
                From streamResults In stream.Resultss
                Where predicate(streamResults)
                Select streamResults).ToArray()
        End Function

        ''' <summary>
        ''' Flattens three levels: crossing, then side, then results. The predicate accepts any
        ''' ITimeSegmentItem, so a general time-segment filter can be passed in.
        ''' </summary>
        Public Function GetFilteredSideResults(ByVal network As TRANSYTData.Network, ByVal predicate As Func(Of ITimeSegmentItem, Boolean)) As ICollection(Of TRANSYTData.SideResults)
            Return (From pc In GetPedestrianCrossings(network)
                From side In pc.Sides
                From sideResults In side.Resultss
                Where predicate(sideResults)
                Select sideResults).ToArray()
        End Function

        ''' <summary>
        ''' Only Nothing entries are dropped, and the stream order is kept.
        ''' </summary>
        Public Function GetTrafficStreams2(ByVal network As TRANSYTData.Network) As ICollection(Of TrafficStream)
            Return (From stream In GetTrafficStreams(network)
                Where stream IsNot Nothing
                Select stream).ToArray()
        End Function

        Public Function GetTrafficStreamSummaries(ByVal network As TRANSYTData.Network, ByVal timePeriodNumber As Integer) As ICollection(Of FlowSummary)
            ' Unlike GetTrafficStreams2, this does not skip Nothing, so every stream gets a summary
            ' for the given time period.
            Return (From stream In GetTrafficStreams(network)
                Select New FlowSummary(stream, timePeriodNumber)).ToArray()
        End Function

        ''' <summary>
        ''' SingleOrDefault returns Nothing when no set matches, but throws
        ''' InvalidOperationException if two analysis sets share the same index.
        ''' </summary>
        Public Function GetAnalysisSetById(ByVal data As TRANSYTData.TRANSYTDATA, ByVal asRowNumber As Integer) As IModelObject
            Return data.AnalysisSets.AnalysisSets.SingleOrDefault(Function(analysisSet) analysisSet.Index.Value = asRowNumber)
        End Function

        ''' <summary>
        ''' Same rule as GetAnalysisSetById: Nothing when no demand set matches, and an exception on
        ''' a duplicate index.
        ''' </summary>
        Public Function GetDemandSetById(ByVal data As TRANSYTData.TRANSYTDATA, ByVal dsRowNumber As Integer) As IModelObject
            Return data.DemandSets.DemandSets.SingleOrDefault(Function(demandSet) demandSet.Index.Value = dsRowNumber)
        End Function

        ''' <summary>
        ''' Streams come directly from each arm's own collection rather than through
        ''' GetTrafficStreams, so the segments appear in arm order and then stream order.
        ''' </summary>
        Public Function GetPathSegments(ByVal network As TRANSYTData.Network) As ICollection(Of TRANSYTData.PathSegmentsPathSegment)
            Return (From arm In network.Arms.Arms
                From stream In arm.TrafficStreams.TrafficStreams
                From pathSegment In stream.PathSegments.PathSegments
                Select pathSegment).ToArray()
        End Function

        ''' <summary>
        ''' Lists every conflict of every link, in link order, with no filtering.
        ''' </summary>
        Public Function GetLinkGiveWayDataConflicts2(ByVal network As TRANSYTData.Network) As ICollection(Of LinkGiveWayDataConflict)
            Return (From link In network.Links.Links
                From giveWay In link.GiveWayData.Conflicts
                Select giveWay).ToArray()
        End Function

        Public Function GetPriorityTJunctions(ByVal network As TRANSYTData.Network) As ICollection(Of TJunction)
            ' Every T-junction of the network, as GetTJunctionsOfPriorityCopy.
            Return (From tJuction In network.Priority.TJunctions.TJunctions
                Where tJuction IsNot Nothing
                Select tJuction).ToArray()
        End Function

        ''' <summary>
        ''' Each call builds a new array, so changing the result leaves the network's own junction
        ''' list untouched.
        ''' </summary>
        Public Function GetTJunctionsOfPriorityCopy(ByVal network As TRANSYTData.Network) As ICollection(Of TJunction)
            Return (From tJuction In network.Priority.TJunctions.TJunctions
                Where tJuction IsNot Nothing
                Select tJuction).ToArray()
        End Function
    End Module
End Namespace
