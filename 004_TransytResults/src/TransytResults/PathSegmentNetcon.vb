' Models one path segment's Netcon data as three nested classes: PathSegmentNetcon holds five
' boolean movement settings and one PathSegmentNetconBends, which holds an ordered collection of
' PathSegmentNetconBend items, each with an index and a position. Each level looks up its schema
' by child name in its parent's schema, so a parent's schema must be set before its children are
' built. Loading (WriteXml), copying (AddChild, Merge) and Dispose run from parent down to
' children, while WriteText emits matching nested tags. Change events travel upward, because each
' level's OnChildDataChanged re-raises its children's DataChangedEvent with the original sender.
Namespace TransytResults
Public Class PathSegmentNetcon
  Implements System.IDisposable
  Implements Core.IModelObject
  Implements IMovementSettings

  ''' <summary>
  ''' Raised only by OnChildDataChanged when an owned item reports a change; the sender is the item
  ''' that changed, not this object.
  ''' </summary>
  Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

  ''' <summary>
  ''' Back-reference to the owning path segment, set by every constructor and cleared in Dispose.
  ''' </summary>
  Private myParent As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment
  Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment
    Get
      Parent = Me.myParent
    End Get
  End Property
  ''' <summary>
  ''' Explicit interface implementation returning the same parent as the general model object type,
  ''' while the public Parent keeps the concrete type.
  ''' </summary>
  Private ReadOnly Property Parent_Base() As Core.IModelObject Implements Core.IHierarchyNode.Parent
    Get
      Parent_Base = Me.myParent
    End Get
  End Property

  ''' <summary>
  ''' Fixed at construction: taken from the parent's "Netcon" schema child, or shared with the clone
  ''' source.
  ''' </summary>
  Private ReadOnly mySchema As SchemaModel.SchemaElement
  Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
    Get
      Schema = Me.mySchema
    End Get
  End Property

#Region "Properties"

  ''' <summary>
  ''' Declared WithEvents so OnChildDataChanged handles this collection's DataChangedEvent;
  ''' assigning Nothing in Dispose also removes that handler.
  ''' </summary>
  Private WithEvents _Bends As PathSegmentNetconBends
  ''' <summary>
  ''' Returns the same instance as Bends, seen through the IMovementSettings contract.
  ''' </summary>
  Private ReadOnly Property Bends_Base() As IBendCollection Implements IMovementSettings.Bends
    Get
      Return Me._Bends
    End Get
  End Property

  ''' <summary>
  ''' bends of the node
  ''' </summary>
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property Bends() As PathSegmentNetconBends
    Get
      Return Me._Bends
    End Get
  End Property

  ''' <summary>
  ''' Each of the five boolean items is created with this object as owner and a schema name matching
  ''' the XML element name used in WriteXml and WriteText; WithEvents wires each one to
  ''' OnChildDataChanged.
  ''' </summary>
  Private WithEvents _LeftUserMovement As DataTypes.BoolDataItem
  ''' <summary>
  ''' left user movement
  ''' </summary>
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property LeftUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.LeftUserMovement
    Get
      Return Me._LeftUserMovement
    End Get
  End Property

  Private WithEvents _AheadUserMovement As DataTypes.BoolDataItem
  ''' <summary>
  ''' ahead user movement
  ''' </summary>
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property AheadUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.AheadUserMovement
    Get
      Return Me._AheadUserMovement
    End Get
  End Property

  Private WithEvents _RightUserMovement As DataTypes.BoolDataItem
  ''' <summary>
  ''' right user movement
  ''' </summary>
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property RightUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.RightUserMovement
    Get
      Return Me._RightUserMovement
    End Get
  End Property

  Private WithEvents _AutoSetUserMovements As DataTypes.BoolDataItem
  ''' <summary>
  ''' auto-set user movements
  ''' </summary>
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property AutoSetUserMovements() As DataTypes.BoolDataItem Implements IMovementSettings.AutoSetUserMovements
    Get
      Return Me._AutoSetUserMovements
    End Get
  End Property

  Private WithEvents _ShowPedDoubleHead As DataTypes.BoolDataItem
  ''' <summary>
  ''' show pedestrian double heads
  ''' </summary>
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property ShowPedDoubleHead() As DataTypes.BoolDataItem Implements IMovementSettings.ShowPedDoubleHead
    Get
      Return Me._ShowPedDoubleHead
    End Get
  End Property

#End Region 'Properties

#Region "Constructors and initalisation"

  ''' <summary>
  ''' Always applies defaults, so the node gets two default bends and initialised boolean values.
  ''' </summary>
  Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment)
    Me.New(parentIn, True)
  End Sub

  ''' <summary>
  ''' Assignment order matters here. myParent must be set before the schema lookup, and mySchema
  ''' must be set before PathSegmentNetconBends is built, because that constructor reads this object's
  ''' Schema. The parent's schema must contain a child named "Netcon".
  ''' </summary>
  Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment, ByVal SetDefaults As Boolean)
    Me.myParent = parentIn
    Me.mySchema = Me.myParent.Schema.Children.Item("Netcon")
    ' SetDefaults is passed on, so with False the bends collection starts empty, and with True it
    ' starts with two bends.
    Me._Bends = New PathSegmentNetconBends(Me, SetDefaults)
    Me._LeftUserMovement = New DataTypes.BoolDataItem(Me, "LeftUserMovement")
    Me._AheadUserMovement = New DataTypes.BoolDataItem(Me, "AheadUserMovement")
    Me._RightUserMovement = New DataTypes.BoolDataItem(Me, "RightUserMovement")
    Me._AutoSetUserMovements = New DataTypes.BoolDataItem(Me, "AutoSetUserMovements")
    Me._ShowPedDoubleHead = New DataTypes.BoolDataItem(Me, "ShowPedDoubleHead")

    ' With SetDefaults False the five items keep their freshly constructed state and are not
    ' initialised here.
    If SetDefaults Then
      ' using objects initialisation
      Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LeftUserMovement)
      Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AheadUserMovement)
      Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RightUserMovement)
      Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AutoSetUserMovements)
      Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ShowPedDoubleHead)
    End If

  End Sub

  ''' <summary>
  ''' Builds structure only: schemas are shared with itemToClone, but no values are copied and the
  ''' bends collection starts empty. Merge follows this with AddChild to fill in the values.
  ''' </summary>
  Public Sub New( _
     ByVal parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment, _
     ByVal itemToClone As PathSegmentNetcon)
    Me.myParent = parentIn
    ' Reuses the source's schema, so parentIn's schema is not consulted on this path.
    Me.mySchema = itemToClone.Schema
    Me._Bends = New PathSegmentNetconBends(Me, itemToClone._Bends)
    Me._LeftUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._LeftUserMovement.Schema)
    Me._AheadUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._AheadUserMovement.Schema)
    Me._RightUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._RightUserMovement.Schema)
    Me._AutoSetUserMovements = New DataTypes.BoolDataItem(Me, itemToClone._AutoSetUserMovements.Schema)
    Me._ShowPedDoubleHead = New DataTypes.BoolDataItem(Me, itemToClone._ShowPedDoubleHead.Schema)
  End Sub

#End Region

#Region "dispose method"

  ''' <summary>
  ''' boolean value indicating if the current object is disposed
  ''' </summary>
  Private myDisposed As Boolean

  ''' <summary>
  ''' readonly property that returns true if the item is already disposed, else false
  ''' </summary>
  ''' <value>boolean</value>
  ''' <returns>boolean</returns>
  Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
    Get
      Return myDisposed
    End Get
  End Property

  ''' <summary>
  ''' Releases the unmanaged resources and disposes the managed resources.
  ''' </summary>
  ''' <param name="disposing"></param>
  Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    ' The guard stops a second call from disposing children again; myDisposed is set even when
    ' disposing is False, in which case the children are left untouched.
    If Not Me.myDisposed Then
      If disposing Then
        ' Disposing the bends cascades to every bend. After the fields are set to Nothing, the
        ' property getters return Nothing, and AddChild, WriteXml and WriteText would fail on the
        ' null items.
        Me._Bends.Dispose()
        Me._Bends = Nothing
        Me._LeftUserMovement.Dispose()
        Me._LeftUserMovement = Nothing
        Me._AheadUserMovement.Dispose()
        Me._AheadUserMovement = Nothing
        Me._RightUserMovement.Dispose()
        Me._RightUserMovement = Nothing
        Me._AutoSetUserMovements.Dispose()
        Me._AutoSetUserMovements = Nothing
        Me._ShowPedDoubleHead.Dispose()
        Me._ShowPedDoubleHead = Nothing
        Me.myParent = Nothing
      End If
    End If
    Me.myDisposed = True
  End Sub

  ''' <summary>
  ''' Releases all resources used by the object.
  ''' </summary>
  Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
    ' Runs the managed cleanup path, then calls GC.SuppressFinalize.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

  ''' <summary>
  ''' Returns a new copy parented under parentIn and leaves this object unchanged: the clone
  ''' constructor builds empty items with the same schemas, then AddChild(Me) copies the values. A
  ''' parentIn that is not a PathSegmentsPathSegment makes CType throw InvalidCastException.
  ''' </summary>
  Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
    Dim parent As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment = CType(parentIn, TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment)
    Dim returnObject As New PathSegmentNetcon(parent, Me)
    Call returnObject.AddChild(Me)
    Return returnObject
  End Function

  ''' <summary>
  ''' Copies values from itemToCopy into the items this object already owns. The items must exist,
  ''' so this is only valid after a constructor and before Dispose. It throws if itemToCopy is not a
  ''' PathSegmentNetcon.
  ''' </summary>
  Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
    With CType(itemToCopy, PathSegmentNetcon)
      ' Bends.AddChild clears this node's list before copying, so the bends are replaced rather
      ' than appended. Each boolean is overwritten through CopyFrom.
      Me._Bends.AddChild(._Bends)
      Me._LeftUserMovement.CopyFrom(._LeftUserMovement)
      Me._AheadUserMovement.CopyFrom(._AheadUserMovement)
      Me._RightUserMovement.CopyFrom(._RightUserMovement)
      Me._AutoSetUserMovements.CopyFrom(._AutoSetUserMovements)
      Me._ShowPedDoubleHead.CopyFrom(._ShowPedDoubleHead)
    End With
  End Sub

  ''' <summary>
  ''' Despite its name, this reads values from xmlNode into the existing items. Each child element
  ''' that is present is loaded, and a missing element leaves that item unchanged. For example, a
  ''' node containing only AheadUserMovement updates that one flag and keeps the bends and the other
  ''' four flags.
  ''' </summary>
  Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
    Dim xmlA1 As System.Xml.XmlNode = xmlNode.SelectSingleNode("Bends")
    If xmlA1 IsNot Nothing Then
      ' Loading the bends clears the list first, so a present but empty Bends element leaves no
      ' bends, while an absent one keeps the current bends.
      Me._Bends.WriteXml(xmlA1)
    End If
    Dim xmlA2 As System.Xml.XmlNode = xmlNode.SelectSingleNode("LeftUserMovement")
    If xmlA2 IsNot Nothing Then
      Me._LeftUserMovement.ReadXml(xmlA2)
    End If
    Dim xmlA3 As System.Xml.XmlNode = xmlNode.SelectSingleNode("AheadUserMovement")
    If xmlA3 IsNot Nothing Then
      Me._AheadUserMovement.ReadXml(xmlA3)
    End If
    Dim xmlA4 As System.Xml.XmlNode = xmlNode.SelectSingleNode("RightUserMovement")
    If xmlA4 IsNot Nothing Then
      Me._RightUserMovement.ReadXml(xmlA4)
    End If
    Dim xmlA5 As System.Xml.XmlNode = xmlNode.SelectSingleNode("AutoSetUserMovements")
    If xmlA5 IsNot Nothing Then
      Me._AutoSetUserMovements.ReadXml(xmlA5)
    End If
    Dim xmlA6 As System.Xml.XmlNode = xmlNode.SelectSingleNode("ShowPedDoubleHead")
    If xmlA6 IsNot Nothing Then
      Me._ShowPedDoubleHead.ReadXml(xmlA6)
    End If
  End Sub

  ''' <summary>
  ''' Serialises this node as XML text: an opening Netcon line, the nested Bends block, the five
  ''' boolean elements in fixed order, then the closing line. When PermittedTrafficChecker does not
  ''' permit this schema, nothing is written, not even the enclosing tags, so the whole subtree is
  ''' skipped.
  ''' </summary>
  Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
    If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.Schema) Then
      streamWriter.WriteLine("<Netcon>")
      Me._Bends.WriteText(streamWriter)
      Dim result As String = Me._LeftUserMovement.WriteXml()
      ' An empty result is written as a self-closing element, so each of the five elements appears
      ' in the output whatever its value. A non-empty result is placed between the tags exactly as
      ' returned.
      If (result = "") Then
        streamWriter.Write("<LeftUserMovement/>")
      Else
        streamWriter.Write("<LeftUserMovement>" & result & "</LeftUserMovement>")
      End If
      result = Me._AheadUserMovement.WriteXml()
      If (result = "") Then
        streamWriter.Write("<AheadUserMovement/>")
      Else
        streamWriter.Write("<AheadUserMovement>" & result & "</AheadUserMovement>")
      End If
      result = Me._RightUserMovement.WriteXml()
      If (result = "") Then
        streamWriter.Write("<RightUserMovement/>")
      Else
        streamWriter.Write("<RightUserMovement>" & result & "</RightUserMovement>")
      End If
      result = Me._AutoSetUserMovements.WriteXml()
      If (result = "") Then
        streamWriter.Write("<AutoSetUserMovements/>")
      Else
        streamWriter.Write("<AutoSetUserMovements>" & result & "</AutoSetUserMovements>")
      End If

      result = Me._ShowPedDoubleHead.WriteXml()
      If (result = "") Then
        streamWriter.Write("<ShowPedDoubleHead/>")
      Else
        streamWriter.Write("<ShowPedDoubleHead>" & result & "</ShowPedDoubleHead>")
      End If
      streamWriter.WriteLine("</Netcon>")
    End If
  End Sub

  ''' <summary>
  ''' A single handler covers all six owned items. It forwards the original sender and arguments, so
  ''' a change to a bend's position reaches listeners of this node after passing through the bend
  ''' and the Bends levels.
  ''' </summary>
  Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) _
      Handles _Bends.DataChangedEvent, _LeftUserMovement.DataChangedEvent, _AheadUserMovement.DataChangedEvent, _
              _RightUserMovement.DataChangedEvent, _AutoSetUserMovements.DataChangedEvent, _ShowPedDoubleHead.DataChangedEvent
    RaiseEvent DataChangedEvent(sender, e)
  End Sub

End Class

''' <summary>
''' Ordered list of bends for one PathSegmentNetcon. The same list is exposed through IBendList,
''' IBendCollection and Bends.
''' </summary>
Public Class PathSegmentNetconBends
  Implements System.IDisposable
  Implements Core.IModelObject
  Implements BendContracts.IBendList
  Implements IBendCollection

  ''' <summary>
  ''' Raised only by OnChildDataChanged when the bend collection reports a change.
  ''' </summary>
  Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

  Private myParent As PathSegmentNetcon
  Public ReadOnly Property Parent() As PathSegmentNetcon
    Get
      Parent = Me.myParent
    End Get
  End Property
  Private ReadOnly Property Parent_Base() As Core.IModelObject Implements Core.IHierarchyNode.Parent
    Get
      Parent_Base = Me.myParent
    End Get
  End Property

  Private ReadOnly mySchema As SchemaModel.SchemaElement
  Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
    Get
      Schema = Me.mySchema
    End Get
  End Property

  ''' <summary>
  ''' The single backing list, owned by this object and keyed to the "Bend" schema child.
  ''' IBendList.Bend, IBendCollection.Bend and Bends all return this same instance, so a change
  ''' through any one view is seen in all three.
  ''' </summary>
  Private WithEvents _Bends As Core.DataCollection(Of PathSegmentNetconBend)

  Private ReadOnly Property BendList_Bend() As Core.ISchemaEnumerable(Of BendContracts.IIndexedBend) Implements BendContracts.IBendList.Bend
    Get
      Return Me._Bends
    End Get
  End Property

  Private ReadOnly Property BendCollection_Bend() As Core.ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) Implements IBendCollection.Bend
    Get
      Return Me._Bends
    End Get
  End Property

  ''' <summary>
  ''' list of bends
  ''' </summary>
  <Core.CollectionItem(True, True)> _
  Public ReadOnly Property Bends() As Core.ISortableList(Of PathSegmentNetconBend)
    Get
      Return Me._Bends
    End Get
  End Property

#Region "Constructors and initalisation"

  ''' <summary>
  ''' Always applies defaults, so the list starts with two bends.
  ''' </summary>
  Public Sub New(ByVal parentIn As PathSegmentNetcon)
    Me.New(parentIn, True)
  End Sub

  Public Sub New(ByVal parentIn As PathSegmentNetcon, ByVal SetDefaults As Boolean)
    Me.myParent = parentIn
    ' The parent's schema must already be set and must contain a "Bends" child; the constructor
    ' order in PathSegmentNetcon ensures the first condition.
    Me.mySchema = Me.myParent.Schema.Children.Item("Bends")

    Me._Bends = New Core.DataCollection(Of PathSegmentNetconBend)(Me, "Bend")

    ' Exactly two default bends are added. With SetDefaults False the list stays empty.
    If SetDefaults Then
      'Instantiate two bends
      Call Me._Bends.Add(New PathSegmentNetconBend(Me, SetDefaults))
      Call Me._Bends.Add(New PathSegmentNetconBend(Me, SetDefaults))
    End If

  End Sub

  ''' <summary>
  ''' Shares the source's schemas but starts with an empty list; Merge fills it through AddChild.
  ''' </summary>
  Public Sub New( _
     ByVal parentIn As PathSegmentNetcon, _
     ByVal itemToClone As PathSegmentNetconBends)
    Me.myParent = parentIn
    Me.mySchema = itemToClone.Schema
    Me._Bends = New Core.DataCollection(Of PathSegmentNetconBend)(Me, itemToClone._Bends.Schema)
  End Sub

#End Region

  'Boolean value indicating if the current object is disposed
  Private myDisposed As Boolean

  'readonly property that returns true if the item is already disposed, else false
  Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
    Get
      Return myDisposed
    End Get
  End Property

  ' Releases the unmanaged resources and disposes the managed resources.
  Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    If Not Me.myDisposed Then
      If disposing Then
        ' Each bend is disposed before the list is cleared, so no bend is left undisposed once the
        ' collection is dropped.
        For Each bend As PathSegmentNetconBend In Me._Bends
          bend.Dispose()
        Next
        Me._Bends.Clear()
        Me._Bends = Nothing
        Me.myParent = Nothing
      End If
    End If
    Me.myDisposed = True
  End Sub

  ' Releases all resources used by the object.
  Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  ''' <summary>
  ''' Returns a new copy under parentIn and leaves this object unchanged; parentIn must be a
  ''' PathSegmentNetcon or the cast throws.
  ''' </summary>
  Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
    Dim parent As PathSegmentNetcon = CType(parentIn, PathSegmentNetcon)
    Dim returnObject As New PathSegmentNetconBends(parent, Me)
    Call returnObject.AddChild(Me)
    Return returnObject
  End Function

  ''' <summary>
  ''' Replaces the contents: the list is cleared, then each source bend is merged with this object
  ''' as parent, giving independent copies in the same order. For example, a target holding two
  ''' bends copied from a source holding three ends up with three copies. Passing this same object
  ''' clears the list and copies nothing, because the source has already been emptied.
  ''' </summary>
  Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
    With CType(itemToCopy, PathSegmentNetconBends)
      Me._Bends.Clear()
      For Each item As PathSegmentNetconBend In ._Bends
        Call Me._Bends.Add(CType(item.Merge(Me), PathSegmentNetconBend))
      Next
    End With
  End Sub

  ''' <summary>
  ''' Despite its name, this reads: it clears the list, then builds one bend for each Bend child
  ''' element in document order. For example, two Bend elements give two bends, and no Bend elements
  ''' leave an empty list.
  ''' </summary>
  Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
    Me._Bends.Clear()
    For Each xmlA2 As System.Xml.XmlNode In xmlNode.SelectNodes("Bend")
      ' Built with SetDefaults False so the bend holds only what its element supplies, not
      ' initialised defaults.
      Dim bend As PathSegmentNetconBend = New PathSegmentNetconBend(Me, False)
      bend.WriteXml(xmlA2)
      Me._Bends.Add(bend)
    Next
  End Sub

  ''' <summary>
  ''' Writes a Bends wrapper with each bend in list order. It is skipped entirely when the schema is
  ''' not permitted, whatever the bends themselves would allow.
  ''' </summary>
  Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
    If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.Schema) Then
      streamWriter.WriteLine("<Bends>")
      For Each item As PathSegmentNetconBend In Me._Bends
        item.WriteText(streamWriter)
      Next
      streamWriter.WriteLine("</Bends>")
    End If
  End Sub

  ''' <summary>
  ''' Forwards changes from the collection upward with the original sender unchanged.
  ''' </summary>
  Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent
    RaiseEvent DataChangedEvent(sender, e)
  End Sub

End Class

''' <summary>
''' One bend, holding an index and a position. The same Position object serves both bend contracts,
''' and IsInCollection records membership for the collection.
''' </summary>
Public Class PathSegmentNetconBend
  Implements System.IDisposable
  Implements Core.IModelObject
  Implements Framework.DataModel.IHasIndex
  Implements Core.IMembershipItem
  Implements BendContracts.IIndexedBend
  Implements TRANSYTDataModel.TRANSYTData.IBend

  Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

  Private myParent As PathSegmentNetconBends
  Public ReadOnly Property Parent() As PathSegmentNetconBends
    Get
      Parent = Me.myParent
    End Get
  End Property
  Private ReadOnly Property Parent_Base() As Core.IModelObject Implements Core.IHierarchyNode.Parent
    Get
      Parent_Base = Me.myParent
    End Get
  End Property

  Private ReadOnly mySchema As SchemaModel.SchemaElement
  Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
    Get
      Schema = Me.mySchema
    End Get
  End Property

  ''' <summary>
  ''' This class only stores the flag; it is set from outside through the property.
  ''' </summary>
  Private myIsInCollection As Boolean = False
  Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
    Get
      IsInCollection = Me.myIsInCollection
    End Get
    Set(ByVal Value As Boolean)
      Me.myIsInCollection = Value
    End Set
  End Property

  ''' <summary>
  ''' Loaded from the Index attribute in WriteXml and written back as an attribute in WriteText, not
  ''' as a child element.
  ''' </summary>
  Private WithEvents _AttIndex As DataTypes.ResultIntField
  ''' <summary>
  '''  index of the bend
  ''' </summary>
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
    Get
      Return Me._AttIndex
    End Get
  End Property

  ''' <summary>
  ''' One MetaVector implements both IIndexedBend.Position and IBend.Position, so both contracts
  ''' read and change the same value.
  ''' </summary>
  Private WithEvents _Position As Framework.DataModel.Types.MetaVector
  ''' <summary>
  ''' position of the bend
  ''' </summary>
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property Position() As Framework.DataModel.Types.MetaVector Implements BendContracts.IIndexedBend.Position, TRANSYTDataModel.TRANSYTData.IBend.Position
    Get
      Return Me._Position
    End Get
  End Property

#Region "Constructors and initalisation"

  Public Sub New(ByVal parentIn As PathSegmentNetconBends)
    Me.New(parentIn, True)
  End Sub

  Public Sub New(ByVal parentIn As PathSegmentNetconBends, ByVal SetDefaults As Boolean)
    Me.myParent = parentIn
    ' The owning collection's schema must contain a "Bend" child.
    Me.mySchema = Me.myParent.Schema.Children.Item("Bend")
    Me._AttIndex = New DataTypes.ResultIntField(Me, "Index")
    Me._Position = New Framework.DataModel.Types.MetaVector(Me, "Position")
    ' With SetDefaults False, which WriteXml on the collection uses, both fields keep their
    ' constructed state until loaded.
    If SetDefaults Then
      ' using objects initialisation
      Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttIndex)
      Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Position)
    End If

  End Sub

  ''' <summary>
  ''' Shares the source's schemas without copying values; Merge then calls AddChild to copy the
  ''' index and position.
  ''' </summary>
  Public Sub New(ByVal parentIn As PathSegmentNetconBends, ByVal itemToClone As PathSegmentNetconBend)
    Me.myParent = parentIn
    Me.mySchema = itemToClone.Schema
    Me._AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
    Me._Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)
  End Sub

#End Region

  'Boolean value indicating if the current object is disposed
  Private myDisposed As Boolean

  'readonly property that returns true if the item is already disposed, else false
  Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
    Get
      Return myDisposed
    End Get
  End Property

  ' Releases the unmanaged resources and disposes the managed resources of the bend.
  Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    ' Same guard as the other levels: only the first disposing call releases the two fields and
    ' the parent link.
    If Not Me.myDisposed Then
      If disposing Then
        'Bend Elements
        Me._AttIndex.Dispose()
        Me._AttIndex = Nothing
        Me._Position.Dispose()
        Me._Position = Nothing
        Me.myParent = Nothing
      End If
    End If
    Me.myDisposed = True
  End Sub

  ' Releases all resources used by the bend.
  Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  ''' <summary>
  ''' Returns a new copy under parentIn and leaves this bend unchanged; parentIn must be a
  ''' PathSegmentNetconBends or the cast throws.
  ''' </summary>
  Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
    Dim parent As PathSegmentNetconBends = CType(parentIn, PathSegmentNetconBends)
    Dim returnObject As New PathSegmentNetconBend(parent, Me)
    Call returnObject.AddChild(Me)
    Return returnObject
  End Function

  Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
    ' Throws if itemToCopy is not a PathSegmentNetconBend; otherwise it overwrites both values in
    ' place.
    With CType(itemToCopy, PathSegmentNetconBend)
      Me._AttIndex.CopyFrom(._AttIndex)
      Me._Position.CopyFrom(._Position)
    End With
  End Sub

  ''' <summary>
  ''' Despite its name, this reads: the Index attribute and the Position child element are each
  ''' loaded only when present, and a missing one keeps the current value.
  ''' </summary>
  Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
    Dim xmlA1 As System.Xml.XmlNode = xmlNode.SelectSingleNode("@Index")
    If xmlA1 IsNot Nothing Then
      Me._AttIndex.LoadFromXml(xmlA1)
    End If
    Dim xmlA2 As System.Xml.XmlNode = xmlNode.SelectSingleNode("Position")
    If xmlA2 IsNot Nothing Then
      Me._Position.LoadFromXml(xmlA2)
    End If
  End Sub

  ''' <summary>
  ''' Writes the opening Bend tag with the Index attribute, then the Position element, then the
  ''' closing tag. The attribute is always written, holding whatever ToXmlValue returns between the
  ''' quotes.
  ''' </summary>
  Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
    If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.Schema) Then
      streamWriter.Write("<Bend")
      streamWriter.Write(" Index=""" & Me._AttIndex.ToXmlValue() & """")
      streamWriter.WriteLine(">")
      Dim result As String = Me._Position.SaveToXml()
      ' An empty position is written as a self-closing element, so the Position element is always
      ' present.
      If (result = "") Then
        streamWriter.Write("<Position/>")
      Else
        streamWriter.Write("<Position>" & result & "</Position>")
      End If
      streamWriter.WriteLine("</Bend>")
    End If
  End Sub

  ''' <summary>
  ''' Forwards changes from the index or position upward, and from there through the collection and
  ''' the Netcon node.
  ''' </summary>
  Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) _
      Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
    RaiseEvent DataChangedEvent(sender, e)
  End Sub

End Class

End Namespace
