' A flow allocation for one origin-to-destination path: it holds its path items and ID, yields a
' set of allocations, and gives settings for each vehicle type.
Namespace FlowAllocation.Paths
    Public Interface IPathAllocation
        Inherits IFlowAllocation
        Property Origin As TransytFlowAllocation.AllocationNetwork.Location
        Property Destination As TransytFlowAllocation.AllocationNetwork.Location
        ReadOnly Property PathItems As ICollection(Of TransytFlowAllocation.AllocationNetwork.ODMatrixPathItem)
        Function GetAllocations() As IEnumerable(Of IFlowAllocation)
        ''' <summary>
        ''' SetPathIndex is separate from the inherited SetIndex.
        ''' </summary>
        Sub SetPathIndex(ByVal index As Integer)
        ''' <summary>
        ''' The default property gives a vehicle type's allocation type; FixedFlow and Percentage
        ''' give that type's values, and PermittedVehicleType whether the type is permitted.
        ''' </summary>
        Default ReadOnly Property AllocationTypeFor(ByVal vehicleType As TRANSYTDataModel.Utilities.VehicleType) As TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType
        ReadOnly Property FixedFlow(ByVal vehicleType As TRANSYTDataModel.Utilities.VehicleType) As Cpdm.Units.FlowRate
        ReadOnly Property Percentage(ByVal vehicleType As TRANSYTDataModel.Utilities.VehicleType) As Double
        ReadOnly Property PermittedVehicleType(ByVal vehicleType As TRANSYTDataModel.Utilities.VehicleType) As Boolean
        ReadOnly Property PathID As String
    End Interface
End Namespace
