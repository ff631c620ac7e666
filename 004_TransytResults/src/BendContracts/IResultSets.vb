' Contract that exposes result sets as a schema enumerable of framework result-set objects.
Imports Core
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IResultSets
        Inherits IModelObject

        ReadOnly Property ResultSet() As ISchemaEnumerable(Of Framework.FrameworkData.IFrameworkResultSet)

    End Interface

End Namespace
