' One source entry feeding a link. It records the source type and origin, the destination link,
' and cruise timing and speed values. It also holds the profile type and a schema-aware group of
' flow inputs. Data groups let values vary per analysis set and per demand set.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes
Namespace TRANSYTDataModel.TRANSYTData

  ''' <summary>
  ''' Single Entry
  ''' </summary>
  Public Interface ILinkSource
    Inherits Core.IModelObject
    Inherits IHasIndex
    
    ''' <summary>
    ''' SourceType is defined in TransytResults. The three string fields below give the origin as a
    ''' link, a traffic stream or a uniform flow name.
    ''' </summary>
    ReadOnly Property SourceType As TransytResults.SourceTypeProperty

    ReadOnly Property SourceLink As MetaString
    ReadOnly Property SourceTrafficStream As MetaString
    ReadOnly Property SourceUniformFlowName As MetaString
    ReadOnly Property SourceTrafficType As MetaEnumerationSourceTrafficType 'PCU, VEH, and %G

    ReadOnly Property DestinationLink As MetaString
    ''' <summary>
    ''' Cruise travel can be given as a time (CruiseTime) or as a speed (CruiseSpeed), and
    ''' FreeRunningSpeed sits alongside them as a separate speed.
    ''' </summary>
    ReadOnly Property CruiseTime As DataTypes.DoubleField
    ReadOnly Property CruiseSpeed As DataTypes.SpeedNode
    ReadOnly Property FreeRunningSpeed As DataTypes.SpeedNode
    ReadOnly Property StationaryTime As DataTypes.DoubleField

    ReadOnly Property ProfileType As TransytResults.ProfileTypeSetting


    ''' <summary>
    ''' Because Flows is an ISchemaEnumerable, the flow inputs come with a schema element.
    ''' </summary>
    ReadOnly Property Flows As Core.ISchemaEnumerable(Of TransytResults.IFlowInput) 'group of Flow items

    ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem
    ''' <summary>
    ''' Analysis set data is a SimpleDataItem, while demand set data uses the dedicated
    ''' DemandSetNode type.
    ''' </summary>
    ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode
    ReadOnly Property Netcon As TransytResults.ILinkGeometry
  End Interface
End Namespace
