' Contract that wraps the library stages as a schema enumerable of ILibraryStage.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface ILibraryStages
        Inherits IModelObject

        ReadOnly Property LibraryStage As ISchemaEnumerable(Of ILibraryStage)

    End Interface

End Namespace
