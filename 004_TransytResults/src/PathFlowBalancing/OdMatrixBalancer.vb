Imports TransytFlowAllocation.AllocationNetwork
Imports TransytFlowAllocation.LocalAllocation
Imports TransytFlowAllocation.LocalAllocation.EntryLaneBalancing
Imports System.Linq.Enumerable
Imports FlowAllocation.Paths
Imports FlowAllocation.Apply
Imports App.TransytHelpers
Imports Cpdm.Units

Namespace PathFlowBalancing
Partial Friend Class OdMatrixBalancer

    ''' <summary>
    ''' Balancing must finish before ResetFlows and ApplyFlows run, since ApplyFlows consumes the
    ''' allocations it returns for this index.
    ''' </summary>
    Public Shared Sub BalanceFlows(ByVal odMatrix As ODMatrix, ByVal index As Integer)

        If odMatrix Is Nothing Then Throw New ArgumentNullException("odmatrix")


        ' path allocations are assigned at the entry lane (odmatrix.flowmatrix not guaranteed whole origin paths)
        Dim allocations As IDictionary(Of IPathAllocation, FlowSet) = BalanceEntryLaneFlows(odMatrix.Paths, odMatrix.FlowMatrix)


        '     subpaths are then derived from path allocations
        PathFlowApplier.ResetFlows(odMatrix)

        '     an extrapolation pass is made for adding remaining potential paths (flows) which are as yet undesignated by the Transyt best guess processes
        PathFlowApplier.ApplyFlows(odMatrix, allocations, index)

        '     where the extrapolation leaves gaps, the cost function is applied in order to predict the most likely scenario
        PathFlowApplier.ReportControlledFlows(odMatrix, index)
    End Sub

    ' internal processing of MX data to balance global flows per link into local allocation at entry lane per path
    Private Shared Function BalanceEntryLaneFlows(ByVal paths As IEnumerable(Of IPathAllocation), ByVal flowMatrix As OdFlowMatrix) As IDictionary(Of IPathAllocation, FlowSet)

        ' Every balancing path must have an entry here; the lookups below throw
        ' KeyNotFoundException otherwise.
        Dim pathLookup As New Dictionary(Of BalancingPath, IPathAllocation) ' relation of balancing path to path
        Dim balancingPaths = CreateBalancingPaths(paths, pathLookup, flowMatrix) ' all balancing paths
        Dim balancers = CreateBalancers(balancingPaths, flowMatrix) ' all balancers

        Call (New BalancingMatrix(balancers, 1000)).Balance()

        Dim allocations As New Dictionary(Of IPathAllocation, FlowSet)
        ' Balancing paths under different vehicle types can map to the same path allocation, so
        ' one FlowSet is created per distinct allocation before any flow is written.
        For Each vehicleType In balancingPaths.Keys
            For Each path In balancingPaths(vehicleType)
                If Not allocations.ContainsKey(pathLookup(path)) Then allocations.Add(pathLookup(path), New FlowSet)
            Next
        Next
        For Each vehicleType In balancingPaths.Keys
            For Each path As BalancingPath In balancingPaths(vehicleType)
                ' Each vehicle type's balanced flow lands in its own slot of the shared FlowSet.
                allocations(pathLookup(path))(vehicleType) = path.Flow
            Next
        Next

        '     create zero value allocation for vehicle types with no option to flow through the path, but are permitted to do so by a lanes ODM (MX_ALLOCATIONS)
        For Each vehicleType In VehicleTypeHelper.AllVehicleTypes()
            For Each pathAllocation In paths
                ' Path allocations already filled by balancing are left alone; ones neither
                ' balanced nor Disabled get no entry at all.
                If Not allocations.ContainsKey(pathAllocation) Then
                    If pathAllocation(vehicleType) = TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled Then
                        allocations.Add(pathAllocation, New FlowSet)
                        allocations(pathAllocation)(vehicleType) = FlowRate.Zero
                    End If
                End If
            Next
        Next
        Return allocations
    End Function

End Class


End Namespace
