' Contract that wraps a graph's outputs as a schema enumerable of IGraphOutput.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IGraphOutputs
        Inherits IModelObject

        ReadOnly Property Output As ISchemaEnumerable(Of IGraphOutput)

    End Interface

End Namespace
