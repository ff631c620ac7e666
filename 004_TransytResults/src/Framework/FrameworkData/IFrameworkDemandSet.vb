' A demand set is an indexed model object. It has identity and naming fields, optional composition
' from other demand sets, a start time, and lock, auto-run and colour settings.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes

Namespace Framework.FrameworkData
  Public Interface IFrameworkDemandSet
    Inherits Core.IModelObject
    Inherits IHasIndex


    ReadOnly Property ID As MetaUniqueID
    ReadOnly Property Name As MetaString
    ReadOnly Property ScenarioName As MetaString
    ReadOnly Property TimePeriodName As MetaString
    ReadOnly Property Description As MetaString

    ''' <summary>
    ''' Composite works with DemandSets. DemandSets is a comma-separated value list, so a composite
    ''' set refers to its parts as text entries rather than object references.
    ''' </summary>
    ReadOnly Property Composite As DataTypes.BoolDataItem
    ReadOnly Property DemandSets As MetaCSV

    ReadOnly Property StartTime As DataTypes.DateTimeNode

    ReadOnly Property Locked As DataTypes.BoolDataItem
    ReadOnly Property RunAutomatically As DataTypes.BoolDataItem
    ReadOnly Property Colour As DataTypes.ColourDataItem

  End Interface
End Namespace
