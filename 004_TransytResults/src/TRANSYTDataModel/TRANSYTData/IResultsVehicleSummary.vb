' Headline vehicle results for a time segment: level of service, saturation, reserve capacity,
' flows, green time, delay, queue, storage use, weighted costs and performance index.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes

Namespace TRANSYTDataModel.TRANSYTData

  Public Interface IResultsVehicleSummary
    Inherits Core.IModelObject


    ReadOnly Property SignalledLoS As MetaString
    ''' <summary>
    ''' These members share names and types with members of the detailed groups, such as
    ''' DegreeOfSaturation in flows and signals, but they are separate properties of this interface.
    ''' </summary>
    ReadOnly Property DegreeOfSaturation As DataTypes.DoubleField 'calculated
    ReadOnly Property PracticalReserveCapacity As DataTypes.DoubleField 'calculated
    ReadOnly Property CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode 'calculated
    ReadOnly Property CalculatedSatFlow As DataTypes.FlowPcuNode 'calculated
    ReadOnly Property ActualGreen As DataTypes.DoubleField 'calculated
    ReadOnly Property MeanDelayPerPCU As DataTypes.VehicleFlowItem 'calculated
    ReadOnly Property MeanMaxQueue As DataTypes.ScalarNode 'calculated
    ReadOnly Property UtilisedStorage As DataTypes.DoubleField
    ReadOnly Property WeightedCostOfDelay As DataTypes.DoubleField
    ''' <summary>
    ''' Only weighted costs appear here; the unweighted costs are in the stops and delays group.
    ''' </summary>
    ReadOnly Property WeightedCostOfStops As DataTypes.DoubleField
    ReadOnly Property PerformanceIndex As DataTypes.DoubleField
  End Interface
End Namespace
