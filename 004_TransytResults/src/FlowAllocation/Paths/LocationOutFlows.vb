' Adds up the flow leaving one origin-destination matrix location and writes it into that
' location's per-time-period results. SetFlow adds incoming FlowSets to the running total, Clear
' starts a new empty set, and SetIndex copies the per-vehicle-type and total out flows into the
' result chosen by the index.
Imports TransytFlowAllocation.LocalAllocation
Imports TransytFlowAllocation.AllocationNetwork

Namespace FlowAllocation.Paths
Public Class LocationOutFlows
    Implements IFlowAllocation

    Public ReadOnly Property Flow As FlowAllocation.Paths.FlowSet Implements IFlowAllocation.Flow
        Get
            Return _flow
        End Get
    End Property
    ''' <summary>
    ''' Running sum of out flows; only Clear resets it.
    ''' </summary>
    Private _flow As FlowSet

    Private _location As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation

    Public Sub New(ByVal locationIn As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation)
        If locationIn Is Nothing Then Throw New ArgumentNullException("locationIn")
        _location = locationIn
    End Sub

    Public Sub SetFlow(flowIn As FlowAllocation.Paths.FlowSet) Implements FlowAllocation.Paths.IFlowAllocation.SetFlow
        _flow = FlowSet.Combine(_flow, flowIn)

    End Sub

    Public Sub Clear() Implements FlowAllocation.Paths.IFlowAllocation.Clear
        _flow = New FlowSet

    End Sub
    ''' <summary>
    ''' The index selects the time-period result through GetFlowsAndResultsAt. All four kinds are written first,
    ''' then the totals from TotalFlow.
    ''' </summary>
    Public Sub SetIndex(index As Integer) Implements FlowAllocation.Paths.IFlowAllocation.SetIndex
        Dim results As TransytResults.FlowResults = _location.GetFlowsAndResultsAt(index)
        results.SetFlowOut(TRANSYTDataModel.Utilities.VehicleType.Kind0, _flow(TRANSYTDataModel.Utilities.VehicleType.Kind0))
        results.SetFlowOut(TRANSYTDataModel.Utilities.VehicleType.Kind1, _flow(TRANSYTDataModel.Utilities.VehicleType.Kind1))
        results.SetFlowOut(TRANSYTDataModel.Utilities.VehicleType.Kind2, _flow(TRANSYTDataModel.Utilities.VehicleType.Kind2))
        results.SetFlowOut(TRANSYTDataModel.Utilities.VehicleType.Kind3, _flow(TRANSYTDataModel.Utilities.VehicleType.Kind3))
        ' Totals come from the FlowSet's own TotalFlow in pcu and vehicles, not from the four
        ' per-type values just written.
        results.TotalFlowOutPCU.Value = _flow.TotalFlow.pcu
        results.TotalFlowOutVeh.Value = _flow.TotalFlow.veh

    End Sub
End Class
End Namespace
