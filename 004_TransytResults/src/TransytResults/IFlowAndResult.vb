' Declares one time segment's calculated flows and costs for an assignment path. It builds on
' ITimeSegmentItem rather than on IModelObject directly.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Calculated flows and costs of an assignment path in one time segment.
    ''' </summary>
    Public Interface IFlowAndResult
        Inherits ITimeSegmentItem

        ''' <summary>
        ''' Each vehicle kind gives a flow in PCU, a flow in vehicles and a cost, and the totals
        ''' below repeat that pattern. Costs are plain doubles.
        ''' </summary>
        ReadOnly Property NormalCalculatedFlowPCU As FlowPcuNode
        ReadOnly Property NormalCalculatedFlowVeh As FlowNode
        ReadOnly Property BusCalculatedFlowPCU As FlowPcuNode
        ReadOnly Property BusCalculatedFlowVeh As FlowNode
        ReadOnly Property TramCalculatedFlowPCU As FlowPcuNode
        ReadOnly Property TramCalculatedFlowVeh As FlowNode
        ReadOnly Property NormalCalculatedCost As DoubleField
        ReadOnly Property BusCalculatedCost As DoubleField
        ReadOnly Property TramCalculatedCost As DoubleField
        ReadOnly Property CalculatedTotalFlowPCU As FlowPcuNode
        ReadOnly Property CalculatedTotalFlowVeh As FlowNode
        ReadOnly Property CalculatedTotalCost As DoubleField

    End Interface

End Namespace
