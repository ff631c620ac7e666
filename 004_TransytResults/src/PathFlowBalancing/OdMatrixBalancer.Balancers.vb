Imports TransytFlowAllocation.AllocationNetwork
Imports TransytFlowAllocation.LocalAllocation
Imports TransytFlowAllocation.LocalAllocation.EntryLaneBalancing
Imports FlowAllocation.Paths
Imports App.TransytHelpers
Imports TRANSYTDataModel.Utilities

Namespace PathFlowBalancing
Partial Friend Class OdMatrixBalancer

    ''' <summary>
    ''' One balancing path for each path and vehicle type the path permits and does not disable,
    ''' over the path's items; each is recorded against its path in pathLookup and on every item it
    ''' passes, whose flow share it then counts in. It starts with the flow path equalisation gives
    ''' it: fixed paths their fixed flow, percentage paths their share, normal paths equal parts of
    ''' the rest of their pair's flow.
    ''' </summary>
    Private Shared Function CreateBalancingPaths(ByVal paths As IEnumerable(Of IPathAllocation), ByVal pathLookup As Dictionary(Of BalancingPath, IPathAllocation), ByVal flowMatrix As OdFlowMatrix) As Dictionary(Of VehicleType, List(Of BalancingPath))

        Dim locations As List(Of Location) = paths.Select(Function(path) path.Origin).Concat(paths.Select(Function(path) path.Destination)).Where(Function(location) location IsNot Nothing).Distinct().ToList()
        Dim startFlows As IDictionary(Of IPathAllocation, FlowSet) = FlowAllocation.Compute.FlowAllocator.CreatePathFlows(locations, paths.ToList(), flowMatrix)

        ' Items keep the balancing paths of this run only.
        For Each path As IPathAllocation In paths
            For Each item As ODMatrixPathItem In path.PathItems
                item.AllocationPaths.Clear()
            Next
        Next

        Dim balancingPaths As New Dictionary(Of VehicleType, List(Of BalancingPath))
        For Each vehicleType As VehicleType In VehicleTypeHelper.AllVehicleTypes()
            balancingPaths.Add(vehicleType, New List(Of BalancingPath))
            For Each path As IPathAllocation In paths
                If path.Origin Is Nothing OrElse path.Destination Is Nothing Then Continue For
                If Not path.PermittedVehicleType(vehicleType) OrElse path(vehicleType) = TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled Then Continue For

                Dim balancingPath As New BalancingPath(path(vehicleType), startFlows(path)(vehicleType), True, path.Origin, path.Destination, path.PathID)
                balancingPath.PathItems.AddRange(path.PathItems)
                For Each item As ODMatrixPathItem In path.PathItems
                    item.AllocationPaths.Add(balancingPath)
                Next
                pathLookup.Add(balancingPath, path)
                balancingPaths(vehicleType).Add(balancingPath)
            Next
        Next
        Return balancingPaths
    End Function

    ''' <summary>
    ''' One balancer for each vehicle type and origin-destination pair of the flow matrix, over the
    ''' balancing paths of that type between the pair; a pair without any gets none.
    ''' </summary>
    Private Shared Function CreateBalancers(ByVal balancingPaths As Dictionary(Of VehicleType, List(Of BalancingPath)), ByVal flowMatrix As OdFlowMatrix) As List(Of ODPairBalancer)
        Dim balancers As New List(Of ODPairBalancer)
        For Each vehicleType As VehicleType In balancingPaths.Keys
            For Each odFlow As OdFlow In flowMatrix
                Dim pairPaths As List(Of BalancingPath) = balancingPaths(vehicleType).Where(Function(path) path.OriginLocation Is odFlow.Origin AndAlso path.DestinationLocation Is odFlow.Destination).ToList()
                If pairPaths.Count > 0 Then balancers.Add(New ODPairBalancer(pairPaths))
            Next
        Next
        Return balancers
    End Function

End Class
End Namespace
