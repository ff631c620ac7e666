' Contract that exposes all graphs as an enumerable of IGraph.
Imports Core
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IGraphs
        Inherits IModelObject

        ReadOnly Property Graph As ISchemaEnumerable(Of IGraph)

    End Interface

End Namespace
