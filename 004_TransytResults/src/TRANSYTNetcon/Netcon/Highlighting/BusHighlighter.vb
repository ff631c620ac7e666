' Collects the diagram elements of a network view that are not tied to bus traffic. GetItems first
' walks the links and arms, gathering each element connected to a bus link or a bus-permitted
' stream into a lookup list. It then walks each element family of the view and returns those
' absent from that list. Pedestrian crossings and priority junctions are returned with no check.
Imports App.NetconUpdates
Imports App.Views
Imports DiagramRendering
Imports TRANSYTDataModel.TRANSYTData

Namespace TRANSYTNetcon.Netcon.Highlighting
    Public Class BusHighlighter
        Implements IItemProvider

        ''' <summary>
        ''' There are two phases. The first fills roads with bus-related elements and adds non-bus
        ''' links directly to res. The second filters the other families against roads, so roads
        ''' must be complete before any Contains check runs.
        ''' </summary>
        Public Function GetItems(solution As NetworkViewModel) As ICollection(Of DiagramElement) Implements IItemProvider.GetItems
            Dim res = New List(Of DiagramElement)
            ' This is a membership list only. Duplicates may be added (arms, streams, locations)
            ' and do no harm, because it is only queried with Contains, a linear scan.
            Dim roads = New List(Of DiagramElement)

            For Each link In solution.Links
                For Each viewObjectConnectedLink In link.UpstreamLinks
                    ' Decided by the traffic type of the connected link, not of the current link,
                    ' so a bus link's upstream connections to non-bus links still land in res.
                    If viewObjectConnectedLink.ConnectedLink.TrafficType <> MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses Then res.Add(viewObjectConnectedLink)
                Next
                ' Non-bus links go straight to res. A bus link instead marks its end node, its
                ' controller stream and any OD locations it feeds or drains.
                If Not link.link.xDataNodeItemLink.IsBusLink Then
                    res.Add(link)
                Else
                    If link.EndTrafficNode IsNot Nothing AndAlso Not roads.Contains(link.EndTrafficNode) Then roads.Add(link.EndTrafficNode)
                    If Not roads.Contains(link.ControllerStream) Then roads.Add(link.ControllerStream)
                    ' Flattens every location of every OD matrix and keeps those with an entry
                    ' connection whose Link is this link by reference. A location with two such
                    ' entries is selected twice.
                    Dim entryLocations = From c In (From local_matrix In solution.OdMatrices, location In local_matrix.locations)
                                         From entries In c.location.Value.Location.EntryConnections
                                         Where entries.Value.Link Is link.link
                                         Select c.location.Value
                    Dim exitLocations = From c In (From local_matrix In solution.OdMatrices, location In local_matrix.locations)
                                        From exits In c.location.Value.Location.ExitConnections
                                        Where exits.Value.Link Is link.link
                                        Select c.location.Value
                    roads.AddRange(entryLocations.ToList())
                    roads.AddRange(exitLocations.ToList())
                End If
            Next
            For Each arm In solution.Arms
                For Each stream In arm.TrafficStreams
                    ' A bus-permitted stream marks itself, its arm, its bus-permitted upstreams,
                    ' the arm's node, its signal controller and the OD locations connected through
                    ' it. Streams without bus permission mark nothing, so their arm stays out of
                    ' res only if another stream on it allows buses.
                    If stream.Trafficstream.BusPermitted Then
                        roads.Add(stream)
                        roads.Add(arm)
                        For Each upstream In stream.Upstreams.Values
                            If upstream.UpstreamTrafficStream.Trafficstream.BusPermitted Then roads.Add(upstream)
                        Next
                        If arm.TrafficNode IsNot Nothing AndAlso Not roads.Contains(arm.TrafficNode) Then roads.Add(arm.TrafficNode)
                        If Not roads.Contains(stream.SignalController) Then roads.Add(stream.SignalController)
                        Dim entryLocations = From c In (From local_matrix In solution.OdMatrices, location In local_matrix.locations)
                                             From entries In c.location.Value.Location.EntryConnections
                                             Where entries.Value.TrafficStream Is stream.Trafficstream
                                             Select c.location.Value
                        Dim exitLocations = From c In (From local_matrix In solution.OdMatrices, location In local_matrix.locations)
                                            From exits In c.location.Value.Location.ExitConnections
                                            Where exits.Value.TrafficStream Is stream.Trafficstream
                                            Select c.location.Value
                        roads.AddRange(entryLocations.ToList())
                        roads.AddRange(exitLocations.ToList())
                    End If
                Next
            Next

            ' An arm, stream or upstream is returned only if the first phase did not mark it.
            For Each arm In solution.Arms
                If Not roads.Contains(arm) Then res.Add(arm)
                For Each stream In arm.TrafficStreams
                    If Not roads.Contains(stream) Then res.Add(stream)
                    For Each upstream In stream.Upstreams.Values
                        If Not roads.Contains(upstream) Then res.Add(upstream)
                    Next
                Next
            Next

            For Each pedestrianCrossing In solution.Pedestrians.PedestrianCrossings
                res.Add(pedestrianCrossing)
            Next

            For Each connector In solution.Pedestrians.PedestrianConnectors
                If Not roads.Contains(connector) Then res.Add(connector)
            Next

            For Each trafficNode In solution.TrafficNodes
                If Not roads.Contains(trafficNode) Then res.Add(trafficNode)
            Next

            ' An unmarked controller stream is returned together with its timing wheel; a marked
            ' one drops both.
            For Each controllerStream In solution.ControllerStreams
                If Not roads.Contains(controllerStream) Then
                    res.Add(controllerStream)
                    res.Add(controllerStream.TimingWheel)
                End If
            Next

            ' Example: a matrix with three locations, one marked through a bus connection, returns
            ' the other two locations but not the matrix itself. With none marked, all three
            ' locations and the matrix are returned.
            For Each matrix In solution.OdMatrices
                Dim noConnections = True
                For Each location In matrix.locations
                    If Not roads.Contains(location.Value) Then
                        res.Add(location.Value)
                    Else
                        noConnections = False
                    End If
                Next

                If noConnections Then res.Add(matrix)
            Next

            ' Priority crossroads, roundabouts and T-junctions are returned without any bus check.
            For Each priorityCrossroad In solution.PriorityCrossroads
                res.Add(priorityCrossroad)
            Next
            For Each priorityRoundabout In solution.PriorityRoundabouts
                res.Add(priorityRoundabout)
            Next
            For Each priorityTJunction In solution.PriorityTJunctions
                res.Add(priorityTJunction)
            Next

            Return res
        End Function
    End Class
End Namespace
