' A link's full read-only surface. It covers descriptive text, geometry and saturation flows, and
' control-type flags. It also holds sub-objects for modelling, flows, signals, give-way and
' walk-on-red conflicts, sources, flares, lanes and movement settings. Results are exposed as a
' schema-aware sequence of per-time-segment result records.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes

Namespace TRANSYTDataModel.TRANSYTData
  Public Interface ILink
    Inherits Core.IModelObject

    ReadOnly Property Name As MetaString
    ReadOnly Property Description As MetaString
    ReadOnly Property TrafficNode As MetaString
    ReadOnly Property Length As DataTypes.DistanceNode
    ReadOnly Property HasRestrictedFlow As DataTypes.BoolDataItem
    ReadOnly Property UseRR67 As DataTypes.BoolDataItem
    ReadOnly Property SaturationFlow As DataTypes.FlowPcuNode
    ReadOnly Property CellSaturationFlow As DataTypes.FlowPcuNode
    ''' <summary>
    ''' IsSignalControlled and IsGiveWay are separate booleans. Nothing in this interface ties them
    ''' together, so a consumer must not assume that only one of them is set.
    ''' </summary>
    ReadOnly Property IsSignalControlled As DataTypes.BoolDataItem
    ReadOnly Property IsGiveWay As DataTypes.BoolDataItem
    ReadOnly Property TrafficType As TransytResults.LinkTrafficTypeSetting
    ReadOnly Property AllowWalkOnRed As DataTypes.BoolDataItem
    ReadOnly Property IsMinorShared As DataTypes.BoolDataItem
    ''' <summary>
    ''' MajorLink is a string, not an ILink, so it refers to the other link by text. It goes
    ''' together with IsMinorShared above.
    ''' </summary>
    ReadOnly Property MajorLink As MetaString
    ReadOnly Property EnableTrafficTurningOnRed As DataTypes.BoolDataItem
    ReadOnly Property TrafficTurningFlowOnRed As DataTypes.FlowPcuNode
    ReadOnly Property IncludeInTxC As DataTypes.BoolDataItem
    ReadOnly Property FirstDetectorLocation As DataTypes.DistanceNode
    ReadOnly Property Modelling As TransytResults.ILinkTraffic
    ReadOnly Property Flows As TransytResults.IFlowOwner
    ReadOnly Property Signals As TransytResults.ISignalSettings
    ReadOnly Property GiveWayData As TransytResults.IConflictHolder
    ReadOnly Property WalkOnRedData As TransytResults.IConflictOwner
    ReadOnly Property Sources As TransytResults.ILinkSources
    ReadOnly Property Flares As TransytResults.IFlareList
    ReadOnly Property Lanes As TransytResults.ILaneOwner
    ReadOnly Property Netcon As TransytResults.IMovementSettings
    ''' <summary>
    ''' Results is an ISchemaEnumerable. Callers get the ILTSResults items and their schema element
    ''' from the same object.
    ''' </summary>
    ReadOnly Property Results As Core.ISchemaEnumerable(Of ILTSResults)
    ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem
    ''' <summary>
    ''' The analysis set data group is a plain SimpleDataItem. The result set group uses the
    ''' dedicated ResultSetField type.
    ''' </summary>
    ReadOnly Property ResultSetDataGroup As DataTypes.ResultSetField

  End Interface

End Namespace
