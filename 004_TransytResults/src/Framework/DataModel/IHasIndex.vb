Namespace Framework.DataModel
  ''' <summary>
  ''' Use this interface when it is preferable/needed to name the property 'Index' instead 
  ''' of 'UniqueIDRatified' or "ID" e.g. List of items which are not used by index.
  ''' </summary>
  Public Interface IHasIndex
    Inherits Core.IModelObject

    ''' <summary>
    ''' Read-only here; this interface does not say how Index is assigned.
    ''' </summary>
    ReadOnly Property Index As DataTypes.ResultIntField
  End Interface
End Namespace
