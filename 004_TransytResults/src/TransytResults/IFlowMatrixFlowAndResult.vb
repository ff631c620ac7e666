' Declares read-only access, per time segment through ITimeSegmentItem, to one flow matrix
' element's flows for normal traffic, buses, trams and pedestrians, and to the matching journey
' times and distances.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Flows and journey times of a flow matrix element in one time segment.
    ''' </summary>
    Public Interface IFlowMatrixFlowAndResult
        Inherits ITimeSegmentItem

        ReadOnly Property NewNormalStorage As BoolDataItem
        ReadOnly Property NormalFlows As ISchemaEnumerable(Of INormalFlowType)
        ''' <summary>
        ''' Normal, bus and tram flows each come in three forms: a PcuFlowItem, a FlowPcuNode in PCU
        ''' and a FlowNode in vehicles.
        ''' </summary>
        ReadOnly Property NormalFlow As PcuFlowItem
        ReadOnly Property NormalFlowPCU As FlowPcuNode
        ReadOnly Property NormalFlowVeh As FlowNode
        ReadOnly Property BusFlow As PcuFlowItem
        ReadOnly Property BusFlowPCU As FlowPcuNode
        ReadOnly Property BusFlowVeh As FlowNode
        ReadOnly Property TramFlow As PcuFlowItem
        ReadOnly Property TramFlowPCU As FlowPcuNode
        ReadOnly Property TramFlowVeh As FlowNode
        ''' <summary>
        ''' Pedestrian flow has only the FlowPcuNode form, with no PcuFlowItem or vehicle
        ''' counterpart.
        ''' </summary>
        ReadOnly Property PedestrianFlow As FlowPcuNode
        ''' <summary>
        ''' Journey times are SecondMetricItemB values; nothing here says how the average is formed
        ''' from the per-mode times.
        ''' </summary>
        ReadOnly Property AvgJourneyTime As SecondMetricItemB
        ReadOnly Property NormalJourneyTime As SecondMetricItemB
        ReadOnly Property BusJourneyTime As SecondMetricItemB
        ReadOnly Property TramJourneyTime As SecondMetricItemB
        ReadOnly Property PedestrianJourneyTime As SecondMetricItemB
        ''' <summary>
        ''' Distances follow the same order as the journey times: average first, then each mode.
        ''' </summary>
        ReadOnly Property AvgJourneyDist As DistanceNode
        ReadOnly Property NormalJourneyDist As DistanceNode
        ReadOnly Property BusJourneyDist As DistanceNode
        ReadOnly Property TramJourneyDist As DistanceNode
        ReadOnly Property PedestrianJourneyDist As DistanceNode

    End Interface

End Namespace
