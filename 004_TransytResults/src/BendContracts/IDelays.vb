' Contract that exposes the delay entries, read by IIntersection.Delays, as an enumerable of
' IDelay.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IDelays
        Inherits IModelObject

        ReadOnly Property Delay As ISchemaEnumerable(Of IDelay)

    End Interface

End Namespace
