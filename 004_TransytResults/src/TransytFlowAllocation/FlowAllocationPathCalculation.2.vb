Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTDataModel.Utilities

Namespace TransytFlowAllocation
Partial Friend Class FlowAllocationPathCalculation

    ''' <summary>
    ''' Allocates the flows of every assignment matrix that calculates itself to its paths by user
    ''' equilibrium over the network's path costs, in each time segment, and writes each path's
    ''' calculated flows and costs into its results for that segment.
    ''' </summary>
    Public Shared Sub CalculateAssignmentFlows(ByVal dataFile As TRANSYT.DataFileNS.DataFileTransyt, ByVal transytData As TRANSYTDATA)
        Dim timings = transytData.Network.NetworkOptions.NetworkTimings
        Dim settings As New ns228.AllocationSettings(New Cpdm.Units.Duration(CDbl(timings.ModelledTimePeriod.Value), Cpdm.Units.Kind.Minutes), New Cpdm.Units.Duration(CDbl(timings.NetworkCycleTime.Value), Cpdm.Units.Kind.Seconds))
        Dim vehicleTypes As New List(Of VehicleType) From {VehicleType.Kind0, VehicleType.Kind1, VehicleType.Kind2}

        For Each matrix As AssignmentMatrix In transytData.Network.AssignmentMatrices.AssignmentMatrixs
            If Not matrix.AutoCalculate.Value Then Continue For
            For timeSegment As Integer = 1 To dataFile.TimeSegmentManager.NumberOfTimeSegments
                Dim network As FlowAllocation2.OdMatrixSet = AllocationNetwork.Factories.NetworkFactory.BuildAllocationWithSides(transytData, timeSegment)
                Dim resolver As New App.WideAreaAllocation.PathResolver(network.PathItems.ToDictionary(Function(item) item.Id), network.ODMatrices.ToDictionary(Function(odMatrix) odMatrix.Id))
                Dim assignment As App.WideAreaAllocation.RouteAssignment = resolver.BuildRouteAssignment(matrix, transytData, timeSegment)
                Dim allocator As New App.WideAreaAllocation.UserEquilibriumAllocator(settings)
                For Each pathCost In allocator.AllocateWithCosts(Nothing, assignment, timeSegment, vehicleTypes)
                    Dim result As TransytResults.IFlowAndResult = DirectCast(pathCost.Key.Path, AssignmentMatrixPathsPath).FlowsAndResultss(timeSegment)
                    Dim pathFlows As FlowAllocation2.FlowSet = pathCost.Value.VehicleFlows
                    result.NormalCalculatedFlowPCU.Value = pathFlows(VehicleType.Kind0).pcu
                    result.NormalCalculatedFlowVeh.Value = pathFlows(VehicleType.Kind0).veh
                    result.BusCalculatedFlowPCU.Value = pathFlows(VehicleType.Kind1).pcu
                    result.BusCalculatedFlowVeh.Value = pathFlows(VehicleType.Kind1).veh
                    result.TramCalculatedFlowPCU.Value = pathFlows(VehicleType.Kind2).pcu
                    result.TramCalculatedFlowVeh.Value = pathFlows(VehicleType.Kind2).veh
                    result.CalculatedTotalFlowPCU.Value = result.NormalCalculatedFlowPCU.Value + result.BusCalculatedFlowPCU.Value + result.TramCalculatedFlowPCU.Value
                    result.CalculatedTotalFlowVeh.Value = ns179.FlowRate2.Add(ns179.FlowRate2.Add(result.NormalCalculatedFlowVeh.Value, result.BusCalculatedFlowVeh.Value), result.TramCalculatedFlowVeh.Value)
                    result.NormalCalculatedCost.Value = CostOf(pathCost.Value, VehicleType.Kind0)
                    result.BusCalculatedCost.Value = CostOf(pathCost.Value, VehicleType.Kind1)
                    result.TramCalculatedCost.Value = CostOf(pathCost.Value, VehicleType.Kind2)
                    result.CalculatedTotalCost.Value = result.NormalCalculatedCost.Value + result.BusCalculatedCost.Value + result.TramCalculatedCost.Value
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' A vehicle type with no cost counts as 0.
    ''' </summary>
    Private Shared Function CostOf(ByVal result As App.WideAreaAllocation.UserEquilibriumAllocator.PathCostResult, ByVal vehicleType As VehicleType) As Double
        If result.Costs.ContainsKey(vehicleType) Then Return result.Costs(vehicleType)
        Return 0.0
    End Function

End Class
End Namespace
