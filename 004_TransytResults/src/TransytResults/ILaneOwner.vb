' Declares how a link exposes its lanes for read-only enumeration.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Lanes of a link.
    ''' </summary>
    Public Interface ILaneOwner
        Inherits IModelObject

        ''' <summary>
        ''' Despite the singular name, this is a schema enumerable of ILane items.
        ''' </summary>
        ReadOnly Property Lane As ISchemaEnumerable(Of ILane)

    End Interface

End Namespace
