' Stop and delay results for a time segment: mean cruise time, a level-of-service string, and mean
' delay. Uniform, random plus oversaturation, and total delay are each given, and so are uniform,
' random and total stops. Delay and stops each have an unweighted and a weighted cost.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes

Namespace TRANSYTDataModel.TRANSYTData

  Public Interface IResultsStopsAndDelays
    Inherits Core.IModelObject


    ReadOnly Property MeanCruiseTimePerPCU As DataTypes.DoubleField 'calculated

    ''' <summary>
    ''' SignalledLoS is a MetaString, so it holds text rather than a number.
    ''' </summary>
    ReadOnly Property SignalledLoS As MetaString

    ReadOnly Property MeanDelayPerPCU As DataTypes.VehicleFlowItem 'calculated
    ''' <summary>
    ''' The three delay parts are NestedMeasureNode values, while the three stop parts below are
    ''' plain doubles, so the two are read differently.
    ''' </summary>
    ReadOnly Property UniformDelay As DataTypes.NestedMeasureNode 'calculated
    ReadOnly Property RandomPlusOversatDelay As DataTypes.NestedMeasureNode 'calculated
    ReadOnly Property TotalDelay As DataTypes.NestedMeasureNode 'calculated
    ReadOnly Property UnweightedCostOfDelay As DataTypes.DoubleField 'calculated
    ReadOnly Property WeightedCostOfDelay As DataTypes.DoubleField 'calculated
    ReadOnly Property MeanStopsPerPCU As DataTypes.DoubleField 'calculated
    ReadOnly Property UniformStops As DataTypes.DoubleField 'calculated
    ReadOnly Property RandomStops As DataTypes.DoubleField 'calculated
    ReadOnly Property TotalStops As DataTypes.DoubleField 'calculated
    ''' <summary>
    ''' Each cost comes as an unweighted and a weighted pair, the same pattern as the delay costs
    ''' above.
    ''' </summary>
    ReadOnly Property UnweightedCostOfStops As DataTypes.DoubleField 'calculated
    ReadOnly Property WeightedCostOfStops As DataTypes.DoubleField 'calculated
  End Interface
End Namespace
