' Keeps an ordered list of membership items under one schema element and parent model object, and
' serves both as the typed list and as the untyped IList the model exposes. Each add path (Add,
' Insert, IList_Add, IList_Insert) refuses an item already flagged as in a collection, hooks the
' item's change event, sets the flag and raises an ItemAddedChange. DetachItem undoes those three
' steps and raises an ItemRemovedChange. Member change events are re-raised from the collection,
' so one listener on it hears every member. The indexer setters refuse writes, and Clear,
' RemoveAt, Remove and Dispose dispose each item they drop.
Imports System.IO
Imports System.Xml

Imports SchemaModel

Namespace Core

    ''' <summary>
    ''' T is bound to IMembershipItem so the collection can read and set IsInCollection, hook
    ''' DataChangedEvent and dispose the items it removes.
    ''' </summary>
    Friend Class CollectionNode(Of T As IMembershipItem)
        Implements ISchemaEnumerable(Of T), ISchemaList(Of T), IModelObject, IList

        ''' <summary>
        ''' The only store; every interface member reads or changes this list, and its order is the
        ''' order WriteText emits.
        ''' </summary>
        Private _items As New List(Of T)
        Private _parent As IModelObject = Nothing
        ''' <summary>
        ''' Describes one member element: its Name is the XML element selected when loading and the
        ''' tag written around the items.
        ''' </summary>
        Private _schema As SchemaElement = Nothing
        ''' <summary>
        ''' Set by the first Dispose call; later calls find it True and skip Clear.
        ''' </summary>
        Private _isDisposed As Boolean

        ''' <summary>
        ''' Raised for the collection's own adds and removals, and re-raised with the original
        ''' sender for every change a member reports.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IModelObject.DataChangedEvent

        Public ReadOnly Property Parent As IModelObject Implements IModelObject.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema, ISchemaEnumerable(Of T).Schema, ISchemaList(Of T).Schema
            Get
                Return _schema
            End Get
        End Property

        ''' <summary>
        ''' The member schema is looked up by name among the parent schema's children, so parentIn
        ''' must already carry its schema.
        ''' </summary>
        Public Sub New(parentIn As IModelObject, childNameIn As String)
            _parent = parentIn
            _schema = parentIn.Schema.Children(childNameIn)
        End Sub

        Public Sub New(parentIn As IModelObject, schemaIn As SchemaElement)
            _parent = parentIn
            _schema = schemaIn
        End Sub

        ''' <summary>
        ''' The membership check comes before any change, so a rejected item and its flag stay as
        ''' they were; the event's sender is the item's Parent, not this collection.
        ''' </summary>
        Public Sub Add(item As T) Implements ICollection(Of T).Add
            If item.IsInCollection Then
                Throw New Exception("This Item is already in a collection - you must remove it from its current collection before adding it to a new one!")
            End If
            _items.Add(item)
            AddHandler item.DataChangedEvent, AddressOf OnItemDataChanged
            item.IsInCollection = True
            RaiseEvent DataChangedEvent(item.Parent, New ItemAddedChange(Of T)(item))
        End Sub

        Public Sub Clear() Implements ICollection(Of T).Clear
            ' Iterates over a copy because each Remove deletes from _items; clearing also disposes
            ' every item, unlike RemoveItem.
            For Each item As T In New List(Of T)(_items)
                Remove(item)
            Next
        End Sub

        Private Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains
            Return _items.Contains(item)
        End Function

        Private Sub CopyTo(array As T(), arrayIndex As Integer) Implements ICollection(Of T).CopyTo
            _items.CopyTo(array, arrayIndex)
        End Sub

        Private ReadOnly Property Count As Integer Implements ICollection(Of T).Count
            Get
                Return _items.Count
            End Get
        End Property

        Private ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Detaches first and disposes second, so removal listeners still see a live item; it
        ''' returns True or throws, because DetachItem throws when the item is absent.
        ''' </summary>
        Private Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
            Dim removed As Boolean = DetachItem(item)
            item.Dispose()
            Return removed
        End Function

        ''' <summary>
        ''' Detaches without disposing, so the caller keeps a usable item that can then be added to
        ''' another collection.
        ''' </summary>
        Public Function RemoveItem(item As T) As Boolean
            Return DetachItem(item)
        End Function

        ''' <summary>
        ''' Shared by Remove and RemoveItem; resetting IsInCollection is what lets the item pass the
        ''' guard in Add or Insert later.
        ''' </summary>
        Private Function DetachItem(item As T) As Boolean
            If Not _items.Remove(item) Then
                Throw New Exception("Error, Unable to remove item from collection, it is not in the collection?")
            End If
            RemoveHandler item.DataChangedEvent, AddressOf OnItemDataChanged
            item.IsInCollection = False
            RaiseEvent DataChangedEvent(item.Parent, New ItemRemovedChange(Of T)(item))
            Return True
        End Function

        Private Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function IndexOf(item As T) As Integer Implements IList(Of T).IndexOf
            Return _items.IndexOf(item)
        End Function

        ''' <summary>
        ''' Same guard and steps as Add, except that it throws NotSupportedException and places the
        ''' item at index instead of at the end.
        ''' </summary>
        Private Sub Insert(index As Integer, item As T) Implements IList(Of T).Insert
            If item.IsInCollection Then
                Throw New NotSupportedException("This Item is already in a collection - you must remove it from its current collection before adding it to a new one!")
            End If
            _items.Insert(index, item)
            AddHandler item.DataChangedEvent, AddressOf OnItemDataChanged
            item.IsInCollection = True
            RaiseEvent DataChangedEvent(item.Parent, New ItemAddedChange(Of T)(item))
        End Sub

        Default Public Property Item(index As Integer) As T Implements IList(Of T).Item
            Get
                Return _items(index)
            End Get
            Set(value As T)
                ' Replacing an entry in place would drop the old item without unhooking,
                ' unflagging or disposing it.
                Throw New NotSupportedException("This operation is not supported as it could remove items without properly deleting them.")
            End Set
        End Property

        ''' <summary>
        ''' The item is read before anything changes, so an out-of-range index fails with the
        ''' collection untouched.
        ''' </summary>
        Private Sub RemoveAt(index As Integer) Implements IList(Of T).RemoveAt
            Dim item As T = _items(index)
            Remove(item)
        End Sub

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' The untyped interface offers no array copy or synchronisation; copying works only
        ''' through the typed CopyTo.
        ''' </summary>
        Private Sub ICollection_CopyTo(array As Array, index As Integer) Implements ICollection.CopyTo
            Throw New NotSupportedException("Not supported")
        End Sub

        Private ReadOnly Property ICollection_Count As Integer Implements ICollection.Count
            Get
                Return Me.Count
            End Get
        End Property

        Private ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                Throw New NotSupportedException("Not supported")
            End Get
        End Property

        Private ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
            Get
                Throw New NotSupportedException("Not supported")
            End Get
        End Property

        ''' <summary>
        ''' Add always appends, so Count - 1 is the new item's index, as IList.Add expects; a value
        ''' that cannot convert to T fails in CType before the list changes.
        ''' </summary>
        Private Function IList_Add(value As Object) As Integer Implements IList.Add
            Add(CType(value, T))
            Return _items.Count - 1
        End Function

        Private Sub IList_Clear() Implements IList.Clear
            Clear()
        End Sub

        Private Function IList_Contains(value As Object) As Boolean Implements IList.Contains
            Return Contains(CType(value, T))
        End Function

        Private Function IList_IndexOf(value As Object) As Integer Implements IList.IndexOf
            Return IndexOf(CType(value, T))
        End Function

        Private Sub IList_Insert(index As Integer, value As Object) Implements IList.Insert
            Insert(index, CType(value, T))
        End Sub

        Private ReadOnly Property IsFixedSize As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property IList_IsReadOnly As Boolean Implements IList.IsReadOnly
            Get
                Return False
            End Get
        End Property

        Private Property IList_Item(index As Integer) As Object Implements IList.Item
            Get
                Return Me(index)
            End Get
            Set(value As Object)
                ' Blocked for the same reason as the typed setter.
                Throw New NotSupportedException("This operation is not supported as it could remove items without properly deleting them.")
            End Set
        End Property

        Private Sub IList_Remove(value As Object) Implements IList.Remove
            Remove(CType(value, T))
        End Sub

        Private Sub IList_RemoveAt(index As Integer) Implements IList.RemoveAt
            RemoveAt(index)
        End Sub

        ''' <summary>
        ''' The handler each add path subscribes and DetachItem unsubscribes; it passes the member's
        ''' sender and args on unchanged.
        ''' </summary>
        Private Sub OnItemDataChanged(node As IHierarchyNode, args As IDataChangeArgs)
            RaiseEvent DataChangedEvent(node, args)
        End Sub

        ''' <summary>
        ''' Reads from XML rather than writing to it: it clears and disposes the current items, then
        ''' builds one T per child element named after the schema. Each T comes from reflection with
        ''' the arguments (Parent, False), so T needs a public constructor taking those two, and it
        ''' receives the collection's parent rather than the collection. Each item is filled from
        ''' its element before Add, so the added event sees complete data.
        ''' </summary>
        Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml
            Clear()
            Dim itemType As Type = Me.GetType().GetGenericArguments()(0)
            For Each childNode As XmlNode In xmlNode.SelectNodes(Schema.Name)
                Dim item As T = CType(Activator.CreateInstance(itemType, New Object() {Parent, False}), T)
                item.WriteXml(childNode)
                Add(item)
            Next
        End Sub

        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            ' Wraps the members' text in open and close tags of the schema name, e.g. <Link> and
            ' </Link> around the items for a schema named Link.
            writer.WriteLine(String.Format("<{0}>", Schema.Name))
            For Each item As T In _items
                item.WriteText(writer)
            Next
            writer.WriteLine(String.Format("</{0}>", Schema.Name))
        End Sub

        Public Sub AddChild(child As IHierarchyNode) Implements IModelObject.AddChild
            Throw New NotSupportedException()
        End Sub

        Public Function Merge(other As IModelObject) As IModelObject Implements IModelObject.Merge
            Throw New NotSupportedException()
        End Function

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' Clear disposes each member, so disposing the collection disposes every item still in it.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _isDisposed Then
                If disposing Then
                    Clear()
                End If
            End If
            _isDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Carries two read-only flags that are fixed when the attribute is applied; the constructor's
    ''' summary gives the meaningful pairs.
    ''' </summary>
    Friend Class CollectionItemAttribute
        Inherits Attribute

        Public ReadOnly IsCollectionItem As Boolean
        Public ReadOnly IsPartOfRawStructure As Boolean

        ''' <summary>
        ''' (True, False) marks a value or child object, (True, True) a collection of items.
        ''' </summary>
        Public Sub New(IsCollectionItemIn As Boolean, IsPartOfRawStructureIn As Boolean)
            IsCollectionItem = IsCollectionItemIn
            IsPartOfRawStructure = IsPartOfRawStructureIn
        End Sub

    End Class

    ''' <summary>
    ''' Carries the old and new value of one change as DataChangedEvent args; ToString calls
    ''' ToString on both values, so both must be non-null to print.
    ''' </summary>
    Friend Class ValueChange(Of T)
        Implements IDataChangeArgs

        Public ReadOnly _oldValue As T
        Public ReadOnly _newValue As T

        Public Sub New(oldValueIn As T, newValueIn As T)
            _oldValue = oldValueIn
            _newValue = newValueIn
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("Value Changed {0} -> {1}", _oldValue.ToString(), _newValue.ToString())
        End Function

    End Class

    ''' <summary>
    ''' Args raised by the collection's add paths; listeners get the item as an IHierarchyNode
    ''' through IItemAddedNotifier, and ToString names it by its schema.
    ''' </summary>
    Friend Class ItemAddedChange(Of T As IHierarchyNode)
        Implements IItemAddedNotifier

        Public ReadOnly _addedItem As T

        Private ReadOnly Property ItemAdded As IHierarchyNode Implements IItemAddedNotifier.ItemAdded
            Get
                Return _addedItem
            End Get
        End Property

        Public Sub New(itemAddedIn As T)
            _addedItem = itemAddedIn
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("Item Added {0}", _addedItem.Schema.Name)
        End Function

    End Class

    ''' <summary>
    ''' Args raised by DetachItem, mirroring ItemAddedChange; the item it holds may be disposed soon
    ''' after the event when it was removed through Remove.
    ''' </summary>
    Friend Class ItemRemovedChange(Of T As IHierarchyNode)
        Implements IItemRemovedNotifier

        Public ReadOnly _removedItem As T

        Private ReadOnly Property ItemRemoved As IHierarchyNode Implements IItemRemovedNotifier.ItemRemoved
            Get
                Return _removedItem
            End Get
        End Property

        Public Sub New(ItemRemovedIn As T)
            _removedItem = ItemRemovedIn
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("Item Removed {0}", _removedItem.Schema.Name)
        End Function

    End Class

End Namespace
