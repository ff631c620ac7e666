' One set of results for a single time segment. AttTimesegment identifies the segment, and nine
' read-only result groups split the values by topic, from vehicle and pedestrian summaries to
' advanced diagnostics.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes

Namespace TRANSYTDataModel.TRANSYTData

  Public Interface ILTSResults
    Inherits Core.IModelObject

    ReadOnly Property AttTimesegment As DataTypes.ReportedIntField 'incremental index

    ''' <summary>
    ''' Each group is its own model object interface, so a consumer takes the group it needs instead
    ''' of one flat list of fields.
    ''' </summary>
    ReadOnly Property VehicleSummary As IResultsVehicleSummary
    ReadOnly Property PedestrianSummary As IResultsPedestrianSummary
    ReadOnly Property FlowsAndSignals As IResultsFlowsAndSignals
    ReadOnly Property StopsAndDelays As IResultsStopsAndDelays
    ReadOnly Property QueuesAndBlocking As IResultsQueuesAndBlocking
    ReadOnly Property FuelConsumption As IResultsFuelConsumption
    ReadOnly Property JourneyTimes As IResultsJourneyTimes
    ReadOnly Property Flare As IResultsFlare
    ReadOnly Property Advanced As IResultsAdvanced

  End Interface
End Namespace
