' Journey results for a time segment: distance travelled, time spent, mean journey speed, journey
' time per PCU and route journey time.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes

Namespace TRANSYTDataModel.TRANSYTData

  Public Interface IResultsJourneyTimes
    Inherits Core.IModelObject
   
   
    ReadOnly Property DistanceTravelled As DataTypes.DoubleField
    ReadOnly Property TimeSpent As DataTypes.DoubleField
    ''' <summary>
    ''' Speed uses a SpeedNode; the other four values are plain doubles.
    ''' </summary>
    ReadOnly Property MeanJourneySpeed As DataTypes.SpeedNode
    ReadOnly Property JourneyTimePerPCU As DataTypes.DoubleField
    ReadOnly Property RouteJourneyTime As DataTypes.DoubleField
  End Interface
End Namespace
