' Fuel results for a time segment. Consumption and economy are each given for cruise, delay, stops
' and total, eight values in all.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes

Namespace TRANSYTDataModel.TRANSYTData

  Public Interface IResultsFuelConsumption
    Inherits Core.IModelObject


    ''' <summary>
    ''' Fuel consumption calculated using Akcelic
    ''' </summary>
    ReadOnly Property FuelConsumptionCruise As DataTypes.ExtraNode
    ''' <summary>
    ''' Consumption values use ExtraNode and economy values use PlainNode, so the two families of
    ''' results have different node types.
    ''' </summary>
    ReadOnly Property FuelConsumptionDelay As DataTypes.ExtraNode
    ReadOnly Property FuelConsumptionStops As DataTypes.ExtraNode
    ReadOnly Property FuelConsumptionTotal As DataTypes.ExtraNode
    ReadOnly Property FuelEconomyCruise As DataTypes.PlainNode
    ReadOnly Property FuelEconomyDelay As DataTypes.PlainNode
    ReadOnly Property FuelEconomyStops As DataTypes.PlainNode
    ''' <summary>
    ''' Each family reports a total alongside the three parts; nothing in this interface says how
    ''' the total is derived from them.
    ''' </summary>
    ReadOnly Property FuelEconomyTotal As DataTypes.PlainNode
  End Interface
End Namespace
