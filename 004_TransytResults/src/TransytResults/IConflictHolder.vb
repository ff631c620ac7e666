Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Give-way data of a link: its conflicts.
    ''' </summary>
    Public Interface IConflictHolder
        Inherits IModelObject

        ReadOnly Property Conflict As ISchemaEnumerable(Of IConflict)

    End Interface

End Namespace
