' An analysis set is an indexed model object. It carries an ID, a name and a description, and it
' can choose a specific demand set. It also has report, lock and colour settings.
Namespace Framework.FrameworkData
  Public Interface IFrameworkAnalysisSet
    Inherits Core.IModelObject
    Inherits Framework.DataModel.IHasIndex

    ReadOnly Property ID As Framework.DataModel.Types.MetaUniqueID
    ReadOnly Property Name As Framework.DataModel.Types.MetaString
    ReadOnly Property Description As Framework.DataModel.Types.MetaString
    ''' <summary>
    ''' When this flag is set, the DemandSet property below names the demand set to use. The name is
    ''' held as a string, not as an object reference.
    ''' </summary>
    ReadOnly Property UseSpecificDemandSet As DataTypes.BoolDataItem
    ReadOnly Property DemandSet As Framework.DataModel.Types.MetaString
    ReadOnly Property IncludeInReport As DataTypes.BoolDataItem
    ReadOnly Property Locked As DataTypes.BoolDataItem
    ReadOnly Property Colour As DataTypes.ColourDataItem
  End Interface
End Namespace
