' A bend is an indexed model object whose only property is a vector position.
Namespace TRANSYTDataModel.TRANSYTData
  Public Interface IBend
    Inherits Core.IModelObject
    Inherits Framework.DataModel.IHasIndex

    ReadOnly Property Position As Framework.DataModel.Types.MetaVector
  End Interface
End Namespace
