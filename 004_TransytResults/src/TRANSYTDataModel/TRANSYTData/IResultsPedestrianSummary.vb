' Pedestrian results for a time segment: saturation, entering flow, saturation flow and green
' time. It also covers delay, queue and gap-accepting flow, plus delay cost and performance index.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes

Namespace TRANSYTDataModel.TRANSYTData

  Public Interface IResultsPedestrianSummary
    Inherits Core.IModelObject


    ReadOnly Property DegreeOfSaturation As DataTypes.DoubleField 'calculated
    ''' <summary>
    ''' Flow values use FlowPcuNode here too, the same type the vehicle result groups use.
    ''' </summary>
    ReadOnly Property CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode 'calculated
    ReadOnly Property CalculatedSatFlow As DataTypes.FlowPcuNode 'calculated
    ReadOnly Property ActualGreen As DataTypes.DoubleField 'calculated
    ''' <summary>
    ''' Mean delay is a VehicleFlowItem, the same type as MeanDelayPerPCU in the vehicle summary and
    ''' stops and delays groups.
    ''' </summary>
    ReadOnly Property MeanDelayPerPCU As DataTypes.VehicleFlowItem 'calculated
    ReadOnly Property MeanMaxQueue As DataTypes.ScalarNode 'calculated
    ReadOnly Property FlowDuringGapAccepting As DataTypes.FlowPcuNode 'calculated
    ReadOnly Property WeightedCostOfDelay As DataTypes.DoubleField
    ReadOnly Property PerformanceIndex As DataTypes.DoubleField
  End Interface
End Namespace
