' Builds a routing graph over a TRANSYT network and uses it to add the shortest routes between
' origin-destination locations. BuildRouteNodeMap wraps each link, traffic stream, pedestrian
' crossing entry and exit link, and OD location in a WeightedNode, and records in a RoutingGraph
' the model objects downstream of each node. Only after all nodes exist does it turn those objects
' into node references. Downstream relations come from matching identifiers: an element's ID is
' matched against other elements' Link or TrafficStream sources and against OD locations' Exits,
' and an OD location's Entries are matched against element IDs. ChooseBestRoutesForEachCombination
' builds this map for each OD matrix, runs DijkstraSolver for every ordered pair of its locations,
' and stores each path it finds as a route.
Imports App.TransytHelpers
Imports Core
Imports RouteGraph
Imports TransytResults
Imports TRANSYTDataModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TRANSYT_GUI.Utilities.PathFinding
''' <summary>
''' Class for Path finding from/to transyt Data
''' </summary>
Public Class RouteFindingTransyt
#Region "Members"
#End Region ' Members

#Region "Methods"

    ''' <summary>
    ''' Constructs a dictionary of IModelObject -> IGraphNode (source <- object) from main objects (Nodes and OD's) to desired links and OD's 
    ''' </summary>
    ''' <param name="transytNetwork">network to extract values</param>
    ''' <param name="locations">Locations to extract values</param>
    ''' <returns>dictionary [KeyFrom:IModelObject - ValueTo:IGraphNode]</returns>
    Public Shared Function BuildRouteNodeMap(transytNetwork As Network, locations As IEnumerable(Of ODMatrixLocationsLocation)) As IDictionary(Of IModelObject, IGraphNode)

        'Creation of transyt network
        Dim dijkstraNetwork = New RoutingGraph(transytNetwork)
        ' Each creator below adds its nodes to DataNodesToDijkstra with Dictionary.Add, so a model
        ' object reached twice throws ArgumentException. An example is an entry link shared by two
        ' crossing sides, or an OD location listed twice in the locations.
        Dim dijkstraElements = New List(Of RouteNode)
        dijkstraElements.AddRange(CreateDijkstraElementsLinks(transytNetwork.Links.Links, dijkstraNetwork))
        dijkstraElements.AddRange(CreateDijkstraElementsLaneGroup(ReportPartialHelpers.GetTrafficStreams(transytNetwork), dijkstraNetwork))
        dijkstraElements.AddRange(CreateDijkstraElementsPedestrianCrossing(ReportPartialHelpers.GetPedestrianCrossings(transytNetwork), dijkstraNetwork))
        ' The locations passed in decide which OD nodes exist. Elements whose IDs appear in Exits
        ' of a location not in this list get no edge to it, because that location is never in the
        ' map.
        dijkstraElements.AddRange(CreateDijkstraElementsOD(locations, dijkstraNetwork))
        ' This second pass has to wait until every node has been created. When a link is created,
        ' a traffic stream downstream of it is not yet in DataNodesToDijkstra, because streams are
        ' created after links. Resolving the downstreams at creation time would silently drop that
        ' edge.
        For Each dijk In dijkstraElements
            Dim downStreams = GetDownstreamsToConnect(dijk, dijkstraNetwork)
            dijk.SetDownstreams(downStreams)
        Next

        'transform back to dictionary
        Dim resultDictionary As New Dictionary(Of IModelObject, IGraphNode)
        ' The result keeps the map's keys: each Link, TrafficStream, EntryLink, ExitLink and
        ' ODMatrixLocationsLocation created above.
        For Each dataNodeToResolveDijkstra In dijkstraNetwork.DataNodesToDijkstra
            ' The cast relies on each RouteNode built here being a WeightedNode that can be used
            ' as an IGraphNode.
            resultDictionary.Add(dataNodeToResolveDijkstra.Key, CType(dataNodeToResolveDijkstra.Value, IGraphNode))
        Next

        Return resultDictionary
    End Function

    ''' <summary>
    ''' Gets all the downstreams to connect with the network
    ''' </summary>
    ''' <param name="dijkstraElement">dijkstra element to obtain downstreams</param>
    ''' <param name="dijkstraNetwork">instance to resolve datanodes</param>
    ''' <returns>Downstreams to add to the Dijkstra element</returns>
    Private Shared Function GetDownstreamsToConnect(dijkstraElement As RouteNode, dijkstraNetwork As RoutingGraph) As IEnumerable(Of IGraphNode)
        ' Downstream objects that were never given a node are skipped rather than failing.
        ' Duplicates in the recorded list, such as an ID listed twice in a location's Exits,
        ' become duplicate edges.
        Dim result As New List(Of IGraphNode)

        ' The indexer returns Nothing for an unregistered node, and For Each over Nothing would
        ' throw. Every node passed here was registered by its creator before this pass runs.
        For Each downstream In dijkstraNetwork(dijkstraElement)
            If (dijkstraNetwork.DataNodesToDijkstra.ContainsKey(downstream)) Then
                result.Add(CType(dijkstraNetwork.DataNodesToDijkstra(downstream), IGraphNode))
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Creates all the Links as Dijkstra Elements for FromTo
    ''' </summary>
    ''' <param name="links">links to extract from network</param>
    ''' <param name="dijkstraNetwork">instance of dijkstra network to add</param>
    ''' <returns>list of dijkstra elements</returns>
    Private Shared Function CreateDijkstraElementsLinks(links As IEnumerable(Of Link), dijkstraNetwork As RoutingGraph) As IEnumerable(Of RouteNode)
        Dim result As New List(Of RouteNode)
        For Each linkInfo In links
            Dim linkInfoKey = linkInfo.UniqueID.Value

            ' The weight function gives the link length in metres, which makes a path's cost its
            ' total length.
            Dim result2 As New WeightedNode(Of Link)(linkInfo, Function(item) item.Length.Value.metre)
            Dim linkDownstreams = GetLinkDownstreams(linkInfo, dijkstraNetwork)

            ' The RoutingGraph indexer ignores a second assignment for the same node. Each node
            ' here is new, so its first and only downstream list is kept.
            dijkstraNetwork(result2) = linkDownstreams
            dijkstraNetwork.DataNodesToDijkstra.Add(linkInfo, result2)
            result.Add(result2)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Creates all the traffic streams as Dijkstra Elements for FromTo
    ''' </summary>
    ''' <param name="trafficStreams">Traffic streams to extract from network</param>
    ''' <param name="dijkstraNetwork">instance of dijkstra network to add</param>
    ''' <returns>list of dijkstra elements</returns>
    Private Shared Function CreateDijkstraElementsLaneGroup(trafficStreams As IEnumerable(Of TrafficStream), dijkstraNetwork As RoutingGraph) As IEnumerable(Of RouteNode)
        Dim result As New List(Of RouteNode)
        For Each trafficStreamInfo In trafficStreams
            Dim laneGroupKey = trafficStreamInfo.DisplayID.ToString
            ' Traffic streams are keyed in the map by the TrafficStream object itself. The string
            ' ID is only used when matching sources and OD Exits.
            Dim result2 As New WeightedNode(Of TrafficStream)(trafficStreamInfo, Function(item) item.Length.Value.metre)
            Dim laneGroupDownstreams = GetLaneGroupDownstreams(trafficStreamInfo, dijkstraNetwork)
            dijkstraNetwork(result2) = laneGroupDownstreams
            dijkstraNetwork.DataNodesToDijkstra.Add(trafficStreamInfo, result2)
            result.Add(result2)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Creates two nodes for each crossing side, one for its EntryLink and one for its ExitLink,
    ''' both weighted by length in metres. Each side's links are registered under their own objects,
    ''' so a link shared by two sides makes the second Add throw.
    ''' </summary>
    Private Shared Function CreateDijkstraElementsPedestrianCrossing(pedestrianCrossings As IEnumerable(Of PedestrianCrossing), dijkstraNetwork As RoutingGraph) As IEnumerable(Of RouteNode)
        Dim result As New List(Of RouteNode)
        For Each pedestrianCrossingInfo In pedestrianCrossings
            For Each side In pedestrianCrossingInfo.Sides
                Dim result2 As New WeightedNode(Of EntryLink)(side.EntryLink, Function(entry) entry.Length.Value.metre)
                Dim pedestrianCrossingDownstreams = GetPedestrianEntryDownstreams(side.EntryLink, dijkstraNetwork)
                dijkstraNetwork(result2) = pedestrianCrossingDownstreams
                dijkstraNetwork.DataNodesToDijkstra.Add(side.EntryLink, result2)
                result.Add(result2)

                Dim result3 As New WeightedNode(Of ExitLink)(side.ExitLink, Function(exitItem As ExitLink) exitItem.Length.Value.metre)
                pedestrianCrossingDownstreams = GetPedestrianExitDownstreams(side.ExitLink, dijkstraNetwork)
                dijkstraNetwork(result3) = pedestrianCrossingDownstreams
                dijkstraNetwork.DataNodesToDijkstra.Add(side.ExitLink, result3)
                result.Add(result3)
            Next
        Next
        Return result
    End Function
    ''' <summary>
    ''' Creates all the Ods as Dijkstra Elements for FromTo
    ''' </summary>
    ''' <param name="ODsLinks">Locations to extract from network</param>
    ''' <param name="dijkstraNetwork">instance of dijkstra network to add</param>
    ''' <returns>list of dijkstra elements</returns>
    Private Shared Function CreateDijkstraElementsOD(ODsLinks As IEnumerable(Of ODMatrixLocationsLocation), dijkstraNetwork As RoutingGraph) As IEnumerable(Of RouteNode)
        Dim result As New List(Of RouteNode)
        For Each odInfo In ODsLinks
            ' OD locations have zero weight, so the origin and destination at the ends of a path
            ' add nothing to its length.
            Dim result2 As New WeightedNode(Of ODMatrixLocationsLocation)(odInfo, Function(odLocation As ODMatrixLocationsLocation) 0)
            Dim odDownstreams = GetDownstreamsToODs(odInfo, dijkstraNetwork)
            dijkstraNetwork(result2) = odDownstreams
            dijkstraNetwork.DataNodesToDijkstra.Add(odInfo, result2)
            result.Add(result2)
        Next
        Return result
    End Function


    ''' <summary>
    ''' Finds the elements a link flows into by scanning the whole network. Each call is linear in
    ''' the number of links, streams and locations, so building all links is quadratic.
    ''' </summary>
    Private Shared Function GetLinkDownstreams(targetLink As Link, dijkstraNetwork As RoutingGraph) As List(Of IModelObject)
        Dim result As New List(Of IModelObject)
        Dim displayId = targetLink.UniqueID.Value
        Dim links = dijkstraNetwork.Network.Links.Links

        For Each linkInfo In links
            For Each source In linkInfo.Sources.Sources
                ' Links and traffic streams use different source-kind enums,
                ' SourceTypeProperty.SourceTypeKind and SourceTypeNode.SourceKind. Each scan must
                ' compare against its own one.
                If source.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link Then
                    If source.SourceLink.Value = displayId Then
                        result.Add(linkInfo)
                    End If
                End If
            Next
        Next
        For Each lane In ReportPartialHelpers.GetTrafficStreams(dijkstraNetwork.Network)
            For Each source In lane.Sources.Sources
                If source.SourceType.Value = SourceTypeNode.SourceKind.Link Then
                    If source.SourceLink.Value = displayId Then
                        result.Add(lane)
                    End If
                End If
            Next
        Next


        ' A location whose Exits CSV contains this link's UniqueID is reachable from the link,
        ' which makes the link a possible last element of a route to that location.
        For Each odLocation In ReportPartialHelpers.GetODMatrixLocations(dijkstraNetwork.Network)
            For Each odExit In odLocation.Exits.ValueCsv
                If (odExit = displayId) Then
                    result.Add(odLocation)
                End If
            Next
        Next

        Return result
    End Function


    ''' <summary>
    ''' Same pattern as GetLinkDownstreams, but the traffic stream is identified by the ID from
    ''' ArmTrafficStreamId.BuildTrafficStreamId(..., False). Sources and OD Exits must use that form
    ''' for a match.
    ''' </summary>
    Private Shared Function GetLaneGroupDownstreams(trafficStreamIn As TrafficStream, dijkstraNetwork As RoutingGraph) As List(Of IModelObject)
        Dim result As New List(Of IModelObject)

        Dim displayId = ArmTrafficStreamId.BuildTrafficStreamId(trafficStreamIn, False)
        Dim links = dijkstraNetwork.Network.Links.Links
        For Each linkInfo In links
            For Each source In linkInfo.Sources.Sources
                ' Only sources whose kind is TrafficStream are compared. A link whose Link source
                ' happens to equal this ID is not treated as downstream.
                If source.SourceType.Value = SourceTypeProperty.SourceTypeKind.TrafficStream Then
                    If source.SourceTrafficStream.Value = displayId Then
                        result.Add(linkInfo)
                    End If
                End If
            Next
        Next

        ' Streams can feed other streams, which gives stream-to-stream edges within the network.
        Dim trafficStreams = ReportPartialHelpers.GetTrafficStreams(dijkstraNetwork.Network)
        For Each trafficStreamInfo In trafficStreams
            For Each source In trafficStreamInfo.Sources.Sources
                If source.SourceType.Value = SourceTypeNode.SourceKind.TrafficStream Then
                    If source.SourceTrafficStream.Value = displayId Then
                        result.Add(trafficStreamInfo)
                    End If
                End If
            Next
        Next
        Dim odLocations = ReportPartialHelpers.GetODMatrixLocations(dijkstraNetwork.Network)
        For Each odLocation In odLocations
            For Each odExit In odLocation.Exits.ValueCsv
                If (odExit = displayId) Then
                    result.Add(odLocation)
                End If
            Next
        Next

        Return result
    End Function

    ''' <summary>
    ''' Downstreams of a crossing entry are entry links that take it as a Link source, and OD
    ''' locations listing its UniqueID in Exits.
    ''' </summary>
    Private Shared Function GetPedestrianEntryDownstreams(entry As EntryLink, dijkstraNetwork As RoutingGraph) As List(Of IModelObject)
        Dim result As New List(Of IModelObject)

        Dim displayId = entry.UniqueID.Value
        ' Only crossing sides are searched, so an ordinary Link or TrafficStream taking this entry
        ' link as its source gets no edge from it.
        Dim pedestrianCrossingInfos = dijkstraNetwork.Network.PedestrianCrossings.PedestrianCrossings
        For Each pedestrianCrossing In pedestrianCrossingInfos
            For Each side In pedestrianCrossing.Sides
                For Each source In side.EntryLink.Sources.Sources
                    If source.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link Then
                        If source.SourceLink.Value = displayId Then
                            result.Add(side.EntryLink)
                        End If
                    End If
                Next
            Next
        Next

        Dim odLocationInfos = ReportPartialHelpers.GetODMatrixLocations(dijkstraNetwork.Network)
        For Each lcation As ODMatrixLocationsLocation In odLocationInfos
            For Each entryInside In lcation.Exits.ValueCsv
                If (entryInside = displayId) Then
                    result.Add(lcation)
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Mirrors GetPedestrianEntryDownstreams for exit links. Downstreams are exit links of any
    ''' crossing side whose Link source equals this exit's UniqueID, plus OD locations listing that
    ''' ID in Exits.
    ''' </summary>
    Private Shared Function GetPedestrianExitDownstreams(pedestrianExit As ExitLink, dijkstraNetwork As RoutingGraph) As List(Of IModelObject)
        Dim result As New List(Of IModelObject)

        Dim displayId = pedestrianExit.UniqueID.Value
        Dim pedestrianCrossingInfos = dijkstraNetwork.Network.PedestrianCrossings.PedestrianCrossings
        For Each pedestrianCrossingInfo In pedestrianCrossingInfos
            For Each side In pedestrianCrossingInfo.Sides
                For Each soure In side.ExitLink.Sources.Sources
                    If soure.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link Then
                        If soure.SourceLink.Value = displayId Then
                            result.Add(side.ExitLink)
                        End If
                    End If
                Next
            Next
        Next

        Dim odLocationInfoList = ReportPartialHelpers.GetODMatrixLocations(dijkstraNetwork.Network)
        For Each odInfo As ODMatrixLocationsLocation In odLocationInfoList
            For Each entryInside In odInfo.Exits.ValueCsv
                If (entryInside = displayId) Then
                    result.Add(odInfo)
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Edges out of an OD location go to the elements named in its Entries CSV. For example,
    ''' Entries "L1,L2" links the location to links L1 and L2 and to any stream or crossing entry
    ''' with those IDs.
    ''' </summary>
    Private Shared Function GetDownstreamsToODs(odLocation As ODMatrixLocationsLocation, dijkstraNetwork As RoutingGraph) As List(Of IModelObject)
        Dim result As New List(Of IModelObject)
        Dim links = dijkstraNetwork.Network.Links.Links
        For Each linkInfo In links
            Dim linkDisplayId = linkInfo.UniqueID.Value
            For Each entryDisplayId In odLocation.Entries.ValueCsv
                If entryDisplayId = linkDisplayId Then
                    result.Add(linkInfo)
                End If
            Next
        Next

        Dim trafficStreams = ReportPartialHelpers.GetTrafficStreams(dijkstraNetwork.Network)
        For Each streamInfo In trafficStreams
            ' Streams are matched on DisplayID.ToString here, not on the BuildTrafficStreamId form
            ' used when matching their sources and OD Exits.
            Dim trafficStreamDisplayId = streamInfo.DisplayID.ToString
            For Each entryDisplayId In odLocation.Entries.ValueCsv
                If entryDisplayId = trafficStreamDisplayId Then
                    result.Add(streamInfo)
                End If
            Next
        Next

        Dim pedestrianCrossingInfos = ReportPartialHelpers.GetPedestrianCrossings(dijkstraNetwork.Network)
        For Each pedestrianCrossingInfo As PedestrianCrossing In pedestrianCrossingInfos
            For Each side In pedestrianCrossingInfo.Sides
                For Each entryDisplayId In odLocation.Entries.ValueCsv
                    ' Only the EntryLink of each side can start a route from a location. Exit
                    ' links of crossings are never entries.
                    If entryDisplayId = side.EntryLink.UniqueID.Value Then
                        result.Add(side.EntryLink)
                    End If
                Next
            Next
        Next

        Return result
    End Function
    ''' <summary>
    ''' Adds a route for each pair of locations of each OD matrix that the network joins: the
    ''' shortest way (by length) from the origin's entries to the destination's exits.
    ''' </summary>
    Public Shared Sub ChooseBestRoutesForEachCombination(dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt)
        Dim transytNetwork As Network = dataFileTransyt.TransytData.Network
        Dim routesAdded As Integer = 0

        ' The graph is rebuilt for each matrix, and only that matrix's locations become nodes, so
        ' routes never pass through another matrix's locations.
        For Each odMatrix In transytNetwork.ODMatrices.ODMatrixs
            Dim locations As New List(Of ODMatrixLocationsLocation)(odMatrix.Locations.Locations)
            Dim nodes As IDictionary(Of IModelObject, IGraphNode) = BuildRouteNodeMap(transytNetwork, locations)

            For Each origin In locations
                ' Both directions are tried. A matrix with 3 locations gives 3 × 2 = 6 ordered
                ' pairs.
                For Each destination In locations
                    If origin Is destination Then Continue For
                    ' Every location was added to the map by CreateDijkstraElementsOD, so both
                    ' lookups find a node.
                    Dim path As List(Of IGraphNode) = DijkstraSolver.FindShortestPath(nodes(origin), nodes(destination))
                    ' A Nothing result means no path joins the two locations, and the pair is
                    ' skipped.
                    If path Is Nothing Then Continue For

                    ' The locations at either end are not part of the route.
                    Dim itemIds As New List(Of String)
                    For Each node In path
                        ' IisConnectableObject is tested first, so an object that is both
                        ' connectable and uniquely identified is recorded by its ID, not its
                        ' UniqueID.
                        If TypeOf node.XNode Is Framework.DataModel.IisConnectableObject Then
                            itemIds.Add(DirectCast(node.XNode, Framework.DataModel.IisConnectableObject).ID)
                        ElseIf TypeOf node.XNode Is IUniquelyIdentified AndAlso Not TypeOf node.XNode Is ODMatrixLocationsLocation Then
                            itemIds.Add(DirectCast(node.XNode, IUniquelyIdentified).UniqueID.Value)
                        End If
                    Next
                    ' A path that holds only the two locations produces no items and therefore no
                    ' route.
                    If itemIds.Count = 0 Then Continue For

                    ' The route name is the localised "{0} to {1}" pattern filled with the origin
                    ' and destination UniqueIDs.
                    Global.App.RouteCreation.RouteCreator.AddRoute(dataFileTransyt, "", itemIds, Nothing, String.Format(Localisation.Translator.Translate("{0} to {1}"), origin.UniqueID.Value, destination.UniqueID.Value), Nothing)
                    routesAdded += 1
                Next
            Next
        Next
        ' The refresh is raised once, after all matrices, not once per added route.
        dataFileTransyt.RaiseRefresh(True, Nothing)

        ' The count covers every matrix, including pairs that reused an origin or destination.
        MsgBox(String.Format(Localisation.Translator.Translate("{0} routes have been added to the file."), routesAdded), MsgBoxStyle.Information)
    End Sub
#End Region ' Methods


End Class
End Namespace
