' Keeps members of one kind in a list that fixes their order and in a dictionary keyed by each
' member's integer time segment, so a member can be found by position or by segment number. Add
' and Insert fill both stores and hook the member's change event, and every removal path goes
' through DetachItem, which empties both stores and unhooks the event. The collection passes on
' each member's change notices as its own DataChangedEvent, and it raises one more for every add
' and removal. WriteXml rebuilds the members from XML nodes named by the schema, and WriteText
' writes them between tags of that name.
Namespace Core
    Friend Class TimeSegmentCollection(Of T As IMembershipItem)
        Implements IList(Of T)
        Implements ISchemaEnumerable(Of T)
        Implements ITimeSegmentList(Of T)
        Implements IModelObject
        Implements System.Collections.IList
        Implements IInterface3Processor

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
        ''' <summary>
        ''' Holds the members in the order they were added or inserted; enumeration, access by
        ''' position and WriteText all read this list.
        ''' </summary>
        Private _list As New List(Of T)
        ''' <summary>
        ''' Maps a time segment number to its member; Add and Insert take the key from
        ''' ITimeSegmentItem.AttTimesegment, while RefreshIndex takes it from IHasIndex.Index.
        ''' </summary>
        Private _dictionary As New Dictionary(Of Integer, T)
        Private _parent As IModelObject = Nothing
        Private _schema As SchemaModel.SchemaElement = Nothing

        Public ReadOnly Property Parent As IModelObject Implements IModelObject.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IModelObject.Schema, ISchemaEnumerable(Of T).Schema
            Get
                Return _schema
            End Get
        End Property

        ''' <summary>
        ''' A segment that no member holds gives Nothing, where a plain dictionary lookup would
        ''' throw.
        ''' </summary>
        Default Public ReadOnly Property GetItemByTimeSegment(ByVal Key As Integer) As T Implements ITimeSegmentList(Of T).GetItemByTimeSegment
            Get
                If _dictionary.ContainsKey(Key) = False Then Return Nothing
                Return _dictionary(Key)
            End Get
        End Property

        ''' <summary>
        ''' The schema is the child element named childNameIn under the parent's schema, so parentIn
        ''' and its Schema must already be set.
        ''' </summary>
        Public Sub New(ByVal parentIn As IModelObject, ByVal childNameIn As String)
            _parent = parentIn
            _schema = parentIn.Schema.Children(childNameIn)
        End Sub

        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaModel.SchemaElement)
            _parent = parentIn
            _schema = schemaIn
        End Sub

        ''' <summary>
        ''' The dictionary entry is made before the list entry. If the segment number is already
        ''' taken, Dictionary.Add throws while the list, the handler and the IsInCollection flag are
        ''' still untouched. A member that does not implement ITimeSegmentItem fails the cast at the
        ''' same point.
        ''' </summary>
        Public Sub Add(ByVal item As T) Implements ICollection(Of T).Add
            If item.IsInCollection = True Then Throw New Exception("This Item is already in a collection - you must remove it from its current collection before adding it to a new one!")
            _dictionary.Add(CType(item, ITimeSegmentItem).AttTimesegment.Value, item)
            _list.Add(item)
            ' Subscribing here lets dataChange pass on the member's own notices until DetachItem
            ' unsubscribes it.
            AddHandler item.DataChangedEvent, AddressOf dataChange
            item.IsInCollection = True
            ' The added notice uses the member's Parent as sender, not the collection.
            RaiseEvent DataChangedEvent(item.Parent, New ItemAddedChange(Of T)(item))
        End Sub

        ''' <summary>
        ''' Every member is detached and disposed. The loop walks a copy because RemoveAndDispose
        ''' removes from _list while the loop runs.
        ''' </summary>
        Public Sub Clear() Implements ICollection(Of T).Clear
            For Each item As T In New List(Of T)(_list)
                RemoveAndDispose(item)
            Next
        End Sub

        Private Function ContainsItem(ByVal item As T) As Boolean Implements ICollection(Of T).Contains
            Return _list.Contains(item)
        End Function

        Private Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements ICollection(Of T).CopyTo
            _list.CopyTo(array, arrayIndex)
        End Sub

        Private ReadOnly Property Count As Integer Implements ICollection(Of T).Count
            Get
                Return _list.Count
            End Get
        End Property

        Private ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' ICollection(Of T).Remove, IList.Remove and RemoveAt all reach this method, so removing
        ''' through any interface disposes the member, unlike the public Remove below.
        ''' </summary>
        Private Function RemoveAndDispose(ByVal item As T) As Boolean Implements ICollection(Of T).Remove
            Dim result = DetachItem(item)
            item.Dispose()
            Return result
        End Function

        ''' <summary>
        ''' Detaches the member without disposing it, so it can be added to another collection
        ''' afterwards.
        ''' </summary>
        Public Function Remove(ByVal item As T) As Boolean
            Dim ignore = item.IsDisposed

            Return DetachItem(item)
        End Function

        ''' <summary>
        ''' Returns True or throws. A member missing from _list raises an exception before the
        ''' dictionary or the handler is touched.
        ''' </summary>
        Private Function DetachItem(ByVal item As T) As Boolean
            If _list.Remove(item) = False Then Throw New Exception("Error, Unable to remove item from collection, it is not in the collection?")
            ' Scans a copy of the pairs, because removing from the dictionary while enumerating it
            ' directly would throw. Every key whose value equals the member is dropped, whatever
            ' key the member was stored under.
            For Each dict In New List(Of KeyValuePair(Of Integer, T))(_dictionary)
                Dim itm = dict.Value
                If itm.Equals(item) = True Then
                    _dictionary.Remove(dict.Key)
                End If
            Next

            RemoveHandler item.DataChangedEvent, AddressOf Me.dataChange
            item.IsInCollection = False
            RaiseEvent DataChangedEvent(item.Parent, New ItemRemovedChange(Of T)(item))
            Return True
        End Function

        Private Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return _list.GetEnumerator
        End Function

        Private Function IndexOf(ByVal item As T) As Integer Implements IList(Of T).IndexOf
            Return _list.IndexOf(item)
        End Function

        ''' <summary>
        ''' Does the same steps as Add but places the member at index, and throws
        ''' NotSupportedException instead of Exception when the member already belongs to a
        ''' collection. A taken segment number still throws from the dictionary before the list
        ''' changes.
        ''' </summary>
        Private Sub Insert(ByVal index As Integer, ByVal item As T) Implements IList(Of T).Insert
            If item.IsInCollection = True Then Throw New NotSupportedException("This Item is already in a collection - you must remove it from its current collection before adding it to a new one!")
            _dictionary.Add(CType(item, ITimeSegmentItem).AttTimesegment.Value, item)
            _list.Insert(index, item)
            AddHandler item.DataChangedEvent, AddressOf Me.dataChange
            item.IsInCollection = True
            RaiseEvent DataChangedEvent(item.Parent, New ItemAddedChange(Of T)(item))
        End Sub

        ''' <summary>
        ''' Reading by position is allowed. Replacing by position is refused because it would drop
        ''' the old member without detaching or disposing it.
        ''' </summary>
        Private Property Item(ByVal index As Integer) As T Implements IList(Of T).Item
            Get
                Return _list(index)
            End Get
            Set(ByVal value As T)
                Throw New NotSupportedException("This operation is not supported as it could remove items without properly deleting them.")
            End Set
        End Property

        ''' <summary>
        ''' Removes and disposes the member at index; an index out of range throws from the list
        ''' lookup before anything is detached.
        ''' </summary>
        Private Sub RemoveAt(ByVal index As Integer) Implements IList(Of T).RemoveAt
            Dim item = _list(index)
            RemoveAndDispose(item)
        End Sub

        Private Function GetUntypedEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Private Sub CopyToUntyped(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
            Throw New NotSupportedException("Not supported")
        End Sub

        Private ReadOnly Property UntypedCount As Integer Implements System.Collections.ICollection.Count
            Get
                Return Count
            End Get
        End Property

        Private ReadOnly Property IsSynchronized As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                Throw New NotSupportedException("Not supported")
            End Get
        End Property

        Private ReadOnly Property SyncRoot As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Throw New NotSupportedException("Not supported")
            End Get
        End Property

        ''' <summary>
        ''' Add always appends, so the new member sits at the last index.
        ''' </summary>
        Private Function AddObject(ByVal value As Object) As Integer Implements System.Collections.IList.Add
            Add(CType(value, T))

            Return _list.Count - 1
        End Function

        Private Sub ClearList() Implements System.Collections.IList.Clear
            Clear()
        End Sub

        Private Function ContainsObject(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
            Return ContainsItem(CType(value, T))
        End Function

        Private Function IndexOfObject(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
            Return IndexOf(CType(value, T))
        End Function

        Private Sub InsertObject(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
            Insert(index, CType(value, T))
        End Sub

        Private ReadOnly Property IsFixedSize As Boolean Implements System.Collections.IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property IsListReadOnly As Boolean Implements System.Collections.IList.IsReadOnly
            Get
                Return False
            End Get
        End Property

        Private Property ObjectItem(ByVal index As Integer) As Object Implements System.Collections.IList.Item
            Get
                Return Item(index)
            End Get
            Set(ByVal value As Object)
                Throw New NotSupportedException("This operation is not supported as it could remove items without properly deleting them.")
            End Set
        End Property

        Private Sub RemoveObject(ByVal value As Object) Implements System.Collections.IList.Remove
            RemoveAndDispose(CType(value, T))
        End Sub

        Private Sub RemoveAtIndex(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
            RemoveAt(index)
        End Sub

        ''' <summary>
        ''' Passes on a member's change notice unchanged, keeping the member as sender.
        ''' </summary>
        Private Sub dataChange(sender As IHierarchyNode, e As IDataChangeArgs)
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

        ''' <summary>
        ''' Despite its name, this reads XML into the collection. Clear first disposes every current
        ''' member, then each child node named after the schema becomes a new member.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            Clear()
            ' The generic argument is T. Its type needs a public constructor that takes the parent
            ' model object and a Boolean. Each member gets the collection's Parent, not the
            ' collection itself, and False.
            Dim cellType = Me.GetType.GetGenericArguments.First
            For Each child As System.Xml.XmlNode In xmlNode.SelectNodes(Me.Schema.Name)
                Dim cell = CType(Activator.CreateInstance(cellType, New Object() {Parent, False}), T)
                cell.WriteXml(child)
                ' Add runs after the member reads its node, so its time segment is known before it
                ' becomes the dictionary key. Two nodes with the same segment throw partway
                ' through, leaving the earlier members in place.
                Add(cell)
            Next
        End Sub

        ''' <summary>
        ''' Writes an opening and a closing tag named after the schema around each member's text, in
        ''' list order; an empty collection writes just the two tags.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            streamWriter.WriteLine(String.Format("<{0}>", Schema.Name))
            For Each child In _list
                child.WriteText(streamWriter)
            Next
            streamWriter.WriteLine(String.Format("</{0}>", Schema.Name))
        End Sub

        Public Sub AddChild(ByVal parentIn As IHierarchyNode) Implements IHierarchyNode.AddChild
            Throw New NotSupportedException
        End Sub

        Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            Throw New NotSupportedException
        End Function

        ''' <summary>
        ''' A member not in _list is ignored. Example: a member stored under key 3 whose index
        ''' becomes 5 is checked against key 5, its key 3 entry is removed, and it is stored under
        ''' 5. If its index is still 3, the check passes because key 3 holds the member itself, and
        ''' the entry is removed and added again.
        ''' </summary>
        Public Sub RefreshIndex(ByVal aParam As IModelObject) Implements IInterface3Processor.RefreshIndex
            Dim item = CType(aParam, T)
            If _list.Contains(item) = True Then
                ' The new key comes from IHasIndex.Index, and the item must implement IHasIndex.
                Dim index = CType(item, Framework.DataModel.IHasIndex).Index
                ' Throws before any key is removed if another item already holds that key.
                If _dictionary.ContainsKey(index.Value) AndAlso Not _dictionary(index.Value).Equals(item) Then Throw New ArgumentException("An item with the same index is already in the collection.")
                For Each dict In New List(Of KeyValuePair(Of Integer, T))(_dictionary)
                    Dim itm = dict.Value
                    If itm.Equals(item) = True Then
                        _dictionary.Remove(dict.Key)
                    End If
                Next
                _dictionary.Add(index.Value, item)
            End If
        End Sub

        Private _disposed As Boolean
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Teardown runs only on the first call. The loop detaches and disposes each member, which
        ''' leaves Clear nothing to remove. _disposed is set even when disposing is False.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not _disposed Then
                If disposing Then
                    ' get rid of managed resources
                    For Each itm In New List(Of T)(_list)
                        RemoveAndDispose(itm)
                    Next
                    Clear()
                End If
            End If
            _disposed = True

        End Sub

        ''' <summary>
        ''' Passes True so the members are detached and disposed along with the collection, then
        ''' stops finalization of the collection.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

    End Class
End Namespace
