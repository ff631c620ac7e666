' Contract that wraps stage sequences as a schema enumerable of IStageSequence.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IStageSequences
        Inherits IModelObject

        ReadOnly Property StageSequence As ISchemaEnumerable(Of IStageSequence)

    End Interface

End Namespace
