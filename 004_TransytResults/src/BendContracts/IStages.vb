' Contract that exposes an intersection's stages as an enumerable of IStage.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IStages
        Inherits IModelObject

        ReadOnly Property Stage As ISchemaEnumerable(Of IStage)

    End Interface

End Namespace
