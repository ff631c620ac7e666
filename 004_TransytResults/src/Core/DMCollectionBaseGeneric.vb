Option Explicit On
Option Strict On

Imports System.Collections
Imports System.IO
Imports SchemaModel

Namespace Core

    ''' <summary>The Base Collection Class used for Data Model Collections within TRANSYT</summary>
    ''' <typeparam name="T">The Type of the Data Model Item to be Stored Within this Collection </typeparam>
    Friend Class DataCollection(Of T As {IMembershipItem})
        Implements IList(Of T), ISchemaEnumerable(Of T), ISortableList(Of T), IModelObject, IList, IInterface3Processor

        ''' <summary>The DataChanged Event attached by the Display Layer to be informed of changes.</summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IModelObject.DataChangedEvent

        ''' <summary>The backing Parent Object of this Collection</summary>
        Private _parent As IModelObject = Nothing
        ''' <summary>The Parent of this Collection</summary>
        Public ReadOnly Property Parent As IModelObject Implements IModelObject.Parent
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>The Schema (LayoutConstraints, Naming) of this Metadata Collection</summary>
        Private _schema As SchemaElement = Nothing
        ''' <summary>The Schema (LayoutConstraints, Naming, SortType) of this specified Collection</summary>
        Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema, ISchemaEnumerable(Of T).Schema
            Get
                Return _schema
            End Get
        End Property

        ''' <summary>Primary Storage List, not keyed on index as some Collections can Contain elements with a null index.</summary>
        Private ReadOnly _items As List(Of T) = New List(Of T)
        ''' <summary>Contains references to all of the Collected Items this dictionary is keyed using the Unique Index of each of those Items</summary>
        Private ReadOnly _itemsByIndex As Dictionary(Of Integer, T) = New Dictionary(Of Integer, T)

#Region "Enumeration Functionality"


        ''' <summary>An Indexed Function to give access to Specific Items within the Collection by their Index Number</summary>
        ''' <param name="index">The Index Value of the Desired Collection Item</param>
        Default Public ReadOnly Property GetItemByIndex(ByVal index As Integer) As T Implements ISortableList(Of T).GetItemByIndex
            Get
                ' Returns Nothing for an index that is not keyed, rather than throwing, so callers
                ' must check the result.
                Return If(_itemsByIndex.ContainsKey(index), _itemsByIndex.Item(index), Nothing)
            End Get
        End Property

        ''' <summary>A Function to return a Sorted List of Elements, usefull when producing Outputs or Reports.</summary>
        ''' <returns>A List(Of T) in Sorted Order</returns>
        Public ReadOnly Property ToSortedList As List(Of T) Implements ISortableList(Of T).ToSortedList
            Get
                ' Order comes from the index keys, not from insertion order in _items. Example:
                ' keys 7, 2, 5 give the items for 2, 5, 7.
                Dim lstofKeys As List(Of Integer) = _itemsByIndex.Keys.ToList
                lstofKeys.Sort()
                Dim sortedItems As List(Of T) = New List(Of T)

                For Each element As Integer In lstofKeys
                    sortedItems.Add(_itemsByIndex.Item(element))
                Next
                Return sortedItems
            End Get
        End Property


#End Region

#Region "Construction"

        ''' <summary>Use this Constructor when the Schema of the Collection is a named child of the Parent's Schema</summary>
        ''' <param name="parentIn">The Parent object</param>
        ''' <param name="childNameIn">The Schema Name of the Child e.g. 'Dataset'</param>
        Public Sub New(ByVal parentIn As IModelObject, ByVal childNameIn As String)

            ' The schema is taken from the parent's schema, so the parent must have its Schema in
            ' place before this collection is built.
            Me._parent = parentIn

            'Get the Schema for this meta data collection
            Me._schema = parentIn.Schema.Children(childNameIn)

        End Sub

        ''' <summary>Use this Constructor when the Schema of the Collection is already known</summary>
        ''' <param name="parentIn">The Parent object</param>
        ''' <param name="schemaIn">The Schema (LayoutConstraints, Naming, SortType) of this specified Collection</param>
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)

            Me._parent = parentIn


            'Build the Schema for this meta data collection
            Me._schema = schemaIn 'This is the Schema for the Collection not the Item!

        End Sub


#End Region

#Region "Add/Remove Items From the Collection"


        ''' <summary>Our Best Method to Add Items to the Data Model, (i.e these appear within the Data File Granted [Not Analysis Additions] )</summary>
        Public Sub Add(ByVal item As T) Implements ICollection(Of T).Add

            ' An item may belong to only one collection at a time, and the IsInCollection flag is
            ' the only record of that. Detach it with RemoveItem before adding it elsewhere.
            If item.IsInCollection Then
                Throw New Exception("This Item is already in a collection - you must remove it from its current collection before adding it to a new one!")
            End If

            ' Only items with an index are keyed (some collections hold items without one). Adding
            ' a second item with an index already in use makes Dictionary.Add throw.
            If TypeOf item Is Framework.DataModel.IHasIndex Then _itemsByIndex.Add(DirectCast(item, Framework.DataModel.IHasIndex).Index.Value, item)
            _items.Add(item)

            'Register a DataChanged Event on this new element 
            AddHandler item.DataChangedEvent, AddressOf Item_DataChanged

            ' The flag is set only after the item is stored and its handler is registered. A
            ' second Add of the same item is then refused.
            item.IsInCollection = True

            ' The sender of this notification is the item's parent, not this collection.
            RaiseEvent DataChangedEvent(item.Parent, New ItemAddedChange(Of T)(item))
        End Sub

        ''' <summary>
        ''' The loop runs over a copy because Remove changes _items while the loop is running.
        ''' Iterating _items itself would throw.
        ''' </summary>
        Public Sub Clear() Implements ICollection(Of T).Clear
            'Remove and dispose all the elements attached to this collection
            For Each element As T In New List(Of T)(_items)
                Remove(element)
            Next
        End Sub

        Private Function Contains(ByVal item As T) As Boolean Implements ICollection(Of T).Contains
            Return _items.Contains(item)
        End Function

        Private Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements ICollection(Of T).CopyTo
            _items.CopyTo(array, arrayIndex)
        End Sub


        Private ReadOnly Property Count As Integer Implements ICollection(Of T).Count
            Get
                Return _items.Count
            End Get
        End Property

        Private ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of T).IsReadOnly
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Remove both detaches and disposes the item. RemoveItem only detaches it, so the item can
        ''' be reused or added to another collection.
        ''' </summary>
        Private Function Remove(ByVal item As T) As Boolean Implements ICollection(Of T).Remove
            Dim bval As Boolean = DetachItem(item)
            item.Dispose()
            Return bval
        End Function

        Public Function RemoveItem(ByVal item As T) As Boolean
            Return Me.DetachItem(item)
        End Function

        ''' <summary>
        ''' Throws if the item is not held here, so it never returns False. The dictionary is
        ''' searched by value because the item's current index may differ from the key it was stored
        ''' under. A copy of the pairs is iterated because entries are removed during the loop.
        ''' </summary>
        Private Function DetachItem(ByVal item As T) As Boolean
            If Not Me._items.Remove(item) Then
                Throw New Exception("Error, Unable to remove item from collection, it is not in the collection?")
            End If

            For Each dictionaryIteration As KeyValuePair(Of Integer, T) In New List(Of KeyValuePair(Of Integer, T))(Me._itemsByIndex)
                If dictionaryIteration.Value.Equals(item) Then
                    Me._itemsByIndex.Remove(dictionaryIteration.Key)
                End If
            Next

            'UnRegister a DataChangedEvent for this now dead element
            RemoveHandler item.DataChangedEvent, AddressOf Item_DataChanged

            ' Cleared so the item can be added to a collection again.
            item.IsInCollection = False

            RaiseEvent DataChangedEvent(item.Parent, New ItemRemovedChange(Of T)(item))

            Return True
        End Function

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function IndexOf(ByVal item As T) As Integer Implements IList(Of T).IndexOf
            Return _items.IndexOf(item)
        End Function


        ''' <summary>
        ''' Follows the same rules as Add. The list position only affects plain enumeration;
        ''' ToSortedList still orders by index key.
        ''' </summary>
        Private Sub Insert(ByVal index As Integer, ByVal item As T) Implements IList(Of T).Insert
            If (item.IsInCollection) Then
                Throw New NotSupportedException("This Item is already in a collection - you must remove it from its current collection before adding it to a new one!")
            End If

            If TypeOf item Is Framework.DataModel.IHasIndex Then _itemsByIndex.Add(DirectCast(item, Framework.DataModel.IHasIndex).Index.Value, item)
            _items.Insert(index, item)

            'Register a DataChanged Event on this new element 
            AddHandler item.DataChangedEvent, AddressOf Item_DataChanged

            item.IsInCollection = True

            RaiseEvent DataChangedEvent(item.Parent, New ItemAddedChange(Of T)(item))
        End Sub

        ''' <summary>
        ''' This reads by position in _items, whereas the default property looks up by index key.
        ''' </summary>
        Private Property Item(ByVal index As Integer) As T Implements IList(Of T).Item
            Get
                Return Me._items.Item(index)
            End Get
            Set(ByVal value As T)
                ' Replacing an item here would drop the old one without detaching or disposing it.
                Throw New NotSupportedException("This operation is not supported as it could remove items without properly deleting them.")
            End Set
        End Property

        Private Sub RemoveAt(ByVal index As Integer) Implements IList(Of T).RemoveAt
            'Use The Std Remove Function - So as to ensure Dispose is called upon them.
            Remove(_items.Item(index))
        End Sub

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Private Sub ICollection_CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICollection.CopyTo
            Throw New NotSupportedException("Not supported")
        End Sub

        Private ReadOnly Property ICollection_Count As Integer Implements ICollection.Count
            Get
                Return Count
            End Get
        End Property

        Private ReadOnly Property ICollection_IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                Throw New NotSupportedException("Not supported")
            End Get
        End Property

        Private ReadOnly Property ICollection_SyncRoot As Object Implements ICollection.SyncRoot
            Get
                Throw New NotSupportedException("Not supported")
            End Get
        End Property

        Private Function IList_Add(ByVal value As Object) As Integer Implements IList.Add
            Add(CType(value, T))
            Return _items.Count - 1
        End Function

        Private Sub IList_Clear() Implements IList.Clear
            Clear()
        End Sub

        Private Function IList_Contains(ByVal value As Object) As Boolean Implements IList.Contains
            Return Contains(CType(value, T))
        End Function

        Private Function IList_IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
            Return IndexOf(CType(value, T))
        End Function

        Private Sub IList_Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            Insert(index, CType(value, T))
        End Sub

        Private ReadOnly Property IList_IsFixedSize As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property IList_IsReadOnly As Boolean Implements IList.IsReadOnly
            Get
                Return False
            End Get
        End Property

        Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                ' Me(index) resolves to the default property GetItemByIndex. This non-generic
                ' getter therefore looks up by index key, while the generic Item getter uses list
                ' position.
                Return Me(index)
            End Get
            Set(ByVal value As Object)
                Throw New NotSupportedException("This operation is not supported as it could remove items without properly deleting them.")
            End Set
        End Property

        Private Sub IList_Remove(ByVal value As Object) Implements IList.Remove
            Remove(CType(value, T))
        End Sub

        Private Sub IList_RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
            RemoveAt(index)
        End Sub

#End Region

        ''' <summary>
        ''' Forwards each item's change to whoever listens on the collection and keeps the original
        ''' sender.
        ''' </summary>
        Private Sub Item_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs)

            RaiseEvent DataChangedEvent(sender, e)

        End Sub

#Region "Collection Model Object Methods"
        ''' <summary>Loads Data from the XmlNode</summary>
        ''' <param name="node">The XmlNode which has been extracted before calling this function.</param>
        Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements IModelObject.WriteXml

            ' Loading replaces all content. Existing items are removed and disposed first.
            Call Clear()

            '#Work out the generic type of the Collection
            Dim genericType As System.Type = Me.GetType.GetGenericArguments()(0)

            'Create, load and add an Item of the generic type for each matching node
            For Each nodeIteration As System.Xml.XmlNode In node.SelectNodes(Me.Schema.Name)

                ' The item type must have a public constructor taking (IModelObject, Boolean),
                ' otherwise Activator.CreateInstance throws. The new item's parent is this
                ' collection's parent, not the collection.
                Dim OneItem As T = CType(Activator.CreateInstance(genericType, Me.Parent, False), T)

                'Load the data from the current record
                OneItem.WriteXml(nodeIteration)
                ' The item is added only after its data is loaded, so Add keys it under the loaded
                ' index.
                Call Add(OneItem)
            Next
        End Sub

        ''' <summary>Saves Data to the StreamWriter</summary>
        ''' <param name="writer">The StreamWriter to be written to</param>
        Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements IModelObject.WriteText
            ' The schema name forms the wrapping element, and each item writes its own content
            ' between the tags.
            writer.WriteLine(String.Format("<{0}>", Schema.Name))

            For Each collectValue As T In _items
                collectValue.WriteText(writer)
            Next

            writer.WriteLine(String.Format("</{0}>", Schema.Name))
        End Sub
        ''' <summary>Copying a whole collection to another object is not supported.</summary>
        ''' <param name="target">The destination object</param>
        Public Sub AddChild(ByVal target As IHierarchyNode) Implements IModelObject.AddChild
            Throw New NotSupportedException
        End Sub

        ''' <summary>Not supported for a collection.</summary>
        ''' <param name="other">The object to merge</param>
        Public Function Merge(ByVal other As IModelObject) As IModelObject Implements IModelObject.Merge
            Throw New NotSupportedException
        End Function

        ''' <summary>Sometimes tidying up will be done within the Data Model, when this occurs that tidy up is executed here, 
        ''' it will generically be called when the index of an object stored here has changed, so that the object is
        ''' keyed again under its current index.</summary>
        ''' <param name="movedItem">The object whose index has changed</param>
        Public Sub RefreshIndex(ByVal movedItem As IModelObject) Implements IInterface3Processor.RefreshIndex
            ' Throws InvalidCastException if movedItem is not a T. Items not held in this
            ' collection are ignored.
            Dim genericObj As T = DirectCast(movedItem, T)
            If _items.Contains(genericObj) Then
                ' Throws before any key is removed if another item already holds the new index.
                If TypeOf genericObj Is Framework.DataModel.IHasIndex AndAlso _itemsByIndex.ContainsKey(DirectCast(genericObj, Framework.DataModel.IHasIndex).Index.Value) AndAlso Not _itemsByIndex(DirectCast(genericObj, Framework.DataModel.IHasIndex).Index.Value).Equals(genericObj) Then Throw New ArgumentException("An item with the same index is already in the collection.")
                For Each dictionaryIteration As KeyValuePair(Of Integer, T) In New List(Of KeyValuePair(Of Integer, T))(Me._itemsByIndex)
                    If dictionaryIteration.Value.Equals(genericObj) Then
                        Me._itemsByIndex.Remove(dictionaryIteration.Key)
                    End If
                Next

                ' The item is re-keyed under its current index.
                If TypeOf genericObj Is Framework.DataModel.IHasIndex Then _itemsByIndex.Add(DirectCast(genericObj, Framework.DataModel.IHasIndex).Index.Value, genericObj)
            End If
        End Sub

#End Region

#Region "Dispose"
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>A Holder for the Collection Disposed State</summary>
        Private _disposed As Boolean

        ''' <summary>Disposes and Empties the Collection (and the Items within it</summary>
        ''' <param name="disposing">Whether the Call is from the Destructor or a Subsequent Call</param>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' After the first call, later calls do nothing. The disposed flag is set even when
            ' disposing is False.
            If Not _disposed Then
                If (disposing) Then

                    Clear()
                End If
            End If
            _disposed = True
        End Sub

        ''' <summary>Enables this class to be explicitly disposed of</summary>
        Public Sub Dispose() Implements IModelObject.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
