Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Flow of one time segment: total flow in cars, PCU and vehicles, with the PCU factor.
    ''' </summary>
    Public Interface IFlowInput
        Inherits ITimeSegmentItem

        ReadOnly Property TotalFlow As PcuFlowItem
        ReadOnly Property TotalFlowPCU As FlowPcuNode
        ReadOnly Property TotalFlowVeh As FlowNode
        ReadOnly Property PCUFactor As DoubleField

    End Interface

End Namespace
