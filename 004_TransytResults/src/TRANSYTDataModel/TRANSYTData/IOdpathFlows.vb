' The flow settings for an origin-destination path: whether the flow type is permitted, how flow
' is allocated and disabled, the amount allocated, and the demand set data group.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes
Imports Framework.FrameworkData


Namespace TRANSYTDataModel.TRANSYTData

  Public Interface IOdpathFlows
    Inherits Core.IModelObject

    ReadOnly Property PermittedFlowType As DataTypes.BoolDataItem

    ReadOnly Property AllocationType As MetaEnumerationAllocationType
    ReadOnly Property DisabledType As TransytResults.DisabledTypeSetting


    ''' <summary>
    ''' The amount can be given as a whole-number percentage or as a fixed flow. The fixed flow
    ''' appears in three forms: a general PCU flow item, a PCU flow node and a vehicle flow node.
    ''' </summary>
    ReadOnly Property Percentage As DataTypes.IntNode
    ReadOnly Property FixedFlow As DataTypes.PcuFlowItem
    ReadOnly Property FixedFlowPCU As DataTypes.FlowPcuNode
    ReadOnly Property FixedFlowVeh As DataTypes.FlowNode
    ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode
  End Interface
End Namespace
