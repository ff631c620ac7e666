' Contract that wraps a phase's green periods as a schema enumerable of IGreenPeriod.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IGreenPeriods
        Inherits IModelObject

        ReadOnly Property GreenPeriod As ISchemaEnumerable(Of IGreenPeriod)

    End Interface

End Namespace
