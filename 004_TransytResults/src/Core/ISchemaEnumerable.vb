' A covariant sequence that also exposes a schema element. Because T is Out, a sequence of a
' derived type can be used as a sequence of its base type.
Namespace Core
  Public Interface ISchemaEnumerable(Of Out T)
    Inherits System.Collections.Generic.IEnumerable(Of T)

    ReadOnly Property Schema As SchemaModel.SchemaElement
  End Interface
End Namespace
