' Flare results for a time segment: whether a flare exists, its components as text, and four
' calculated measures of saturation, queue, capacity and reserve capacity.
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Framework.DataModel
Imports Framework.DataModel.DataModelAttributes

Namespace TRANSYTDataModel.TRANSYTData

  Public Interface IResultsFlare
    Inherits Core.IModelObject


    ReadOnly Property FlarePresent As DataTypes.BoolDataItem
    ''' <summary>
    ''' FlareComponents is a single string, not a collection, so listing the components depends on
    ''' how that string is formatted.
    ''' </summary>
    ReadOnly Property FlareComponents As MetaString


    ReadOnly Property DegreeOfSaturation As DataTypes.DoubleField 'calc
    ReadOnly Property MeanMaxQueue As DataTypes.ScalarNode 'calc
    ReadOnly Property CalculatedCapacity As DataTypes.FlowPcuNode 'calc
    ReadOnly Property PracticalReserveCapacity As DataTypes.DoubleField 'calc
  End Interface
End Namespace
