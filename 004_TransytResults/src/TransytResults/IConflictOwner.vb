Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Walk-on-red data of a link: its conflicts.
    ''' </summary>
    Public Interface IConflictOwner
        Inherits IModelObject

        ReadOnly Property Conflict As ISchemaEnumerable(Of IConflict2)

    End Interface

End Namespace
