Imports Core
Imports Framework.DataModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytFlowAllocation
''' <summary>
''' Finds the paths of the local OD matrices through the network, and allocates their flows to
''' those paths.
''' </summary>
Partial Friend Class FlowAllocationPathCalculation

    ''' <summary>
    ''' Replaces the matrix's paths with every route from an entry of one of its locations, along
    ''' the network's downstream connections, to an exit of another location. A route passes each
    ''' link, traffic stream or crossing side once; unless paths past exits are allowed it ends at
    ''' the first exit of the destination it reaches. With the number of paths limited, each origin
    ''' and destination keeps the first routes found up to the limit. A path already there for the
    ''' same origin, destination and route is kept (the same object, with its settings), numbered
    ''' in the order found as new paths are; paths whose route is gone are disposed.
    ''' </summary>
    Public Shared Sub CalculatePaths(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal transytData As TRANSYTDATA, ByVal matrix As ODMatrix)
        Dim items As Dictionary(Of String, IisConnectableObject) = ConnectableItems(transytData.Network)
        Dim limit As Integer = If(matrix.LimitPathsByNumber.Value, matrix.PathNumberLimit.Value, Integer.MaxValue)

        ' The paths are taken out without being disposed, so those whose route is found again go back.
        Dim oldPaths As New List(Of ODMatrixPathsPath)(matrix.Paths.Paths)
        For Each oldPath As ODMatrixPathsPath In oldPaths
            DirectCast(matrix.Paths.Paths, UniqueIdCollection(Of ODMatrixPathsPath)).Remove(oldPath)
        Next
        Dim pathNumber As Integer = 1
        For Each origin As ODMatrixLocationsLocation In matrix.Locations.Locations
            For Each destination As ODMatrixLocationsLocation In matrix.Locations.Locations
                If origin Is destination Then Continue For

                Dim exits As New HashSet(Of String)(destination.Exits.ValueCsv)
                Dim routes As New List(Of List(Of String))
                For Each entryId As String In origin.Entries.ValueCsv
                    If items.ContainsKey(entryId) Then
                        FindRoutes(items(entryId), exits, New List(Of String), routes, matrix.AllowPathsPastExitLocations.Value, limit)
                    End If
                Next

                For Each route As List(Of String) In routes
                    Dim path As ODMatrixPathsPath = oldPaths.FirstOrDefault(Function(oldPath) oldPath.FromLocation.Value = origin.UniqueID.Value AndAlso oldPath.ToLocation.Value = destination.UniqueID.Value AndAlso oldPath.PathItems.ValueCsv.SequenceEqual(route))
                    If path Is Nothing Then path = New ODMatrixPathsPath(matrix.Paths, True) Else oldPaths.Remove(path)
                    CType(path, IUniquelyIdentified).UniqueID.Value = pathNumber.ToString()
                    path.FromLocation.Value = origin.UniqueID.Value
                    path.ToLocation.Value = destination.UniqueID.Value
                    path.PathItems.ValueCsv = route
                    matrix.Paths.Paths.Add(path)
                    Animation.TimeSegmentAligner.SyncTimeSegmentItems(Of ODMatrixPathsPathFlowsAndResults)(path, dataFile.TimeSegmentManager.NumberOfTimeSegments, True)
                    pathNumber += 1
                Next
            Next
        Next
        For Each oldPath As ODMatrixPathsPath In oldPaths
            oldPath.Dispose()
        Next
    End Sub

    Private Shared Sub FindRoutes(ByVal item As IisConnectableObject, ByVal exits As HashSet(Of String), ByVal route As List(Of String), ByVal routes As List(Of List(Of String)), ByVal allowPastExits As Boolean, ByVal limit As Integer)
        If routes.Count >= limit OrElse route.Contains(item.ID) Then Return

        route.Add(item.ID)
        Dim carryOn As Boolean = True
        If exits.Contains(item.ID) Then
            routes.Add(New List(Of String)(route))
            carryOn = allowPastExits
        End If
        If carryOn Then
            For Each connection As IConnectable In item.Downstreams
                If connection.Downstream IsNot Nothing Then
                    FindRoutes(connection.Downstream, exits, route, routes, allowPastExits, limit)
                End If
            Next
        End If
        route.RemoveAt(route.Count - 1)
    End Sub

    ''' <summary>
    ''' The links, traffic streams and crossing sides of the network, by the ID that paths name
    ''' them by.
    ''' </summary>
    Private Shared Function ConnectableItems(ByVal network As Network) As Dictionary(Of String, IisConnectableObject)
        Dim candidates As New List(Of Object)
        candidates.AddRange(network.Links.Links)
        candidates.AddRange(network.GetAllTrafficStreams())
        For Each crossing As PedestrianCrossing In network.PedestrianCrossings.PedestrianCrossings
            For Each side As Side In crossing.Sides
                candidates.Add(side.EntryLink)
                candidates.Add(side.ExitLink)
            Next
        Next

        Dim items As New Dictionary(Of String, IisConnectableObject)
        For Each candidate As Object In candidates
            Dim item As IisConnectableObject = TryCast(candidate, IisConnectableObject)
            If item IsNot Nothing AndAlso Not items.ContainsKey(item.ID) Then items.Add(item.ID, item)
        Next
        Return items
    End Function

    ''' <summary>
    ''' Recalculates the paths of every matrix that calculates itself.
    ''' </summary>
    Public Shared Sub UpdatePathStructure(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal transytData As TRANSYTDATA)
        For Each matrix As ODMatrix In transytData.Network.ODMatrices.ODMatrixs
            If matrix.AutoCalculate.Value Then CalculatePaths(dataFile, transytData, matrix)
        Next
    End Sub

    ''' <summary>
    ''' Finds the paths of every matrix that calculates itself and allocates its flows to them, in each time
    ''' segment, by the matrix's allocation mode.
    ''' </summary>
    Public Shared Sub CalculateODFlows(ByVal dataFile As TRANSYT.DataFileNS.DataFileTransyt, ByVal transytData As TRANSYTDATA)
        For Each matrix As ODMatrix In transytData.Network.ODMatrices.ODMatrixs
            If Not matrix.AutoCalculate.Value Then Continue For
            ' A matrix that calculates itself finds its paths before its flows are allocated.
            CalculatePaths(dataFile, transytData, matrix)
            Dim matrixId As String = CType(matrix, IUniquelyIdentified).UniqueID.Value
            For timeSegment As Integer = 1 To dataFile.TimeSegmentManager.NumberOfTimeSegments
                Dim network As FlowAllocation.Paths.OdMatrixSet = AllocationNetwork.Factories.NetworkFactory.BuildAllocationWithSides(transytData, timeSegment)
                FlowAllocation.OdMatrixAllocator.DispatchAllocation(network.ODMatrices.Single(Function(allocationMatrix) allocationMatrix.Id = matrixId), timeSegment)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Assigns the flows of every assignment matrix that calculates itself, in each time segment:
    ''' each origin-destination flow is shared among the matrix paths between that pair by user
    ''' equilibrium, each path's flows and costs are written into its results for the segment, and
    ''' the flows the paths carry are loaded onto the local OD matrix flows along them.
    ''' </summary>
    Public Shared Sub CalculateAssignmentFlows(ByVal dataFile As TRANSYT.DataFileNS.DataFileTransyt, ByVal transytData As TRANSYTDATA)
        ' The period value is read as minutes and the cycle time as seconds, as on the OD screen.
        Dim settings As New FlowAllocation.AllocationSettings(New Cpdm.Units.Duration(CDbl(transytData.Network.NetworkOptions.NetworkTimings.ModelledTimePeriod.Value), Cpdm.Units.Kind.Minutes), New Cpdm.Units.Duration(CDbl(transytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value), Cpdm.Units.Kind.Seconds))
        Dim vehicleTypes As List(Of TRANSYTDataModel.Utilities.VehicleType) = App.TransytHelpers.VehicleTypeHelper.StreamVehicleTypes()

        For Each matrix As AssignmentMatrix In transytData.Network.AssignmentMatrices.AssignmentMatrixs
            If Not matrix.AutoCalculate.Value Then Continue For
            For timeSegment As Integer = 1 To dataFile.TimeSegmentManager.NumberOfTimeSegments
                Dim network As FlowAllocation.Paths.OdMatrixSet = AllocationNetwork.Factories.NetworkFactory.BuildAllocationWithSides(transytData, timeSegment)
                Dim resolver As New App.WideAreaAllocation.PathResolver(network.PathItems.ToDictionary(Function(pathItem) pathItem.Id), network.ODMatrices.ToDictionary(Function(allocationMatrix) allocationMatrix.Id))
                Dim assignment As App.WideAreaAllocation.RouteAssignment = resolver.BuildRouteAssignment(matrix, transytData, timeSegment)

                Dim pathCosts As Dictionary(Of App.WideAreaAllocation.AssignedPath, App.WideAreaAllocation.UserEquilibriumAllocator.PathCostResult) = New App.WideAreaAllocation.UserEquilibriumAllocator(settings).AllocateWithCosts(Nothing, assignment, timeSegment, vehicleTypes)
                For Each pathCost As KeyValuePair(Of App.WideAreaAllocation.AssignedPath, App.WideAreaAllocation.UserEquilibriumAllocator.PathCostResult) In pathCosts
                    Dim result As AssignmentMatrixPathsPathFlowsAndResults = DirectCast(pathCost.Key.Path, AssignmentMatrixPathsPath).GetFlowsAndResultsAt(timeSegment)
                    If result Is Nothing Then Continue For

                    Dim flows As FlowAllocation.Paths.FlowSet = pathCost.Value.VehicleFlows
                    result.NormalCalculatedFlowPCU.Value = flows(TRANSYTDataModel.Utilities.VehicleType.Kind0).pcu
                    result.NormalCalculatedFlowVeh.Value = flows(TRANSYTDataModel.Utilities.VehicleType.Kind0).veh
                    result.BusCalculatedFlowPCU.Value = flows(TRANSYTDataModel.Utilities.VehicleType.Kind1).pcu
                    result.BusCalculatedFlowVeh.Value = flows(TRANSYTDataModel.Utilities.VehicleType.Kind1).veh
                    result.TramCalculatedFlowPCU.Value = flows(TRANSYTDataModel.Utilities.VehicleType.Kind2).pcu
                    result.TramCalculatedFlowVeh.Value = flows(TRANSYTDataModel.Utilities.VehicleType.Kind2).veh
                    result.CalculatedTotalFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Add(FrameworkModelUnits.Flow.UnitFlowPCU.Add(result.NormalCalculatedFlowPCU.Value, result.BusCalculatedFlowPCU.Value), result.TramCalculatedFlowPCU.Value)
                    result.CalculatedTotalFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Add(Cpdm.Units.VehicleFlowRate.Add(result.NormalCalculatedFlowVeh.Value, result.BusCalculatedFlowVeh.Value), result.TramCalculatedFlowVeh.Value)

                    result.NormalCalculatedCost.Value = pathCost.Value.Costs(TRANSYTDataModel.Utilities.VehicleType.Kind0)
                    result.BusCalculatedCost.Value = pathCost.Value.Costs(TRANSYTDataModel.Utilities.VehicleType.Kind1)
                    result.TramCalculatedCost.Value = pathCost.Value.Costs(TRANSYTDataModel.Utilities.VehicleType.Kind2)
                    result.CalculatedTotalCost.Value = result.NormalCalculatedCost.Value + result.BusCalculatedCost.Value + result.TramCalculatedCost.Value
                Next
            Next
        Next
    End Sub

End Class
End Namespace
