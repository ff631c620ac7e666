' Friend contract that exposes path segments as a schema enumerable of ILink items.
Imports Core
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    Friend Interface IPathSegmentList
        Inherits IModelObject

        ReadOnly Property PathSegment As ISchemaEnumerable(Of ILink)

    End Interface

End Namespace
