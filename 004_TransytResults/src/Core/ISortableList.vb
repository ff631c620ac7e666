' A schema-enumerable list with a default index accessor and a property returning a List(Of T) in
' sorted order.
Namespace Core

    Public Interface ISortableList(Of T)
        Inherits Generic.IList(Of T), ISchemaEnumerable(Of T)

        Default ReadOnly Property GetItemByIndex(ByVal index As Integer) As T
        ReadOnly Property ToSortedList() As Generic.List(Of T)
    End Interface

End Namespace
