' Holds the ordered bend points of a path segment's Netcon geometry and moves them between XML,
' text output and in-memory copies. BendCollection wraps a DataCollection of
' PathSegmentSourceNetconBend items, and each item carries an Index field and a Position field.
' Both levels take their schema from the parent's schema children, so a parent must have its
' Schema set before a child is built. Loading from XML (WriteXml), copying (Merge, then AddChild)
' and text output (WriteText) all walk down from collection to bend to field in list order. The
' bend and the collection each re-raise change events from the level below without altering them,
' so listeners higher up still see the original sender.
Option Explicit On
Option Strict On

Namespace TransytResults


''' <summary>
''' Ordered list of PathSegmentSourceNetconBend items owned by a PathSegmentSourceNetcon, using the parent's "Bends" schema. It is written
''' out as a &lt;Bends&gt; element with one &lt;Bend&gt; per item, in list order.
''' </summary>
Public Class BendCollection
  Implements IDisposable, Core.IModelObject, BendContracts.IBendList, IBendCollection

  Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
  Public ReadOnly Property Parent As PathSegmentSourceNetcon
    Get
      Return parentField
    End Get
  End Property
  Private ReadOnly Property IHierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
    Get
      Return parentField
    End Get
  End Property
  Private parentField As PathSegmentSourceNetcon
  ''' <summary>
  ''' _Bends is the backing store for all three bend views below, and it is declared WithEvents so
  ''' its DataChangedEvent reaches the handler at the end of the class.
  ''' </summary>
  Private WithEvents _Bends As Core.DataCollection(Of PathSegmentSourceNetconBend)
  ''' <summary>
  ''' Both interface views return the same _Bends instance, so an item added through Bends is
  ''' visible through either interface without copying.
  ''' </summary>
  Private ReadOnly Property IBendList_Bend As Core.ISchemaEnumerable(Of BendContracts.IIndexedBend) Implements BendContracts.IBendList.Bend
    Get
      Return _Bends
    End Get
  End Property
  Private ReadOnly Property IBendCollection_Bend As Core.ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) Implements IBendCollection.Bend
    Get
      Return _Bends
    End Get
  End Property
  <Core.CollectionItem(True, True)> Public ReadOnly Property Bends As Core.ISortableList(Of PathSegmentSourceNetconBend)
    Get
      Return _Bends
    End Get
  End Property
  Public Sub New(parentIn As PathSegmentSourceNetcon)
    Me.New(parentIn, True)
  End Sub

  Public Sub New(parentIn As PathSegmentSourceNetcon, SetDefaults As Boolean)
    parentField = parentIn
    ' The parent's Schema must already be set, which is why PathSegmentSourceNetcon assigns its schema before
    ' building this collection.
    schemaField = parentField.Schema.Children("Bends")
    ' The collection is given the child name "Bend", which matches the "Bend" schema child that
    ' each item looks up in its own constructor.
    _Bends = New Core.DataCollection(Of PathSegmentSourceNetconBend)(Me, "Bend")
    ' With defaults, a new collection starts with two bends, each with its Index and Position
    ' initialized; with SetDefaults False it starts empty.
    If SetDefaults Then
      _Bends.Add(New PathSegmentSourceNetconBend(Me, SetDefaults))
      _Bends.Add(New PathSegmentSourceNetconBend(Me, SetDefaults))
    End If
  End Sub

  ''' <summary>
  ''' Builds an empty shell that shares the source's schemas but holds no bends; Merge fills it
  ''' afterwards through AddChild.
  ''' </summary>
  Public Sub New(parentIn As PathSegmentSourceNetcon, itemToClone As BendCollection)
    parentField = parentIn
    schemaField = itemToClone.Schema
    _Bends = New Core.DataCollection(Of PathSegmentSourceNetconBend)(Me, itemToClone._Bends.Schema)
  End Sub

  Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
    Get
      Return schemaField
    End Get
  End Property

  Private ReadOnly schemaField As SchemaModel.SchemaElement

  Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
    Get
      Return isDisposedField
    End Get
  End Property
  Private isDisposedField As Boolean = False
  ''' <summary>
  ''' Each bend is disposed before the list is cleared, so no bend outlives the collection.
  ''' isDisposedField is set even when disposing is False, and a second call skips the cleanup.
  ''' After disposal, Bends and Parent return Nothing.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not isDisposedField Then
      If disposing Then
        For Each obj As PathSegmentSourceNetconBend In _Bends
          obj.Dispose()
        Next
        _Bends.Clear()
        _Bends = Nothing
        parentField = Nothing
      End If
    End If
    isDisposedField = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
  ''' <summary>
  ''' Copying takes two steps: the clone constructor gives an empty collection under newParent, then
  ''' AddChild fills it with fresh bend copies, so the copy shares no bend objects with Me. The cast
  ''' throws if parentIn is not a PathSegmentSourceNetcon.
  ''' </summary>
  Public Function Merge(parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
    Dim newParent As PathSegmentSourceNetcon = DirectCast(parentIn, PathSegmentSourceNetcon)
    Dim copy As BendCollection = New BendCollection(newParent, Me)
    copy.AddChild(Me)
    Return copy
  End Function

  ''' <summary>
  ''' This replaces the contents. Each source bend is merged with this collection as its parent,
  ''' which gives a new PathSegmentSourceNetconBend with copied values rather than a shared one. An empty source leaves
  ''' this list empty.
  ''' </summary>
  Public Sub AddChild(source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
    Dim typedSource As BendCollection = DirectCast(source, BendCollection)
    ' Because the list is cleared first, a source with three bends gives exactly three here,
    ' whatever this list held before.
    _Bends.Clear()
    For Each thisBend As PathSegmentSourceNetconBend In typedSource._Bends
      ' Passing Me as the new parent makes each copied bend's Parent this collection rather than
      ' the source collection.
      _Bends.Add(DirectCast(thisBend.Merge(Me), PathSegmentSourceNetconBend))
    Next
  End Sub

  ''' <summary>
  ''' This reads the &lt;Bend&gt; children of node in document order and replaces the current list.
  ''' Unlike the other fields in PathSegmentSourceNetcon, a node with no Bend children leaves the list empty.
  ''' </summary>
  Public Sub WriteXml(node As Xml.XmlNode) Implements Core.IModelObject.WriteXml
    _Bends.Clear()
    For Each thisNode As Xml.XmlNode In node.SelectNodes("Bend")
      ' Each bend is built without defaults, so only values present in its XML are set; a Bend
      ' element with no Index attribute leaves that field uninitialized.
      Dim thisBend As New PathSegmentSourceNetconBend(Me, False)
      thisBend.WriteXml(thisNode)
      _Bends.Add(thisBend)
    Next
  End Sub

  Public Sub WriteText(writer As IO.StreamWriter) Implements Core.IModelObject.WriteText
    ' When the schema is not permitted nothing is written, not even an empty Bends element, and
    ' the bends are skipped as well.
    If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaField) Then
      writer.WriteLine("<Bends>")
      For Each thisItem As PathSegmentSourceNetconBend In _Bends
        thisItem.WriteText(writer)
      Next
      writer.WriteLine("</Bends>")
    End If
  End Sub
  ''' <summary>
  ''' Re-raises changes reported by _Bends without altering the sender or the arguments, passing
  ''' them on to listeners of this collection.
  ''' </summary>
  Private Sub objectBase_DataChangedEvent(sender As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent
    RaiseEvent DataChangedEvent(sender, e)
  End Sub
End Class



''' <summary>
''' One bend point of a path: an integer Index result field and a Position vector, both created,
''' copied and disposed by the bend.
''' </summary>
Public Class PathSegmentSourceNetconBend
  Implements IDisposable, Core.IModelObject, Framework.DataModel.IHasIndex, Core.IMembershipItem, BendContracts.IIndexedBend, TRANSYTDataModel.TRANSYTData.IBend

  Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
  Public ReadOnly Property Parent As BendCollection
    Get
      Return parentField
    End Get
  End Property
  Private ReadOnly Property IHierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
    Get
      Return parentField
    End Get
  End Property
  Private parentField As BendCollection
  Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
    Get
      Return schemaField
    End Get
  End Property

  Private ReadOnly schemaField As SchemaModel.SchemaElement
  ''' <summary>
  ''' IsInCollection is a plain flag with no logic here; within this class only its setter changes
  ''' it.
  ''' </summary>
  Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    Get
      Return inCollectionField
    End Get
    Set(value As Boolean)
      inCollectionField = value
    End Set
  End Property
  Private inCollectionField As Boolean = False
  Private WithEvents _AttIndex As DataTypes.ResultIntField
  <Core.CollectionItem(True, False)> Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
    Get
      Return _AttIndex
    End Get
  End Property
  Private WithEvents _Position As Framework.DataModel.Types.MetaVector
  <Core.CollectionItem(True, False)> Public ReadOnly Property Position As Framework.DataModel.Types.MetaVector Implements BendContracts.IIndexedBend.Position, TRANSYTDataModel.TRANSYTData.IBend.Position
    Get
      Return _Position
    End Get
  End Property
  Public Sub New(parentIn As BendCollection)
    Me.New(parentIn, True)
  End Sub

  ''' <summary>
  ''' The schema comes from the parent's "Bend" child, so the parent BendCollection must already
  ''' hold its schema.
  ''' </summary>
  Public Sub New(parentIn As BendCollection, SetDefaults As Boolean)
    parentField = parentIn
    schemaField = parentField.Schema.Children("Bend")
    _AttIndex = New DataTypes.ResultIntField(Me, "Index")
    _Position = New Framework.DataModel.Types.MetaVector(Me, "Position")
    If SetDefaults Then
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
    End If
  End Sub

  ''' <summary>
  ''' Fields are created with the source's schemas but no values; Merge copies the values in
  ''' afterwards through AddChild.
  ''' </summary>
  Public Sub New(parentIn As BendCollection, itemToClone As PathSegmentSourceNetconBend)
    parentField = parentIn
    schemaField = itemToClone.Schema
    _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
    _Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)
  End Sub

  Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
    Get
      Return isDisposedField
    End Get
  End Property
  Private isDisposedField As Boolean
  ''' <summary>
  ''' Disposes both fields and drops the parent reference; repeated calls only set the flag again.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not isDisposedField Then
      If disposing Then
        _AttIndex.Dispose()
        _AttIndex = Nothing
        _Position.Dispose()
        _Position = Nothing
        parentField = Nothing
      End If
    End If
    isDisposedField = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
  ''' <summary>
  ''' Returns a new PathSegmentSourceNetconBend under parentIn with this bend's values, and leaves this bend unchanged.
  ''' parentIn must be a BendCollection.
  ''' </summary>
  Public Function Merge(parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
    Dim newParent As BendCollection = DirectCast(parentIn, BendCollection)
    Dim copy As PathSegmentSourceNetconBend = New PathSegmentSourceNetconBend(newParent, Me)
    copy.AddChild(Me)
    Return copy
  End Function

  ''' <summary>
  ''' Index and Position are overwritten from source rather than combined with it. The cast throws
  ''' if source is not a PathSegmentSourceNetconBend.
  ''' </summary>
  Public Sub AddChild(source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
    Dim typedSource As PathSegmentSourceNetconBend = DirectCast(source, PathSegmentSourceNetconBend)
    _AttIndex.CopyFrom(typedSource._AttIndex)
    _Position.CopyFrom(typedSource._Position)
  End Sub

  ''' <summary>
  ''' Despite its name, this method loads values: Index is read from an attribute and Position from
  ''' a child element. If either is missing, that field keeps its current value.
  ''' </summary>
  Public Sub WriteXml(node As Xml.XmlNode) Implements Core.IModelObject.WriteXml
    ' Index
    Dim indexAttribute As Xml.XmlNode = node.SelectSingleNode("@Index")
    If Not indexAttribute Is Nothing Then
      _AttIndex.LoadFromXml(indexAttribute)
    End If
    ' Position
    Dim positionNode As Xml.XmlNode = node.SelectSingleNode("Position")
    If Not positionNode Is Nothing Then
      _Position.LoadFromXml(positionNode)
    End If
  End Sub

  Public Sub WriteText(writer As IO.StreamWriter) Implements Core.IModelObject.WriteText
    ' For a bend with Index 3 and empty Position content, the output is <Bend Index="3"> on one
    ' line, then <Position/></Bend>. The Index attribute is written whatever ToXmlValue returns.
    If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaField) Then
      writer.Write("<Bend")
      ' Index
      writer.Write(" Index=""")
      writer.Write(_AttIndex.ToXmlValue())
      writer.Write("""")

      writer.WriteLine(">")
      Dim positionContent As String = _Position.SaveToXml()
      If positionContent = "" Then
        writer.Write("<Position/>")
      Else
        writer.Write("<Position>" & positionContent & "</Position>")
      End If
      writer.WriteLine("</Bend>")
    End If
  End Sub
  ''' <summary>
  ''' One handler serves both fields and re-raises their events with the field as sender, so
  ''' listeners can tell an Index change from a Position change.
  ''' </summary>
  Private Sub objectBase_DataChangedEvent(sender As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
    RaiseEvent DataChangedEvent(sender, e)
  End Sub
End Class

End Namespace
