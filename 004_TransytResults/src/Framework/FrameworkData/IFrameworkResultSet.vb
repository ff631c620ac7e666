' A result set ties one analysis set and one demand set together by their integer indexes, and it
' has a flag that records changed data.
Namespace Framework.FrameworkData
  Public Interface IFrameworkResultSet
    Inherits Core.IModelObject
    Inherits Framework.DataModel.IHasIndex

    ReadOnly Property AnalysisSetIndex As DataTypes.IntNode
    ReadOnly Property DemandSetIndex As DataTypes.IntNode
    ReadOnly Property DataChanged As DataTypes.BoolDataItem
  End Interface
End Namespace
