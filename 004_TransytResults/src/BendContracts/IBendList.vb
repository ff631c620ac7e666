' Contract that exposes a schema enumerable of indexed bends, each of which carries one vector
' position.
Imports Core
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IBendList
        Inherits IModelObject

        ReadOnly Property Bend As ISchemaEnumerable(Of IIndexedBend)

    End Interface

End Namespace
