' Contract for one named graph that pairs a single IGraphInput with a set of IGraphOutputs and a
' flag for optimisation runs.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IGraph
        Inherits IModelObject

        ReadOnly Property Name As MetaString
        ReadOnly Property Input As IGraphInput
        ReadOnly Property Outputs As IGraphOutputs
        ReadOnly Property DoOptimisationRuns As BoolDataItem

    End Interface

End Namespace
