' Turns a wide-area assignment matrix from the TRANSYT data into a RouteAssignment for one time
' segment, using two lookups given at construction: path items by ID and local OD matrices by ID.
' BuildRouteAssignment first makes a WideAreaLocation for each matrix location and ties it to a
' local location through localLocationFromId. It then reads the matrix's flows for the time
' segment into an OdFlowSet, and turns each path whose two ends are known into an AssignedPath.
' For each such path, pathItemsFromPath resolves its items and rewrites its four allocation types
' before the permitted vehicle types are read from them, and linkFlowsFromPath finds the local OD
' flows its items cross.
Imports FlowAllocation.Paths
Imports TransytFlowAllocation.AllocationNetwork
Imports TRANSYTDataModel

Namespace App.WideAreaAllocation
    Friend Class PathResolver
        ''' <summary>
        ''' Path item CSV lists are resolved against this by ID.
        ''' </summary>
        Private pathItemsById As Dictionary(Of String, ODMatrixPathItem)
        ''' <summary>
        ''' localLocationFromId searches it for a location's local matrix. linkFlowsFromPath scans
        ''' its values in enumeration order, and there the first matrix holding a flow for a pair
        ''' wins.
        ''' </summary>
        Private odMatricesById As Dictionary(Of String, TransytFlowAllocation.AllocationNetwork.ODMatrix)

        ''' <summary>
        ''' Both dictionaries are kept by reference, not copied. A Nothing argument raises
        ''' ArgumentNullException.
        ''' </summary>
        Public Sub New(ByVal pathItemsByIdIn As Dictionary(Of String, ODMatrixPathItem), ByVal odMatricesByIdIn As Dictionary(Of String, TransytFlowAllocation.AllocationNetwork.ODMatrix))
            If pathItemsByIdIn Is Nothing Then
                Throw New ArgumentNullException("pathItemsByIdIn")
            Else
                pathItemsById = pathItemsByIdIn
            End If
            If odMatricesByIdIn Is Nothing Then
                Throw New ArgumentNullException("odMatricesByIdIn")
            Else
                odMatricesById = odMatricesByIdIn
            End If
        End Sub

        ''' <summary>
        ''' The route assignment of a wide-area matrix in one time segment: a location for each of
        ''' its locations, tied to its local OD location; the matrix's flows between them; and an
        ''' assigned path for each path whose ends are among its locations, with its path items, the
        ''' local OD flows along it and the vehicle types it does not disable.
        ''' </summary>
        Public Function BuildRouteAssignment(ByVal matrix As TRANSYTData.AssignmentMatrix, ByVal transytDataIn As TRANSYTData.TRANSYTDATA, ByVal timeSegment As Integer) As RouteAssignment
            ' Keyed by each matrix location's UniqueID, so a repeated UniqueID makes
            ' Dictionary.Add throw ArgumentException. matrixLocations shares these keys so that
            ' the origin's local matrix and location IDs can be found again when paths are built.
            Dim locations As New Dictionary(Of String, WideAreaLocation)
            Dim matrixLocations As New Dictionary(Of String, TRANSYTData.AssignmentMatrixLocationsLocation)
            For Each matrixLocation As TRANSYTData.AssignmentMatrixLocationsLocation In matrix.Locations.Locations
                Dim location As New WideAreaLocation(matrixLocation.UniqueID.Value)
                ' Nothing when the location has an empty local matrix or location ID, names an
                ' unknown matrix, or no location in that matrix has the ID.
                location.AssociatedLocalLocation = localLocationFromId(matrixLocation.ODMatrixID.Value, matrixLocation.ODLocationID.Value)
                locations.Add(location.Id, location)
                matrixLocations.Add(location.Id, matrixLocation)
            Next

            Dim flows As New OdFlowSet()
            For Each element As TransytResults.FlowElement In matrix.FlowMatrix.Flowelements
                ' Flow elements with an end that is not one of the matrix's locations are dropped
                ' here, before the location lookups below could fail.
                If Not locations.ContainsKey(element.FromLocation.Value) OrElse Not locations.ContainsKey(element.ToLocation.Value) Then Continue For
                ' Only the result for the requested time segment is read.
                Dim result As TransytResults.AssignmentFlowResult = element.FlowsAndResultss(timeSegment)
                ' One FlowRate per class, in the order normal, bus, tram, pedestrian. Normal, bus
                ' and tram take their PCU and vehicle values; pedestrian takes its single flow
                ' value.
                Dim flowSet As New FlowSet(New Cpdm.Units.FlowRate(result.NormalFlowPCU.Value, result.NormalFlowVeh.Value),
                                           New Cpdm.Units.FlowRate(result.BusFlowPCU.Value, result.BusFlowVeh.Value),
                                           New Cpdm.Units.FlowRate(result.TramFlowPCU.Value, result.TramFlowVeh.Value),
                                           New Cpdm.Units.FlowRate(result.PedestrianFlow.Value, 1))
                ' A second element for the same from and to locations makes OdFlowSet.AddFlow
                ' throw InvalidOperationException.
                flows.AddFlow(New OdFlowEntry(locations(element.FromLocation.Value), locations(element.ToLocation.Value), flowSet))
            Next

            Dim paths As New List(Of AssignedPath)
            For Each path As TRANSYTData.AssignmentMatrixPathsPath In matrix.Paths.Paths
                Dim origin As WideAreaLocation = fromLocationFromPath(path, locations)
                Dim destination As WideAreaLocation = toLocationFromPath(path, locations)
                ' Paths that start or end outside the matrix's locations are skipped and get no
                ' AssignedPath.
                If origin Is Nothing OrElse destination Is Nothing Then Continue For
                ' Must run before the allocation types are read below, because pathItemsFromPath
                ' overwrites the path's normal, bus, tram and pedestrian allocation types.
                Dim items As List(Of ODMatrixPathItem) = pathItemsFromPath(path, transytDataIn)
                Dim permittedVehicleTypes As New List(Of TRANSYTDataModel.Utilities.VehicleType)
                Dim disabled As TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled
                ' Each class that is not Disabled adds its vehicle type: normal as Kind0, bus as
                ' Kind1, tram as Kind2 and pedestrian as Kind3. A path with all four Disabled gets
                ' an empty list.
                If path.NormalFlows.AllocationType.Value <> disabled Then permittedVehicleTypes.Add(TRANSYTDataModel.Utilities.VehicleType.Kind0)
                If path.BusFlows.AllocationType.Value <> disabled Then permittedVehicleTypes.Add(TRANSYTDataModel.Utilities.VehicleType.Kind1)
                If path.TramFlows.AllocationType.Value <> disabled Then permittedVehicleTypes.Add(TRANSYTDataModel.Utilities.VehicleType.Kind2)
                If path.PedestrianFlows.AllocationType.Value <> disabled Then permittedVehicleTypes.Add(TRANSYTDataModel.Utilities.VehicleType.Kind3)
                ' origin came from locations, whose keys matrixLocations shares, so this lookup
                ' finds the origin's matrix location.
                Dim originLocation As TRANSYTData.AssignmentMatrixLocationsLocation = matrixLocations(origin.Id)
                paths.Add(New AssignedPath(path, items, linkFlowsFromPath(path, originLocation.ODMatrixID.Value, originLocation.ODLocationID.Value), permittedVehicleTypes, origin, destination))
            Next

            ' Built with the three-argument constructor, so the result's AssociatedLocalMatrix is
            ' Nothing. The locations come out in the dictionary's enumeration order.
            Return New RouteAssignment(paths, locations.Values.ToList(), flows)
        End Function

        ''' <summary>
        ''' Returns the path's items that exist in pathItemsById, in CSV order. As a side effect it
        ''' rewrites the path's four allocation types from the local OD matrix paths that list all
        ''' of those items.
        ''' </summary>
        Private Function pathItemsFromPath(ByVal path As TRANSYTData.AssignmentMatrixPathsPath, ByVal transytDataIn As TRANSYTData.TRANSYTDATA) As List(Of ODMatrixPathItem)

            If path Is Nothing Then
                Throw New ArgumentNullException("path")
            End If

            ' This is a list of the pathitems that make up this path (there can be more than one, although this functionality is not yet operational).
            Dim routeItems As IList(Of String) = path.PathItems.ValueCsv
            Dim pathItems As New List(Of ODMatrixPathItem)
            ' IDs missing from pathItemsById are skipped without error, so the list can be shorter
            ' than the CSV.
            For Each RouteItem As String In routeItems
                If pathItemsById.ContainsKey(RouteItem) Then
                    pathItems.Add(pathItemsById(RouteItem))
                End If
            Next

            Dim i As Integer
            i = 0
            ' Go through all of the paths in the wide area matrices...
            For Each ODMatrix As TRANSYTData.ODMatrix In transytDataIn.Network.ODMatrices.ODMatrixs

                For Each part As TRANSYTData.ODMatrixPathsPath In ODMatrix.Paths.Paths
                    ' Check if this wide area path contains all the items of our wide area path...
                    i = 0
                    ' Counts how many resolved items this OD path lists, and a match needs every
                    ' one. With no resolved items the count 0 equals Count 0, so every OD path
                    ' matches.
                    For Each item As ODMatrixPathItem In pathItems
                        If (part.PathItems.ValueCsv.Contains(item.Id)) Then
                            i = i + 1
                        End If
                    Next
                    If i = pathItems.Count Then
                        ' If it does, copy its bus flow allocation type
                        path.BusFlows.AllocationType.Value = part.BusFlows.AllocationType.Value
                    End If

                    ' Runs for every OD path, matched or not. The bus type ends as either Disabled
                    ' or Normal, so any other allocation type becomes Normal; the tram, normal and
                    ' pedestrian blocks below do the same.
                    If path.BusFlows.AllocationType.Value = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled Then
                        path.BusFlows.AllocationType.Value = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled
                    Else
                        path.BusFlows.AllocationType.Value = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Normal
                    End If

                    ' The count is recomputed for each class but depends only on the items and
                    ' this OD path, so all four classes match or fail together.
                    i = 0
                    For Each item As ODMatrixPathItem In pathItems
                        If (part.PathItems.ValueCsv.Contains(item.Id)) Then
                            i = i + 1
                        End If
                    Next
                    If i = pathItems.Count Then
                        ' If it does, copy its normal flow allocation type
                        path.NormalFlows.AllocationType.Value = part.NormalFlows.AllocationType.Value
                    End If

                    If path.NormalFlows.AllocationType.Value = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled Then
                        path.NormalFlows.AllocationType.Value = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled
                    Else
                        path.NormalFlows.AllocationType.Value = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Normal
                    End If

                    i = 0
                    For Each item As ODMatrixPathItem In pathItems
                        If (part.PathItems.ValueCsv.Contains(item.Id)) Then
                            i = i + 1
                        End If
                    Next
                    If i = pathItems.Count Then
                        ' If it does, copy its tram flow allocation type
                        path.TramFlows.AllocationType.Value = part.TramFlows.AllocationType.Value
                    End If

                    If path.TramFlows.AllocationType.Value = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled Then
                        path.TramFlows.AllocationType.Value = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled
                    Else
                        path.TramFlows.AllocationType.Value = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Normal
                    End If

                    i = 0
                    For Each item As ODMatrixPathItem In pathItems
                        If (part.PathItems.ValueCsv.Contains(item.Id)) Then
                            i = i + 1
                        End If
                    Next
                    If i = pathItems.Count Then
                        ' If it does, copy its pedestrian flow allocation type
                        path.PedestrianFlows.AllocationType.Value = part.PedestrianFlows.AllocationType.Value
                    End If

                    If path.PedestrianFlows.AllocationType.Value = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled Then
                        path.PedestrianFlows.AllocationType.Value = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled
                    Else
                        path.PedestrianFlows.AllocationType.Value = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Normal
                    End If

                Next

            Next
            ' The loops leave pathItems unchanged; only the path's allocation types were altered.
            Return pathItems
        End Function

        ''' <summary>
        ''' Returns Nothing rather than throwing when the path's start is not a known location, so
        ''' BuildRouteAssignment can skip the path.
        ''' </summary>
        Private Function fromLocationFromPath(ByVal path As TRANSYTData.AssignmentMatrixPathsPath, ByVal locationsByOriginalId As Dictionary(Of String, WideAreaLocation)) As WideAreaLocation
            If path Is Nothing Then
                Throw New ArgumentNullException("path")
            End If
            If Not locationsByOriginalId.ContainsKey(path.FromLocation.Value) Then
                Return Nothing
            Else
                Return locationsByOriginalId(path.FromLocation.Value)
            End If
        End Function

        ''' <summary>
        ''' Follows the same rule for the path's end.
        ''' </summary>
        Private Function toLocationFromPath(ByVal path As TRANSYTData.AssignmentMatrixPathsPath, ByVal locationsByOriginalId As Dictionary(Of String, WideAreaLocation)) As WideAreaLocation
            If path Is Nothing Then
                Throw New ArgumentNullException("path")
            End If
            If Not locationsByOriginalId.ContainsKey(path.ToLocation.Value) Then
                Return Nothing
            Else
                Return locationsByOriginalId(path.ToLocation.Value)
            End If
        End Function

        ''' <summary>
        ''' The checks run in order, so an empty matrix ID returns Nothing even when the location ID
        ''' is Nothing. SingleOrDefault returns Nothing when no location in the matrix has the ID
        ''' and throws InvalidOperationException when more than one does.
        ''' </summary>
        Private Function localLocationFromId(ByVal associatedLocalMatrixId As String, ByVal associatedLocalLocationId As String) As TransytFlowAllocation.AllocationNetwork.Location
            If associatedLocalMatrixId Is Nothing Then
                Throw New ArgumentNullException("associatedLocalMatrixId")
            ElseIf associatedLocalMatrixId.Equals(String.Empty) Then
                Return Nothing
            ElseIf associatedLocalLocationId Is Nothing Then
                Throw New ArgumentNullException("associatedLocalLocationId")
            ElseIf associatedLocalLocationId.Equals(String.Empty) Then
                Return Nothing
            ElseIf Not Me.odMatricesById.ContainsKey(associatedLocalMatrixId) Then
                Return Nothing
            Else
                Return Me.odMatricesById(associatedLocalMatrixId).Locations.SingleOrDefault(
                    Function(location) location.Id = associatedLocalLocationId)
            End If
        End Function

        ''' <summary>
        ''' Splits the path's items into origin and destination pairs, then looks each pair up in
        ''' the local OD matrices.
        ''' </summary>
        Private Function linkFlowsFromPath(ByVal path As TRANSYTData.AssignmentMatrixPathsPath, ByVal associatedLocalMatrixId As String, ByVal associatedLocalLocationId As String) As List(Of OdFlow)

            If path Is Nothing Then
                Throw New ArgumentNullException("path")
            End If

            Dim flows As New List(Of OdFlow)

            Dim fromLocationOnCurrentPath As TransytFlowAllocation.AllocationNetwork.Location = Nothing
            Dim toLocationOnCurrentPath As TransytFlowAllocation.AllocationNetwork.Location = Nothing
            Dim items As New List(Of Tuple(Of TransytFlowAllocation.AllocationNetwork.Location, TransytFlowAllocation.AllocationNetwork.Location))

            For Each ItemId As String In path.PathItems.ValueCsv
                ' An ID missing from pathItemsById throws KeyNotFoundException here, whereas
                ' pathItemsFromPath skips it.
                Dim item As ODMatrixPathItem = pathItemsById(ItemId)

                ' The from location keeps the first origin seen since the last pair, while the to
                ' location takes the latest destination; once both are set, a pair is emitted and
                ' both reset. For example, items A (origin L1), B (destination L2) and C (origin
                ' L3, destination L4) give (L1, L2) then (L3, L4). An origin with no later
                ' destination produces no pair.
                If Not item.Origin Is Nothing And fromLocationOnCurrentPath Is Nothing Then
                    fromLocationOnCurrentPath = item.Origin
                End If

                If Not item.Destination Is Nothing Then
                    toLocationOnCurrentPath = item.Destination
                End If

                If Not fromLocationOnCurrentPath Is Nothing AndAlso Not toLocationOnCurrentPath Is Nothing Then
                    items.Add(Tuple.Create(fromLocationOnCurrentPath, toLocationOnCurrentPath))
                    fromLocationOnCurrentPath = Nothing
                    toLocationOnCurrentPath = Nothing
                End If
            Next

            For Each location As Tuple(Of TransytFlowAllocation.AllocationNetwork.Location,
                                     TransytFlowAllocation.AllocationNetwork.Location) In items

                Dim flow As OdFlow = Nothing

                ' The first matrix whose FlowMatrix.FindFlow returns a flow for the pair wins, and
                ' later matrices are not consulted.
                For Each oDMatrix As TransytFlowAllocation.AllocationNetwork.ODMatrix In Me.odMatricesById.Values

                    flow = oDMatrix.FlowMatrix.FindFlow(location.Item1, location.Item2)

                    If flow IsNot Nothing Then
                        Exit For
                    End If
                Next
                ' Pairs with no flow in any matrix are skipped, so the result can hold fewer flows
                ' than there are pairs.
                If flow IsNot Nothing Then
                    flows.Add(flow)
                End If
            Next

            Return flows
        End Function

    End Class
End Namespace
