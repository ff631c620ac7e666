' Contract that exposes demand sets as a schema enumerable of framework demand-set objects.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IDemandSets
        Inherits IModelObject

        ReadOnly Property DemandSet() As ISchemaEnumerable(Of Framework.FrameworkData.IFrameworkDemandSet)

    End Interface

End Namespace
