' Contract that exposes an intersection's phases as an enumerable of IPhase.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IPhases
        Inherits IModelObject

        ReadOnly Property Phase As ISchemaEnumerable(Of IPhase)

    End Interface

End Namespace
