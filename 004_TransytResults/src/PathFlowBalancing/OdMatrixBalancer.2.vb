Imports TransytFlowAllocation.AllocationNetwork
Imports TransytFlowAllocation.LocalAllocation
Imports TransytFlowAllocation.LocalAllocation.EntryLaneBalancing
Imports FlowAllocation2
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace PathFlowBalancing
Partial Friend Class OdMatrixBalancer

    ''' <summary>
    ''' One balancing path per vehicle type for each path that permits the type and does not
    ''' disable it, starting from the path's share of its OD flow: fixed paths their fixed flow,
    ''' percentage paths their share of what is left, normal paths an equal part of the rest. Each
    ''' balancing path is entered in the allocation lists of the items it runs through.
    ''' </summary>
    Private Shared Function CreateBalancingPaths(ByVal paths As IEnumerable(Of IPathAllocation), ByVal pathLookup As Dictionary(Of BalancingPath, IPathAllocation), ByVal flowMatrix As OdFlowMatrix) As Dictionary(Of VehicleType, List(Of BalancingPath))
        Dim result As New Dictionary(Of VehicleType, List(Of BalancingPath))
        For Each path As IPathAllocation In paths
            For Each item As ODMatrixPathItem In path.PathItems
                item.AllocationPaths.Clear()
            Next
        Next

        For Each vehicleType As VehicleType In App.TransytHelpers.VehicleTypeHelper.AllVehicleTypes()
            Dim balancingPaths As New List(Of BalancingPath)
            Dim usable As List(Of IPathAllocation) = paths.Where(Function(p) p.Origin IsNot Nothing AndAlso p.Destination IsNot Nothing AndAlso p.PermittedVehicleType(vehicleType) AndAlso p(vehicleType) <> MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled).ToList()
            For Each pair In usable.GroupBy(Function(p) Tuple.Create(p.Origin, p.Destination))
                Dim odFlow As OdFlow = flowMatrix.FindFlow(pair.Key.Item1, pair.Key.Item2)
                Dim remaining As ns179.FlowRate = If(odFlow Is Nothing, ns179.FlowRate.Zero, DirectCast(odFlow, IFlowAllocation).Flow(vehicleType))
                Dim startFlows As New Dictionary(Of IPathAllocation, ns179.FlowRate)

                For Each path In pair.Where(Function(p) p(vehicleType) = MetaEnumerationAllocationType.MetaEnumAllocationType.Fixed)
                    startFlows(path) = path.FixedFlow(vehicleType)
                    remaining = remaining - path.FixedFlow(vehicleType)
                Next
                If remaining.pcu.hour < 0 Then remaining = ns179.FlowRate.Zero
                Dim afterShares As ns179.FlowRate = remaining
                For Each path In pair.Where(Function(p) p(vehicleType) = MetaEnumerationAllocationType.MetaEnumAllocationType.Percentage)
                    startFlows(path) = remaining * (path.Percentage(vehicleType) / 100.0)
                    afterShares = afterShares - startFlows(path)
                Next
                If afterShares.pcu.hour < 0 Then afterShares = ns179.FlowRate.Zero
                Dim normalPaths = pair.Where(Function(p) p(vehicleType) = MetaEnumerationAllocationType.MetaEnumAllocationType.Normal).ToList()
                For Each path In normalPaths
                    startFlows(path) = afterShares * (1.0 / normalPaths.Count)
                Next

                For Each path In pair
                    Dim balancingPath As New BalancingPath(path(vehicleType), startFlows(path), path.PermittedVehicleType(vehicleType), path.Origin, path.Destination, path.PathID)
                    balancingPath.PathItems.AddRange(path.PathItems)
                    For Each item As ODMatrixPathItem In path.PathItems
                        item.AllocationPaths.Add(balancingPath)
                    Next
                    pathLookup.Add(balancingPath, path)
                    balancingPaths.Add(balancingPath)
                Next
            Next
            result.Add(vehicleType, balancingPaths)
        Next
        Return result
    End Function

    ''' <summary>
    ''' One balancer per vehicle type and OD pair of the flow matrix, holding the pair's balancing
    ''' paths.
    ''' </summary>
    Private Shared Function CreateBalancers(ByVal balancingPaths As Dictionary(Of VehicleType, List(Of BalancingPath)), ByVal flowMatrix As OdFlowMatrix) As List(Of ODPairBalancer)
        Dim result As New List(Of ODPairBalancer)
        For Each vehicleType As VehicleType In balancingPaths.Keys
            For Each pair In balancingPaths(vehicleType).GroupBy(Function(p) Tuple.Create(p.OriginLocation, p.DestinationLocation))
                If flowMatrix.FindFlow(pair.Key.Item1, pair.Key.Item2) Is Nothing Then Continue For
                result.Add(New ODPairBalancer(pair.ToList()))
            Next
        Next
        Return result
    End Function

End Class
End Namespace
