Imports TransytFlowAllocation
Imports FlowAllocation.Paths
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace FlowAllocation.Compute
    Partial Class FlowAllocator

        ''' <summary>
        ''' Shares each origin-destination flow of the demand matrix among the matrix paths between
        ''' that origin and destination, one vehicle type at a time. Paths that do not permit the
        ''' type, or have it disabled, take none; fixed paths take their fixed flow first,
        ''' percentage paths that share of what is left, and the normal paths split the remainder
        ''' equally. Every path gets an entry, with zero flow where none reaches it.
        ''' </summary>
        Friend Shared Function CreatePathFlows(locations As ICollection(Of AllocationNetwork.Location), paths As ICollection(Of IPathAllocation), flowMatrix As OdFlowMatrix) As IDictionary(Of IPathAllocation, FlowSet)

            Dim result As New Dictionary(Of IPathAllocation, FlowSet)
            Dim pathsByPair = CreateLocationMatrix(locations)
            For Each path As IPathAllocation In paths
                result.Add(path, New FlowSet())
                If path.Origin Is Nothing OrElse path.Destination Is Nothing Then Continue For
                If Not pathsByPair.ContainsKey(path.Origin) OrElse Not pathsByPair(path.Origin).ContainsKey(path.Destination) Then Continue For
                pathsByPair(path.Origin)(path.Destination).Add(path)
            Next

            Dim vehicleTypes As VehicleType() = {VehicleType.Kind0, VehicleType.Kind1, VehicleType.Kind2, VehicleType.Kind3}
            For Each origin In pathsByPair
                For Each destination In origin.Value
                    If destination.Value.Count = 0 Then Continue For
                    Dim odFlow As OdFlow = flowMatrix.FindFlow(origin.Key, destination.Key)
                    If odFlow Is Nothing Then Continue For
                    Dim demand As FlowSet = DirectCast(odFlow, IFlowAllocation).Flow

                    For Each vehicleType As VehicleType In vehicleTypes
                        Dim usable = destination.Value.Where(Function(p) p.PermittedVehicleType(vehicleType) AndAlso p.AllocationTypeFor(vehicleType) <> MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled).ToList()
                        If usable.Count = 0 Then Continue For

                        Dim remaining As Cpdm.Units.FlowRate = demand(vehicleType)
                        For Each path In usable.Where(Function(p) p.AllocationTypeFor(vehicleType) = MetaEnumerationAllocationType.MetaEnumAllocationType.Fixed)
                            result(path)(vehicleType) = path.FixedFlow(vehicleType)
                            remaining = remaining - path.FixedFlow(vehicleType)
                        Next
                        If remaining.pcu.hour < 0 Then remaining = Cpdm.Units.FlowRate.Zero

                        Dim afterShares As Cpdm.Units.FlowRate = remaining
                        For Each path In usable.Where(Function(p) p.AllocationTypeFor(vehicleType) = MetaEnumerationAllocationType.MetaEnumAllocationType.Percentage)
                            Dim share As Cpdm.Units.FlowRate = remaining * (path.Percentage(vehicleType) / 100.0)
                            result(path)(vehicleType) = share
                            afterShares = afterShares - share
                        Next
                        If afterShares.pcu.hour < 0 Then afterShares = Cpdm.Units.FlowRate.Zero

                        Dim normalPaths = usable.Where(Function(p) p.AllocationTypeFor(vehicleType) = MetaEnumerationAllocationType.MetaEnumAllocationType.Normal).ToList()
                        For Each path In normalPaths
                            result(path)(vehicleType) = afterShares * (1.0 / normalPaths.Count)
                        Next
                    Next
                Next
            Next

            Return result

        End Function

    End Class
End Namespace
