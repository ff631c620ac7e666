' Friend contract for demand flows tagged with an AttTimesegment field. Total, normal, bus and
' tram flows each appear twice, once as a FlowPcuNode and once as a FlowNode in vehicles, and a
' demand-set data-group node ties the record to a demand set.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    Friend Interface IDemandFlows
        Inherits IModelObject

        ReadOnly Property AttTimesegment As ReportedIntField
        ReadOnly Property TotalFlowPCU As FlowPcuNode
        ReadOnly Property TotalFlowVeh As FlowNode
        ReadOnly Property NormalFlowPCU As FlowPcuNode
        ReadOnly Property NormalFlowVeh As FlowNode
        ReadOnly Property BusFlowPCU As FlowPcuNode
        ReadOnly Property BusFlowVeh As FlowNode
        ReadOnly Property TramFlowPCU As FlowPcuNode
        ReadOnly Property TramFlowVeh As FlowNode
        ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode

    End Interface

End Namespace
