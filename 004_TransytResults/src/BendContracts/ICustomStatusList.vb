' Contract that wraps the custom status entries as a schema enumerable of ICustomStatus items.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types
Namespace BendContracts

    Public Interface ICustomStatusList
        Inherits IModelObject

        ReadOnly Property CustomStatus As ISchemaEnumerable(Of ICustomStatus)

    End Interface

End Namespace
