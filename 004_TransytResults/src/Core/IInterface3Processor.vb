' A contract for refreshing an index from a supplied model object.
Namespace Core
    Friend Interface IInterface3Processor
        Sub RefreshIndex(ByVal modelObject As IModelObject)
    End Interface
End Namespace
