' Schema list whose default accessor finds an item by its unique ID string.
Namespace Core

    Public Interface IUniqueIndexed(Of T)
        Inherits ISchemaList(Of T)
        Default ReadOnly Property GetItemByUniqueID(ByVal uniqueId As String) As T

    End Interface

End Namespace
