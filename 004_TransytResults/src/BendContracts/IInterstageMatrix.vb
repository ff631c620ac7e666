' Contract that exposes the interstage matrix elements as an enumerable of IInterstage.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IInterstageMatrix
        Inherits IModelObject

        ReadOnly Property ISelement As ISchemaEnumerable(Of IInterstage)

    End Interface

End Namespace
