' Contract that exposes the intergreen matrix elements as an enumerable of IIntergreen.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IIntergreenMatrix
        Inherits IModelObject

        ReadOnly Property IGelement As ISchemaEnumerable(Of IIntergreen)

    End Interface

End Namespace
