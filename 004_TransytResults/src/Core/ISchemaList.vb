' A generic list paired with a schema element.
Namespace Core

    Public Interface ISchemaList(Of T)
        Inherits System.Collections.Generic.IList(Of T)

        ReadOnly Property Schema() As SchemaModel.SchemaElement

    End Interface

End Namespace
