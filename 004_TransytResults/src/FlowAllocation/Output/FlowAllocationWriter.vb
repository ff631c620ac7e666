' Runs a user-equilibrium allocation of one OD matrix's route assignment, writes each assigned
' path's flows and costs into that path's flow results, then carries the same flows onto the OD
' matrix. Each assigned path's flow set is paired with at most one OD matrix path that has the
' same origin and destination ids. The pairs go through PathFlowApplier as reset, apply, then
' controlled flows, in the order FlowAllocator.AllocateFlows also uses. The matrix and path items
' are kept in shared fields, so each call replaces what the previous call stored.
Imports FlowAllocation.Paths
Imports App.WideAreaAllocation

Namespace FlowAllocation.Output
    Class FlowAllocationWriter

        ''' <summary>
        ''' Shared, so a call overwrites the path items stored by any earlier call.
        ''' </summary>
        Private Shared _pathItems As Dictionary(Of String, TransytFlowAllocation.AllocationNetwork.ODMatrixPathItem)
        Private Shared _odMatrices As Dictionary(Of String, TransytFlowAllocation.AllocationNetwork.ODMatrix)

        ''' <summary>
        ''' Allocates the flows of an OD matrix according to path costs
        ''' </summary>
        Public Shared Sub Allocate(odMatrix As TransytFlowAllocation.AllocationNetwork.ODMatrix, assignment As RouteAssignment, index As Integer, pathItems As Dictionary(Of String, TransytFlowAllocation.AllocationNetwork.ODMatrixPathItem), settings As FlowAllocation.AllocationSettings, worker As ProgressReporting.IWorkerBase)

            _pathItems = pathItems
            ' Holds only the matrix of the current call, keyed by its id.
            _odMatrices = New Dictionary(Of String, TransytFlowAllocation.AllocationNetwork.ODMatrix) From {{odMatrix.Id, odMatrix}}

            Dim allocator As New UserEquilibriumAllocator(settings)

            ' Only these three vehicle kinds are allocated and read back below; Kind3 is never
            ' requested.
            Dim vehicleTypes As New List(Of TRANSYTDataModel.Utilities.VehicleType) From {TRANSYTDataModel.Utilities.VehicleType.Kind0, _
                                                            TRANSYTDataModel.Utilities.VehicleType.Kind1, _
                                                            TRANSYTDataModel.Utilities.VehicleType.Kind2}

            allocator.Allocate(worker, assignment, index, vehicleTypes)

            ' These path costs supply every value written into the flow results and every flow set
            ' paired with a matrix path.
            Dim pathCosts As IDictionary(Of AssignedPath, UserEquilibriumAllocator.PathCostResult) = allocator.AllocateWithCosts(worker, assignment, index, vehicleTypes)

            For Each pathCost As KeyValuePair(Of AssignedPath, UserEquilibriumAllocator.PathCostResult) In pathCosts

                ' Every flow result of an assigned path gets the same values, taken from that
                ' path's single cost result.
                For Each flowResult As TransytResults.IFlowAndResult In pathCost.Key.Path.FlowsAndResults

                    flowResult.NormalCalculatedFlowPCU.Value = pathCost.Value.VehicleFlows(TRANSYTDataModel.Utilities.VehicleType.Kind0).pcu
                    flowResult.NormalCalculatedFlowVeh.Value = pathCost.Value.VehicleFlows(TRANSYTDataModel.Utilities.VehicleType.Kind0).veh
                    flowResult.BusCalculatedFlowPCU.Value = pathCost.Value.VehicleFlows(TRANSYTDataModel.Utilities.VehicleType.Kind1).pcu
                    flowResult.BusCalculatedFlowVeh.Value = pathCost.Value.VehicleFlows(TRANSYTDataModel.Utilities.VehicleType.Kind1).veh
                    flowResult.TramCalculatedFlowPCU.Value = pathCost.Value.VehicleFlows(TRANSYTDataModel.Utilities.VehicleType.Kind2).pcu
                    flowResult.TramCalculatedFlowVeh.Value = pathCost.Value.VehicleFlows(TRANSYTDataModel.Utilities.VehicleType.Kind2).veh

                    ' Totals are sums of the three kinds just written: 400 normal, 20 bus and 0
                    ' tram pcu give 420 pcu.
                    flowResult.CalculatedTotalFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Add(FrameworkModelUnits.Flow.UnitFlowPCU.Add(flowResult.NormalCalculatedFlowPCU.Value, flowResult.BusCalculatedFlowPCU.Value), flowResult.TramCalculatedFlowPCU.Value)
                    flowResult.CalculatedTotalFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Add(Cpdm.Units.VehicleFlowRate.Add(flowResult.NormalCalculatedFlowVeh.Value, flowResult.BusCalculatedFlowVeh.Value), flowResult.TramCalculatedFlowVeh.Value)

                    ' A kind with no cost entry gets 0.0, so the total cost below always adds
                    ' three defined values.
                    If pathCost.Value.Costs.ContainsKey(TRANSYTDataModel.Utilities.VehicleType.Kind0) Then
                        flowResult.NormalCalculatedCost.Value = pathCost.Value.Costs(TRANSYTDataModel.Utilities.VehicleType.Kind0)
                    Else
                        flowResult.NormalCalculatedCost.Value = 0.0
                    End If
                    If pathCost.Value.Costs.ContainsKey(TRANSYTDataModel.Utilities.VehicleType.Kind1) Then
                        flowResult.BusCalculatedCost.Value = pathCost.Value.Costs(TRANSYTDataModel.Utilities.VehicleType.Kind1)
                    Else
                        flowResult.BusCalculatedCost.Value = 0.0
                    End If
                    If pathCost.Value.Costs.ContainsKey(TRANSYTDataModel.Utilities.VehicleType.Kind2) Then
                        flowResult.TramCalculatedCost.Value = pathCost.Value.Costs(TRANSYTDataModel.Utilities.VehicleType.Kind2)
                    Else
                        flowResult.TramCalculatedCost.Value = 0.0
                    End If
                    flowResult.CalculatedTotalCost.Value = flowResult.NormalCalculatedCost.Value + flowResult.BusCalculatedCost.Value + flowResult.TramCalculatedCost.Value
                Next
            Next

            ' Match each OD matrix path with the flows of an assigned path between the same locations
            Dim pathFlows As New Dictionary(Of IPathAllocation, FlowSet)
            ' Pairing follows the enumeration order of the cost results and then of the matrix
            ' paths.
            Dim paths As ICollection(Of IPathAllocation) = odMatrix.Paths

            For Each pathCost As KeyValuePair(Of AssignedPath, UserEquilibriumAllocator.PathCostResult) In pathCosts

                For Each pathAllocation As IPathAllocation In paths

                    ' A matrix path takes at most one flow set and a flow set goes to at most one
                    ' matrix path: with assigned flows F1 and F2 and matrix paths P1 and P2 all
                    ' from A to B, F1 goes to P1, P2 is skipped because F1 is already used, F1's
                    ' pairing blocks F2 from P1, and F2 then goes to P2.
                    If pathAllocation.Origin.Id.Equals(pathCost.Key.Origin.Id) And pathAllocation.Destination.Id.Equals(pathCost.Key.Destination.Id) And Not pathFlows.ContainsValue(pathCost.Value.VehicleFlows) And Not pathFlows.ContainsKey(pathAllocation) Then

                        pathFlows.Add(pathAllocation, pathCost.Value.VehicleFlows)
                    End If
                Next
            Next

            ' On cancellation the flow results above keep their new values, but the OD matrix is
            ' left untouched; otherwise the reset clears every path first, so matrix paths without
            ' a pair end with no flow, and controlled flows are reported last because they
            ' subtract upstream flows from the applied totals.
            If Not worker.CancellationPending Then

                ' Set flows to zero
                FlowAllocation.Apply.PathFlowApplier.ResetFlows(odMatrix)
                ' Apply the calculated flows to the matched paths
                FlowAllocation.Apply.PathFlowApplier.ApplyFlows(odMatrix, pathFlows, index)
                ' Add controlled uniform flows
                FlowAllocation.Apply.PathFlowApplier.ReportControlledFlows(odMatrix, index)

            End If
        End Sub
    End Class
End Namespace
