Imports TRANSYTDataModel.TRANSYTData

Namespace FlowAllocation
Partial Friend Class OdMatrixAllocator

    ''' <summary>
    ''' Allocates the flows of every matrix that calculates itself to its paths in one time
    ''' segment, by the matrix's allocation mode, as FlowAllocationPathCalculation.CalculateODFlows
    ''' does for every segment.
    ''' </summary>
    Public Shared Sub AllocateAll(ByVal transytData As TRANSYTDATA, ByVal timeSegment As Integer)
        For Each matrix As ODMatrix In transytData.Network.ODMatrices.ODMatrixs
            If Not matrix.AutoCalculate.Value Then Continue For
            Dim matrixId As String = CType(matrix, Core.IUniquelyIdentified).UniqueID.Value
            Dim network As FlowAllocation.Paths.OdMatrixSet = TransytFlowAllocation.AllocationNetwork.Factories.NetworkFactory.BuildAllocationWithSides(transytData, timeSegment)
            DispatchAllocation(network.ODMatrices.Single(Function(allocationMatrix) allocationMatrix.Id = matrixId), timeSegment)
        Next
    End Sub

End Class
End Namespace
