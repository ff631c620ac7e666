Imports TransytFlowAllocation
Imports FlowAllocation.Paths

Namespace FlowAllocation.Compute
    Partial Class FlowAllocator

        ''' <summary>
        ''' Allocate flows for full matrix assuming that it is just nominated routes
        ''' </summary>
        ''' <param name="odMatrix">The OD matrix to allocate</param>
        ''' <param name="index">The index given to the allocated flows</param>
        Public Shared Sub AllocateFlows(odMatrix As AllocationNetwork.ODMatrix, index As Integer)
            ' Validate
            If odMatrix Is Nothing Then
                Throw New ArgumentNullException("odmatrix")
            End If

            Dim subToInflows As IDictionary(Of IPathAllocation, FlowSet)
            ' The flows are built from the demand matrix over the matrix paths. Reset, apply and
            ' controlled flows then follow in the same order as in FlowAllocationWriter, with no
            ' cancellation check.
            subToInflows = CreatePathFlows(odMatrix.Locations, odMatrix.Paths, odMatrix.FlowMatrix)

            ' Set flows to zero
            FlowAllocation.Apply.PathFlowApplier.ResetFlows(odMatrix)
            ' Apply the flows to the paths
            FlowAllocation.Apply.PathFlowApplier.ApplyFlows(odMatrix, subToInflows, index)
            ' Add controlled uniform flows
            FlowAllocation.Apply.PathFlowApplier.ReportControlledFlows(odMatrix, index)
        End Sub

        ''' <summary>
        ''' Creates a nested dictionary with an empty path list for each pair of locations
        ''' </summary>
        ''' <param name="locations">The locations of the matrix</param>
        ''' <returns>The nested dictionary</returns>
        Private Shared Function CreateLocationMatrix(locations As ICollection(Of AllocationNetwork.Location)) As Dictionary(Of AllocationNetwork.Location, Dictionary(Of AllocationNetwork.Location, List(Of IPathAllocation)))

            ' Builds a square table over all locations, including each location paired with
            ' itself, so 4 locations give 16 empty lists.
            Dim dictionary As New Dictionary(Of AllocationNetwork.Location, Dictionary(Of AllocationNetwork.Location, List(Of IPathAllocation)))

            For Each location As AllocationNetwork.Location In locations
                ' A duplicate location makes Add throw an ArgumentException.
                dictionary.Add(location, New Dictionary(Of AllocationNetwork.Location, List(Of IPathAllocation)))
                For Each otherLocation As AllocationNetwork.Location In locations
                    dictionary(location).Add(otherLocation, New List(Of IPathAllocation))
                Next
            Next

            Return dictionary

        End Function


    End Class


End Namespace
