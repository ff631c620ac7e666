' Builds an allocation network for one assignment period from a TRANSYT document: path items for
' links and traffic streams (optionally also pedestrian-crossing side entry/exit items), OD
' matrices with their paths and locations, and the links between them. Construction follows a
' fixed order. Path items are created first, and each upstream connection's source id is recorded
' in a shared dictionary, then resolved to real items once all items exist. OD matrices are built
' next around shared location-to-item-id caches, which then set item and path origins and
' destinations. Last, path items that no OD path uses are detached.
Imports System.Collections.Generic
Imports FlowAccessors
Imports FlowAllocation.Paths
Imports FlowBuilders
Imports FlowParameters
Imports TransytResults

Namespace TransytFlowAllocation.AllocationNetwork.Factories

    Partial Public Class NetworkFactory


        ''' <summary>
        ''' Builds the network without side entry/exit items, using flow calculators that are given
        ''' the assignment period as well as the document's random-parameter and vehicle-in-service
        ''' options.
        ''' </summary>
        Public Shared Function BuildAllocation(doc As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, AssignmentPeriodId As Integer) As OdMatrixSet

            ' Fails before anything is read, since every later step dereferences doc.Network.
            If doc Is Nothing Then Throw New ArgumentNullException("doc")

            'Create link and traffic stream factories.
            Dim link_factory As IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.Link) = New LinkModelAccessor(doc.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfRandomParameter.Value,
                                                                                                                    doc.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfVehicleInService.Value,
                                                                                                                    AssignmentPeriodId)
            ' Both calculators are built from the same two traffic options and the same period, so
            ' link and stream items are sized on one basis.
            Dim traffic_stream_factory As IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.TrafficStream) = New StreamModelAccessor(doc.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfRandomParameter.Value,
                                                                                                                                       doc.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfVehicleInService.Value,
                                                                                                                                       AssignmentPeriodId)

            ' Create dictionaries mapping od matrix locations to collections of entry and exit path item ids.
            Dim cache_location_entry_ids As New Dictionary(Of Location, List(Of String))
            ' Both caches start empty and are handed to CreateODMatrices; LinkPathItemsToLocations
            ' later reads whatever location-to-id entries they then hold.
            Dim cache_location_exit_ids As New Dictionary(Of Location, List(Of String))

            ' Create path items.
            Dim pathitems = NetworkFactory.CreatePathItems(doc,
                                                   AssignmentPeriodId,
                                                   False,
                                                   link_factory,
                                                   traffic_stream_factory)

            ' Create OD Matrices.
            Dim odmatrices = NetworkFactory.CreateODMatrices(doc.Network.ODMatrices.ODMatrixs,
                                                             AssignmentPeriodId,
                                                             cache_location_entry_ids,
                                                             cache_location_exit_ids,
                                                             pathitems)

            ' Must run after both path items and matrices exist, because it matches item ids
            ' against the caches and then uses the populated EntryItems/ExitItems to set path
            ' ends.
            NetworkFactory.LinkPathItemsToLocations(pathitems, odmatrices, cache_location_entry_ids, cache_location_exit_ids)

            ' Runs last so that path membership is final when deciding which items are unused.
            NetworkFactory.CleanNetwork(odmatrices, pathitems, AssignmentPeriodId)

            ' The returned set holds every created path item, including any that CleanNetwork
            ' detached.
            Return New OdMatrixSet(pathitems, odmatrices)

        End Function

        ''' <summary>
        ''' Creates path items.
        ''' </summary>
        Private Shared Function CreatePathItems(doc As TRANSYTDataModel.TRANSYTData.TRANSYTDATA,
                                                AssignmentPeriodId As Integer,
                                                include_entries_exits As Boolean,
                                                link_factory As IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.Link),
                                                traffic_stream_factory As IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.TrafficStream)) As List(Of ODMatrixPathItem)


            ' Collects link items first, then traffic stream items, then side items if requested;
            ' the later id lookup depends on all of them being in this one list.
            Dim out As New List(Of ODMatrixPathItem)

            ' Keyed by each node's UniqueID; ToDictionary throws if two traffic nodes share an id.
            Dim nodes = doc.Network.TrafficNodes.TrafficNodes.ToDictionary(Function(p) p.UniqueID.Value, Function(pp) pp)


            ' Shared by all three creators: maps each upstream connection object to the id string
            ' of its source item, so sources can be resolved after every item exists, whatever
            ' their order.
            Dim source_item_composite_id_cache As New Dictionary(Of PathConnection, String)

            Dim random_parameter = doc.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfRandomParameter.Value
            Dim tos = doc.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfVehicleInService.Value

            out.AddRange(CreateLinkPathItems(doc,
                                        AssignmentPeriodId,
                                        doc.Network.Links.Links,
                                        nodes,
                                        source_item_composite_id_cache,
                                        random_parameter, tos,
                                        link_factory))

            out.AddRange(CreateTrafficStreamPathItems(doc,
                                            AssignmentPeriodId,
                                            TRANSYTDataModel.ReportPartialHelpers.GetTrafficStreams(doc.Network),
                                            nodes,
                                            source_item_composite_id_cache,
                                            random_parameter, tos,
                                            traffic_stream_factory))


            ' Side entry and exit items, and their upstream connections, are added only when
            ' requested; BuildAllocation passes False and BuildAllocationWithSides passes True.
            If include_entries_exits Then

                out.AddRange(CreateSidePathItems(doc,
                                                 AssignmentPeriodId,
                                                 TRANSYTDataModel.ReportPartialHelpers.GetPedestrianCrossingSides(doc.Network),
                                                 nodes,
                                                 source_item_composite_id_cache))

            End If

            ' ToDictionary throws if any two items, links, streams or sides alike, share an Id.
            Dim lookup_path_items = out.ToDictionary(Function(p) p.Id, Function(pp) pp)

            ' Second pass: resolution waits until all items are created, so a source that appears
            ' later in the list is still found.
            For Each pathitem In out

                For Each Ups In pathitem.Upstreams

                    ' Every connection in Upstreams was added to the cache in the same step that
                    ' added it to Upstreams, so this indexer finds an entry for each one.
                    Dim id = source_item_composite_id_cache(Ups)

                    ' A source id with no matching item yields Nothing, leaving that connection
                    ' with a Downstream but no Upstream.
                    Dim ups_path_item = If(lookup_path_items.ContainsKey(id), lookup_path_items(id), Nothing)

                    If ups_path_item IsNot Nothing Then
                        ' Sets both directions, so the source item also lists this connection
                        ' among its Downstreams.
                        Ups.Upstream = ups_path_item
                        ups_path_item.Downstreams.Add(Ups)
                    End If

                Next

            Next

            Return out

        End Function

        ''' <summary>
        ''' Creates od matrix paths.
        ''' </summary>
        Protected Shared Function CreatePaths(odmatrix As TRANSYTDataModel.TRANSYTData.ODMatrix,
                                              pathItemIdCache As Dictionary(Of AllocationPath, List(Of String)),
                                              AssignmentPeriodId As Integer) As List(Of IPathAllocation)

            ' Both arguments are required; the cache is filled in place, not returned.
            If odmatrix Is Nothing Then Throw New ArgumentNullException("odmatrix")
            If pathItemIdCache Is Nothing Then Throw New ArgumentNullException("pathItemIdCache")

            Dim out As New List(Of IPathAllocation)

            For Each Pathx In odmatrix.Paths.Paths

                ' Each data path is wrapped for the given period; the wrapper object itself
                ' becomes the cache key.
                Dim converted = New AllocationPath(Pathx, AssignmentPeriodId)

                pathItemIdCache.Add(converted, New List(Of String))
                ' The path's item ids are stored as strings, in the order ValueCsv yields them,
                ' for resolution to item objects later.
                pathItemIdCache(converted).AddRange(Pathx.PathItems.ValueCsv)
                out.Add(converted)

            Next

            Return out

        End Function

        ''' <summary>
        ''' Turns each link into a path item through LinkInfoBuilder and the link calculator, and
        ''' gives it one upstream connection per non-uniform source.
        ''' </summary>
        Protected Shared Function CreateLinkPathItems(doc As TRANSYTDataModel.TRANSYTData.TRANSYTDATA,
                                                      AssignmentPeriodId As Integer,
                                                      links As IEnumerable(Of TRANSYTDataModel.TRANSYTData.Link),
                                                      trafficNodes As Dictionary(Of String, TRANSYTDataModel.TRANSYTData.TrafficNode),
                                                      cache_source_item_composite_id As Dictionary(Of PathConnection, String),
                                                      random_parameter As RandomModeSetting.RandomMode,
                                                      tos As VehicleInServiceSetting.VehicleInServiceType,
                                                      link_factory As IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.Link)) As IEnumerable(Of ODMatrixPathItem)

            Dim out As New List(Of ODMatrixPathItem)

            ' Loop through links and convert. Cache the id's of the sources as string
            ' in cache_source_item_composite_id. These will be resolved to path items at a later date.
            For Each Linkx In links

                Dim LinkPathItem = LinkInfoBuilder.CreateLinkDescriptor(Linkx, trafficNodes, link_factory)

                out.Add(LinkPathItem)

                For Each source In Linkx.Sources.Sources

                    Dim item = New LinkSourceLink(source)

                    Dim sourcekey As String = Nothing

                    ' The source kind decides which field holds the source item's id.
                    Select Case source.SourceType.Value
                        Case SourceTypeProperty.SourceTypeKind.Link
                            sourcekey = source.SourceLink.Value
                        Case SourceTypeProperty.SourceTypeKind.TrafficStream
                            sourcekey = source.SourceTrafficStream.Value
                        Case SourceTypeProperty.SourceTypeKind.Uniform
                            ' Uniform sources have no upstream item. The connection created above
                            ' is dropped before it reaches the cache or Upstreams, so the two
                            ' always stay in step.
                            Continue For
                        Case Else
                            ' Any other source kind aborts the whole build.
                            Throw New NotImplementedException("Unrecognised value of MetaEnumSourceType.")
                    End Select

                    ' Dictionary.Add would throw on a repeated key, but each connection here is a
                    ' new object.
                    cache_source_item_composite_id.Add(item, sourcekey)

                    ' Only the downstream side is wired now; the upstream side is set in
                    ' CreatePathItems once the source id can be resolved.
                    item.Downstream = LinkPathItem
                    LinkPathItem.Upstreams.Add(item)

                Next

            Next

            Return out

        End Function

        ''' <summary>
        ''' Same pattern as CreateLinkPathItems, for traffic streams built through
        ''' TrafficStreamFlowBuilder and the stream calculator.
        ''' </summary>
        Protected Shared Function CreateTrafficStreamPathItems(doc As TRANSYTDataModel.TRANSYTData.TRANSYTDATA,
                                                               AssignmentPeriodId As Integer,
                                                               traffic_streams As IEnumerable(Of TRANSYTDataModel.TRANSYTData.TrafficStream),
                                                               trafficNodes As Dictionary(Of String, TRANSYTDataModel.TRANSYTData.TrafficNode),
                                                               cache_source_item_composite_id As Dictionary(Of PathConnection, String),
                                                               random_parameter As RandomModeSetting.RandomMode,
                                                               tos As VehicleInServiceSetting.VehicleInServiceType,
                                                               traffic_stream_factory As IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.TrafficStream)) As IEnumerable(Of ODMatrixPathItem)

            Dim out As New List(Of ODMatrixPathItem)

            ' Loop through traffic streams and convert. Cache the id's of the sources as string
            ' in cache_source_item_composite_id. These will be resolved to path items at a later date.
            For Each Street In traffic_streams

                Dim StreamPathIemItem = TrafficStreamFlowBuilder.CreateTrafficStreamFlow(Street, trafficNodes, traffic_stream_factory)

                out.Add(StreamPathIemItem)

                For Each source In Street.Sources.Sources

                    Dim item = New TrafficStreamSourceLink(source)

                    Dim sourcekey As String = Nothing

                    ' Unlike links, there is no uniform case here: only traffic stream and link
                    ' sources are accepted, and any other kind throws.
                    Select Case source.SourceType.Value

                        Case SourceTypeNode.SourceKind.TrafficStream
                            sourcekey = source.SourceTrafficStream.Value

                        Case SourceTypeNode.SourceKind.Link
                            sourcekey = source.SourceLink.Value

                        Case Else
                            Throw New NotImplementedException("Unrecognised value of MetaEnumSourceType.")
                    End Select

                    ' Records the connection and its source id in the cache shared with the link
                    ' creator; CreatePathItems resolves them together.
                    cache_source_item_composite_id.Add(item, sourcekey)

                    ' Wires the downstream end now; CreatePathItems sets the upstream end during
                    ' resolution.
                    item.Downstream = StreamPathIemItem
                    StreamPathIemItem.Upstreams.Add(item)

                Next

            Next

            Return out

        End Function

        ''' <summary>
        ''' Creates od matrices.
        ''' </summary>
        ''' <param name="cache_location_entry_ids">Dictionary mapping od matrix location entry id to a collection of od matrix path item ids.</param>
        ''' <param name="cache_location_exit_ids">Dictionary mapping od matrix location exit id to a collection of od matrix path item ids.</param>
        Protected Shared Function CreateODMatrices(odmatrices As IEnumerable(Of TRANSYTDataModel.TRANSYTData.ODMatrix),
                                                   AssignmentPeriodId As Integer,
                                                   cache_location_entry_ids As Dictionary(Of Location, List(Of String)),
                                                   cache_location_exit_ids As Dictionary(Of Location, List(Of String)),
                                                   pathItems As List(Of ODMatrixPathItem)) As List(Of ODMatrix)

            ' All four arguments are required; the two caches are filled in place as a side
            ' effect.
            If odmatrices Is Nothing Then Throw New ArgumentNullException("odmatrices")
            If cache_location_entry_ids Is Nothing Then Throw New ArgumentNullException("cache_location_entry_ids")
            If cache_location_exit_ids Is Nothing Then Throw New ArgumentNullException("cache_location_exit_ids")
            If pathItems Is Nothing Then Throw New ArgumentNullException("pathItems")

            Dim out = New List(Of ODMatrix)

            ' One matrix per data matrix, in input order. The same caches and item list are shared
            ' by all matrices, so their location entries accumulate across matrices.
            For Each odmatrix In odmatrices

                Dim matrix = NetworkFactory.CreateODMatrix(odmatrix,
                                          AssignmentPeriodId,
                                          cache_location_entry_ids,
                                          cache_location_exit_ids,
                                          pathItems)

                out.Add(matrix)

            Next

            Return out

        End Function

        ''' <summary>
        ''' Sets the origin and destination locations of path items and od matrix paths.
        ''' </summary>
        ''' <param name="pathItems">List of od matrix pathitem's. The Origin and Destination properties of pathitem's in this list will be set to /
        ''' correspond with OD Matrix location entry/exit collection's.</param>
        Protected Shared Sub LinkPathItemsToLocations(pathItems As List(Of ODMatrixPathItem),
                                                      odmatrices As List(Of ODMatrix),
                                                      cache_location_entry_ids As Dictionary(Of Location, List(Of String)),
                                                      cache_location_exit_ids As Dictionary(Of Location, List(Of String)))

            Dim cache = pathItems.ToDictionary(Function(p) p.Id, Function(pp) pp)

            ' Each item is checked against every location's id list in both caches, so the cost
            ' grows with items times locations times ids per location.
            For Each item In pathItems

                For Each rf In cache_location_entry_ids

                    ' An id listed under several locations is added to every matching location's
                    ' EntryItems, but Origin keeps only the last match in the dictionary's
                    ' enumeration order.
                    If rf.Value.Contains(item.Id) Then
                        item.Origin = rf.Key
                        rf.Key.EntryItems.Add(item)
                    End If

                Next

                For Each rf In cache_location_exit_ids

                    ' Same for exits: every matching location gains the item, and Destination ends
                    ' as the last match.
                    If rf.Value.Contains(item.Id) Then
                        item.Destination = rf.Key
                        rf.Key.ExitItems.Add(item)
                    End If

                Next

            Next

            ' Path ends are resolved only after the item loop above has filled EntryItems and
            ' ExitItems, which the two lookups below search.
            For Each matrix In odmatrices

                For Each Pathx As AllocationPath In matrix.Paths

                    ' A path's origin comes from its first item and its destination from its last.
                    ' For items [L1, L2, L3], the origin is the location whose EntryItems holds L1
                    ' and the destination is the one whose ExitItems holds L3.
                    Pathx.Origin = GetOriginLocation(Pathx, matrix)
                    Pathx.Destination = GetDestinationLocation(Pathx, matrix)

                Next

            Next

        End Sub

        ''' <summary>
        ''' Returns the location object that corresponds to the location of origin of the od matrix path.
        ''' </summary>
        Private Shared Function GetOriginLocation(path As AllocationPath, odmatrix As ODMatrix) As Location

            ' An empty path has no origin and yields Nothing.
            If path.PathItems.Count > 0 Then

                Dim items0 = path.PathItems.First

                ' Only the locations of the path's own matrix are searched, and the first location
                ' whose EntryItems contains the first item wins.
                For Each loc As Location In odmatrix.Locations
                    If loc.EntryItems.Contains(items0) Then
                        Return loc
                    End If
                Next

            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Returns the location object that corresponds to the location of destination of the od matrix path.
        ''' </summary>
        Private Shared Function GetDestinationLocation(path As AllocationPath, odmatrix As ODMatrix) As Location

            ' An empty path has no destination and yields Nothing.
            If path.PathItems.Count > 0 Then

                Dim itemsl = path.PathItems.Last

                ' Only this matrix's locations are searched, and the first location whose
                ' ExitItems contains the last item wins.
                For Each loc As Location In odmatrix.Locations
                    If loc.ExitItems.Contains(itemsl) Then
                        Return loc
                    End If
                Next

            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' For each pedestrian crossing side, builds one entry item and one exit item through
        ''' LinkFlowBuilder and wires their link sources as upstream connections in the shared
        ''' cache.
        ''' </summary>
        Protected Shared Function CreateSidePathItems(doc As TRANSYTDataModel.TRANSYTData.TRANSYTDATA,
                                                      AssignmentPeriodId As Integer,
                                                      sides As IEnumerable(Of TRANSYTDataModel.TRANSYTData.Side),
                                                      trafficNodes As Dictionary(Of String, TRANSYTDataModel.TRANSYTData.TrafficNode),
                                                      source_item_composite_key As Dictionary(Of PathConnection, String)) As IEnumerable(Of ODMatrixPathItem)

            Dim out As New List(Of ODMatrixPathItem)

            ' These calculators are built without the traffic options or the period, unlike the
            ' link and stream calculators.
            Dim entry_factory As IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.EntryLink) = New EntryLinkParameters()
            Dim exit_factory As IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.ExitLink) = New ExitLinkParameters()

            For Each Sidex In sides

                Dim entry_item = LinkFlowBuilder.CreateEntryLinkFlow(Sidex.EntryLink, trafficNodes, entry_factory)
                Dim exit_item = LinkFlowBuilder.CreateExitLinkFlow(Sidex.ExitLink, trafficNodes, exit_factory)


                out.Add(entry_item)
                out.Add(exit_item)

                ' Entry link sources must be links; any other kind throws and aborts the build.
                For Each source In Sidex.EntryLink.Sources.Sources

                    Dim item = New EntryLinkSourceLink(source)

                    Dim sourcekey As String = Nothing

                    Select Case source.SourceType.Value

                        Case SourceTypeProperty.SourceTypeKind.Link
                            sourcekey = source.SourceLink.Value

                        Case Else
                            Throw New NotImplementedException("Unrecognised value of MetaEnumSourceType.")
                    End Select

                    ' Goes into the same cache as link and stream connections, so entry items
                    ' resolve against links in CreatePathItems.
                    source_item_composite_key.Add(item, sourcekey)

                    item.Downstream = entry_item
                    entry_item.Upstreams.Add(item)

                Next

                ' Exit link sources follow the same rule: links only, otherwise an exception.
                For Each source In Sidex.ExitLink.Sources.Sources

                    Dim item = New ExitLinkSourceLink(source)

                    Dim sourcekey As String = Nothing

                    Select Case source.SourceType.Value

                        Case SourceTypeProperty.SourceTypeKind.Link
                            sourcekey = source.SourceLink.Value

                        Case Else
                            Throw New NotImplementedException("Unrecognised value of MetaEnumSourceType.")
                    End Select

                    ' Recorded in the shared cache for resolution alongside the other connection
                    ' kinds.
                    source_item_composite_key.Add(item, sourcekey)

                    item.Downstream = exit_item
                    exit_item.Upstreams.Add(item)

                Next

            Next

            Return out

        End Function

        ''' <summary>
        ''' Same sequence as BuildAllocation, but side entry/exit items are included and the link
        ''' and stream calculators come from different classes.
        ''' </summary>
        Public Shared Function BuildAllocationWithSides(doc As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, AssignmentPeriodId As Integer) As OdMatrixSet

            If doc Is Nothing Then Throw New ArgumentNullException("doc")

            Dim random_parameter = doc.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfRandomParameter.Value
            Dim tos = doc.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfVehicleInService.Value

            'Create link and traffic stream factories.
            Dim link_factory As IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.Link) = New LinkModelParameters(doc.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfRandomParameter.Value,
                                                                                                                      doc.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfVehicleInService.Value)
            ' Neither calculator receives AssignmentPeriodId here; the period still reaches path
            ' and matrix creation.
            Dim traffic_stream_factory As IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.TrafficStream) = New TrafficStreamParameters(doc.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfRandomParameter.Value,
                                                                                                                                           doc.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfVehicleInService.Value)

            Dim nodes = doc.Network.TrafficNodes.TrafficNodes.ToDictionary(Function(p) p.UniqueID.Value,
                                                                           Function(pp) pp)

            ' Create path items, including side entry and exit items.
            Dim pathitems = NetworkFactory.CreatePathItems(doc,
                                                   AssignmentPeriodId,
                                                   True,
                                                   link_factory,
                                                   traffic_stream_factory)

            ' Created after the path items here; the order makes no difference, since
            ' CreatePathItems does not touch these caches.
            Dim cache_location_entry_ids As New Dictionary(Of Location, List(Of String))
            Dim cache_location_exit_ids As New Dictionary(Of Location, List(Of String))

            ' Create OD Matrices.
            Dim odmatrices = NetworkFactory.CreateODMatrices(doc.Network.ODMatrices.ODMatrixs,
                                                             AssignmentPeriodId,
                                                             cache_location_entry_ids,
                                                             cache_location_exit_ids,
                                                             pathitems)

            ' As in BuildAllocation, this needs both the items and the matrices in place.
            NetworkFactory.LinkPathItemsToLocations(pathitems, odmatrices, cache_location_entry_ids, cache_location_exit_ids)

            ' Detaches side items and other items that no OD path uses, after locations have been
            ' assigned.
            NetworkFactory.CleanNetwork(odmatrices, pathitems, AssignmentPeriodId)

            Return New OdMatrixSet(pathitems, odmatrices)

        End Function

        ''' <summary>
        ''' Cleans up orphaned path items.
        ''' </summary>
        Private Shared Sub CleanNetwork(odmatrices As List(Of ODMatrix), pathitems As List(Of ODMatrixPathItem), AssignmentPeriodId As Integer)

            ' Collects every item that no path of any matrix contains.
            Dim list As New List(Of ODMatrixPathItem)
            Dim include As Boolean = True

            ' include ends True as soon as some path contains the item, and both inner loops then
            ' stop early.
            For Each pathitm In pathitems
                For Each o In odmatrices
                    For Each p In o.Paths
                        include = p.PathItems.Contains(pathitm)
                        If include Then Exit For
                    Next
                    If include Then Exit For
                Next
                If Not include Then list.Add(pathitm)
            Next

            For Each pathitem In list

                ' Unused link items are kept as they are: they are neither cleared nor
                ' disconnected.
                If TypeOf pathitem Is LinkPathItem Then

                    Continue For

                End If

                ' Detached items stay in the pathitems list; only Clear and disconnecting each
                ' upstream connection are applied to them.
                pathitem.Clear()

                For Each upss In pathitem.Upstreams

                    upss.Disconnect()

                Next

            Next

        End Sub

    End Class

End Namespace
