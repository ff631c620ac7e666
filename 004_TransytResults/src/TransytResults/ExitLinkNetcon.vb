' Holds the netcon settings of one exit link as a three-level tree: ExitLinkNetcon owns five
' boolean movement flags and an ExitLinkNetconBends, which owns an ordered list of
' ExitLinkNetconBend items, each with an index and a position. Each level's constructors either
' build fields from schema children and optionally initialize them, or copy only schemas from an
' existing item. Merge makes such a schema copy under a new parent and then calls AddChild to copy
' values down the tree. WriteXml loads values from an XML node, and WriteText writes element text
' to a stream when the schema is permitted. Each level relays its children's DataChangedEvent
' upward unchanged.
Imports Core

Namespace TransytResults
Public Class ExitLinkNetcon
Implements IDisposable, Core.IModelObject, IMovementSettings
Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
Private m_Parent As TRANSYTDataModel.TRANSYTData.ExitLink
Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.ExitLink
Get
Return m_Parent
End Get
End Property
Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
Get
Return m_Parent
End Get
End Property
Private ReadOnly m_Schema As SchemaModel.SchemaElement
Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
Get
Return m_Schema
End Get
End Property
Private WithEvents _Bends As ExitLinkNetconBends
''' <summary>
''' IMovementSettings reaches the bends through IBendCollection, but it gets the same object that
''' the public Bends property returns.
''' </summary>
Private ReadOnly Property IMovementSettings_Bends() As IBendCollection Implements IMovementSettings.Bends
Get
Return _Bends
End Get
End Property
<Core.CollectionItem(True, False)> Public ReadOnly Property Bends() As ExitLinkNetconBends
Get
Return _Bends
End Get
End Property
Private WithEvents _LeftUserMovement As DataTypes.BoolDataItem
<Core.CollectionItem(True, False)> Public ReadOnly Property LeftUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.LeftUserMovement
Get
Return _LeftUserMovement
End Get
End Property
Private WithEvents _AheadUserMovement As DataTypes.BoolDataItem
<Core.CollectionItem(True, False)> Public ReadOnly Property AheadUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.AheadUserMovement
Get
Return _AheadUserMovement
End Get
End Property
Private WithEvents _RightUserMovement As DataTypes.BoolDataItem
<Core.CollectionItem(True, False)> Public ReadOnly Property RightUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.RightUserMovement
Get
Return _RightUserMovement
End Get
End Property
Private WithEvents _AutoSetUserMovements As DataTypes.BoolDataItem
<Core.CollectionItem(True, False)> Public ReadOnly Property AutoSetUserMovements() As DataTypes.BoolDataItem Implements IMovementSettings.AutoSetUserMovements
Get
Return _AutoSetUserMovements
End Get
End Property
Private WithEvents _ShowPedDoubleHead As DataTypes.BoolDataItem
<Core.CollectionItem(True, False)> Public ReadOnly Property ShowPedDoubleHead() As DataTypes.BoolDataItem Implements IMovementSettings.ShowPedDoubleHead
Get
Return _ShowPedDoubleHead
End Get
End Property

''' <summary>
''' Same as passing SetDefaults True, so the flags get their initial values and the bends list
''' starts with two default bends.
''' </summary>
Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ExitLink)
Me.New(parentIn, True)
End Sub
''' <summary>
''' Looks up the "Netcon" schema child of the parent, so parentIn must be non-null and its schema
''' must have that child. All child objects are created before any initialization runs. With
''' SetDefaults False the flags are left as BoolDataItem constructs them and no default bends are
''' added.
''' </summary>
Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ExitLink, ByVal SetDefaults As Boolean)
m_Parent = parentIn
m_Schema = m_Parent.Schema.Children("Netcon")
Me._Bends = New ExitLinkNetconBends(Me, SetDefaults)
Me._LeftUserMovement = New DataTypes.BoolDataItem(Me, "LeftUserMovement")
Me._AheadUserMovement = New DataTypes.BoolDataItem(Me, "AheadUserMovement")
Me._RightUserMovement = New DataTypes.BoolDataItem(Me, "RightUserMovement")
Me._AutoSetUserMovements = New DataTypes.BoolDataItem(Me, "AutoSetUserMovements")
Me._ShowPedDoubleHead = New DataTypes.BoolDataItem(Me, "ShowPedDoubleHead")
If SetDefaults Then
Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LeftUserMovement)
Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AheadUserMovement)
Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RightUserMovement)
Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AutoSetUserMovements)
Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ShowPedDoubleHead)
End If
End Sub
''' <summary>
''' Copies only schema references from itemToClone, never its values, and the bends list starts with
''' no bends. Merge fills in the values afterwards through AddChild, so using this constructor alone
''' gives an unfilled copy.
''' </summary>
Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ExitLink, ByVal itemToClone As ExitLinkNetcon)
m_Parent = parentIn
m_Schema = itemToClone.Schema
Me._Bends = New ExitLinkNetconBends(Me, itemToClone._Bends)
Me._LeftUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._LeftUserMovement.Schema)
Me._AheadUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._AheadUserMovement.Schema)
Me._RightUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._RightUserMovement.Schema)
Me._AutoSetUserMovements = New DataTypes.BoolDataItem(Me, itemToClone._AutoSetUserMovements.Schema)
Me._ShowPedDoubleHead = New DataTypes.BoolDataItem(Me, itemToClone._ShowPedDoubleHead.Schema)
End Sub
Private m_IsDisposed As Boolean
Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
Get
Return Me.m_IsDisposed
End Get
End Property
''' <summary>
''' Disposes each child and sets it to Nothing, which also unhooks the WithEvents handlers so no
''' further changes are relayed. The flag is set even when disposing is False, and because of the
''' check a second call does nothing.
''' </summary>
Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
If Not (Me.m_IsDisposed) Then
If (disposing) Then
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
m_Parent = Nothing
End If
End If
Me.m_IsDisposed = True
End Sub
Public Overloads Sub Dispose() Implements IDisposable.Dispose
Me.Dispose(True)
GC.SuppressFinalize(Me)
End Sub
''' <summary>
''' Returns a deep copy attached to the given parent and leaves the source unchanged. The clone
''' constructor supplies matching schemas, then AddChild copies the flag values and rebuilds the
''' bends. Both steps are needed, in that order.
''' </summary>
Public Function Merge(ByVal Parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
Dim tParent As TRANSYTDataModel.TRANSYTData.ExitLink = DirectCast(Parent, TRANSYTDataModel.TRANSYTData.ExitLink)

Dim NewItem As New ExitLinkNetcon(tParent, Me)
NewItem.AddChild(Me)
Return NewItem
End Function

Public Sub AddChild(ByVal ItemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
' This throws InvalidCastException if the item is not a ExitLinkNetcon, and Merge fails the same way for
' a parent that is not an ExitLink.
Dim typedItem As ExitLinkNetcon = DirectCast(ItemToCopy, ExitLinkNetcon)

Me._Bends.AddChild(typedItem._Bends)
Me._LeftUserMovement.CopyFrom(typedItem._LeftUserMovement)
Me._AheadUserMovement.CopyFrom(typedItem._AheadUserMovement)
Me._RightUserMovement.CopyFrom(typedItem._RightUserMovement)
Me._AutoSetUserMovements.CopyFrom(typedItem._AutoSetUserMovements)
Me._ShowPedDoubleHead.CopyFrom(typedItem._ShowPedDoubleHead)
End Sub

''' <summary>
''' Loads state from node instead of writing to it. Each child element that is present is read into
''' the matching field, and a field whose element is absent keeps its current value. For example, a
''' node holding only Bends and ShowPedDoubleHead updates those two and leaves the other four flags
''' untouched.
''' </summary>
Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
Dim xmlNode As System.Xml.XmlNode

xmlNode = node.SelectSingleNode("Bends")
If xmlNode IsNot Nothing Then
Me._Bends.WriteXml(xmlNode)
End If
xmlNode = node.SelectSingleNode("LeftUserMovement")
If xmlNode IsNot Nothing Then
Me._LeftUserMovement.ReadXml(xmlNode)
End If
xmlNode = node.SelectSingleNode("AheadUserMovement")
If xmlNode IsNot Nothing Then
Me._AheadUserMovement.ReadXml(xmlNode)
End If
xmlNode = node.SelectSingleNode("RightUserMovement")
If xmlNode IsNot Nothing Then
Me._RightUserMovement.ReadXml(xmlNode)
End If
xmlNode = node.SelectSingleNode("AutoSetUserMovements")
If xmlNode IsNot Nothing Then
Me._AutoSetUserMovements.ReadXml(xmlNode)
End If
xmlNode = node.SelectSingleNode("ShowPedDoubleHead")
If xmlNode IsNot Nothing Then
Me._ShowPedDoubleHead.ReadXml(xmlNode)
End If
End Sub

''' <summary>
''' Writes nothing when PermittedTrafficChecker rejects this schema. Otherwise the output is
''' "&lt;Netcon&gt;" on its own line, then the bends block, then the five flag elements in fixed
''' order on one line, ending with "&lt;/Netcon&gt;" and a line break.
''' </summary>
Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
Dim sValue As String

If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) Then

writer.WriteLine("<Netcon>")

Me._Bends.WriteText(writer)
sValue = Me._LeftUserMovement.WriteXml()
' An empty value string becomes a self-closing element. A non-empty string s becomes
' <LeftUserMovement>s</LeftUserMovement>, with s inserted as returned. The other four flags follow
' the same rule.
If sValue = "" Then
writer.Write("<LeftUserMovement/>")
Else
writer.Write("<LeftUserMovement>" & sValue & "</LeftUserMovement>")
End If
sValue = Me._AheadUserMovement.WriteXml()
If sValue = "" Then
writer.Write("<AheadUserMovement/>")
Else
writer.Write("<AheadUserMovement>" & sValue & "</AheadUserMovement>")
End If
sValue = Me._RightUserMovement.WriteXml()
If sValue = "" Then
writer.Write("<RightUserMovement/>")
Else
writer.Write("<RightUserMovement>" & sValue & "</RightUserMovement>")
End If
sValue = Me._AutoSetUserMovements.WriteXml()
If sValue = "" Then
writer.Write("<AutoSetUserMovements/>")
Else
writer.Write("<AutoSetUserMovements>" & sValue & "</AutoSetUserMovements>")
End If
sValue = Me._ShowPedDoubleHead.WriteXml()
If sValue = "" Then
writer.Write("<ShowPedDoubleHead/>")
Else
writer.Write("<ShowPedDoubleHead>" & sValue & "</ShowPedDoubleHead>")
End If
writer.WriteLine("</Netcon>")
End If

End Sub
''' <summary>
''' Sender is passed through unchanged, so listeners higher up see the leaf that changed, not this
''' object.
''' </summary>
Private Sub Child_DataChanged(ByVal Sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent, _LeftUserMovement.DataChangedEvent, _AheadUserMovement.DataChangedEvent, _RightUserMovement.DataChangedEvent, _AutoSetUserMovements.DataChangedEvent, _ShowPedDoubleHead.DataChangedEvent
RaiseEvent DataChangedEvent(Sender, e)
End Sub
End Class

''' <summary>
''' An ordered collection of bends belonging to one ExitLinkNetcon. Both bend interfaces return this same
''' underlying collection.
''' </summary>
Public Class ExitLinkNetconBends
Implements IDisposable, Core.IModelObject, BendContracts.IBendList, IBendCollection
Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
Private m_Parent As ExitLinkNetcon
Public ReadOnly Property Parent() As ExitLinkNetcon
Get
Return m_Parent
End Get
End Property
Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
Get
Return m_Parent
End Get
End Property
Private ReadOnly m_Schema As SchemaModel.SchemaElement
Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
Get
Return m_Schema
End Get
End Property
''' <summary>
''' Also exposed as an ISortableList through Bends. Because it is a WithEvents field, its
''' DataChangedEvent reaches Child_DataChanged, which relays it upward.
''' </summary>
Private WithEvents _Bends As Core.DataCollection(Of ExitLinkNetconBend)

Private ReadOnly Property IBendList_Bend() As Core.ISchemaEnumerable(Of BendContracts.IIndexedBend) Implements BendContracts.IBendList.Bend
Get
Return _Bends
End Get
End Property

Private ReadOnly Property IBendCollection_Bend() As Core.ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) Implements IBendCollection.Bend
Get
Return _Bends
End Get
End Property

<Core.CollectionItem(True, True)> Public ReadOnly Property Bends() As Core.ISortableList(Of ExitLinkNetconBend)
Get
Return _Bends
End Get
End Property

Public Sub New(ByVal parentIn As ExitLinkNetcon)
Me.New(parentIn, True)
End Sub
''' <summary>
''' Needs the parent's schema to have a "Bends" child. With SetDefaults True the list starts with
''' two default-initialized bends. With False no bends are added, but WriteXml clears the list
''' before loading in any case.
''' </summary>
Public Sub New(ByVal parentIn As ExitLinkNetcon, ByVal SetDefaults As Boolean)
MyBase.New()
m_Parent = parentIn
m_Schema = m_Parent.Schema.Children("Bends")
Me._Bends = New Core.DataCollection(Of ExitLinkNetconBend)(Me, "Bend")
If SetDefaults Then
Me._Bends.Add(New ExitLinkNetconBend(Me, SetDefaults))
Me._Bends.Add(New ExitLinkNetconBend(Me, SetDefaults))
End If
End Sub
''' <summary>
''' Takes only the element schema from itemToClone, so the list starts with no bends. AddChild fills
''' it during Merge.
''' </summary>
Public Sub New(ByVal parentIn As ExitLinkNetcon, ByVal itemToClone As ExitLinkNetconBends)
m_Parent = parentIn
m_Schema = itemToClone.Schema
Me._Bends = New Core.DataCollection(Of ExitLinkNetconBend)(Me, itemToClone._Bends.Schema)
End Sub
Private m_IsDisposed As Boolean
Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
Get
Return Me.m_IsDisposed
End Get
End Property
''' <summary>
''' Each bend is disposed before the list is cleared and released. Child cleanup happens only when
''' disposing is True, but the disposed flag is set either way.
''' </summary>
Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
If Not (Me.m_IsDisposed) Then
If (disposing) Then
Dim itemToDispose As ExitLinkNetconBend
For Each itemToDispose In Me._Bends
itemToDispose.Dispose()
Next
Me._Bends.Clear()
Me._Bends = Nothing
m_Parent = Nothing
End If
End If
Me.m_IsDisposed = True
End Sub
Public Overloads Sub Dispose() Implements IDisposable.Dispose
Me.Dispose(True)
GC.SuppressFinalize(Me)
End Sub
Public Function Merge(ByVal Parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
Dim tParent As ExitLinkNetcon = DirectCast(Parent, ExitLinkNetcon)

Dim NewItem As New ExitLinkNetconBends(tParent, Me)
NewItem.AddChild(Me)
Return NewItem
End Function

''' <summary>
''' Clears this list, then adds a merged copy of each source bend in source order, with each copy's
''' parent set to this collection. For example, merging a source with bends A, B and C into a list
''' holding two default bends leaves exactly three copies, in the order A, B, C.
''' </summary>
Public Sub AddChild(ByVal ItemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
Dim typedItem As ExitLinkNetconBends = DirectCast(ItemToCopy, ExitLinkNetconBends)

Me._Bends.Clear()
Dim itemToLoad As ExitLinkNetconBend
For Each itemToLoad In typedItem._Bends
Me._Bends.Add(DirectCast(itemToLoad.Merge(Me), ExitLinkNetconBend))
Next
End Sub

''' <summary>
''' Replaces the whole list with the Bend child elements of node, kept in document order. Each bend
''' is built with SetDefaults False before loading, so a field missing from its element keeps its
''' unset value rather than a default. A node with no Bend children leaves the list empty.
''' </summary>
Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
Dim xmlNode As System.Xml.XmlNode

Me._Bends.Clear()
Dim xmlNodeList As Xml.XmlNodeList = node.SelectNodes("Bend")
Dim count As Integer = xmlNodeList.Count
Dim num As Integer = 0
Do While (num < count)
xmlNode = xmlNodeList(num)
Dim itemToLoad As New ExitLinkNetconBend(Me, False)
itemToLoad.WriteXml(xmlNode)
Me._Bends.Add(itemToLoad)
num += 1
Loop
End Sub

''' <summary>
''' When the schema is permitted, writes "&lt;Bends&gt;", then each bend in list order, then
''' "&lt;/Bends&gt;". The opening and closing tags each end with a line break.
''' </summary>
Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
Dim itemToSave As ExitLinkNetconBend

If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) Then
writer.WriteLine("<Bends>")
For Each itemToSave In Me._Bends
itemToSave.WriteText(writer)
Next
writer.WriteLine("</Bends>")
End If

End Sub
Private Sub Child_DataChanged(ByVal Sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent
RaiseEvent DataChangedEvent(Sender, e)
End Sub
End Class

Public Class ExitLinkNetconBend
Implements IDisposable, Core.IModelObject, Framework.DataModel.IHasIndex, Core.IMembershipItem, BendContracts.IIndexedBend, TRANSYTDataModel.TRANSYTData.IBend
Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
Private m_Parent As ExitLinkNetconBends
Public ReadOnly Property Parent() As ExitLinkNetconBends
Get
Return m_Parent
End Get
End Property
Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
Get
Return m_Parent
End Get
End Property
Private ReadOnly m_Schema As SchemaModel.SchemaElement
Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
Get
Return m_Schema
End Get
End Property
''' <summary>
''' A plain flag with no effect inside this class; it just stores and returns whatever is set
''' through IMembershipItem.
''' </summary>
Private m_IsInCollection As Boolean = False
Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
Get
Return m_IsInCollection
End Get
Set(ByVal pIsInCollection As Boolean)
m_IsInCollection = pIsInCollection
End Set
End Property
''' <summary>
''' In XML, Index is an attribute of the Bend element, while Position is a child element, and both
''' WriteXml and WriteText keep that split.
''' </summary>
Private WithEvents _AttIndex As DataTypes.ResultIntField

<Core.CollectionItem(True, False)> Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
Get
Return _AttIndex
End Get
End Property

Private WithEvents _Position As Framework.DataModel.Types.MetaVector
<Core.CollectionItem(True, False)> Public ReadOnly Property Position() As Framework.DataModel.Types.MetaVector Implements BendContracts.IIndexedBend.Position, TRANSYTDataModel.TRANSYTData.IBend.Position
Get
Return _Position
End Get
End Property

Public Sub New(ByVal parentIn As ExitLinkNetconBends)
Me.New(parentIn, True)
End Sub
''' <summary>
''' Needs the parent collection's schema to have a "Bend" child. Index and Position receive default
''' values only when SetDefaults is True.
''' </summary>
Public Sub New(ByVal parentIn As ExitLinkNetconBends, ByVal SetDefaults As Boolean)
MyBase.New()
m_Parent = parentIn
m_Schema = m_Parent.Schema.Children("Bend")
Me._AttIndex = New DataTypes.ResultIntField(Me, "Index")
Me._Position = New Framework.DataModel.Types.MetaVector(Me, "Position")

If (SetDefaults) Then
Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttIndex)
Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Position)
End If
End Sub
''' <summary>
''' Copies schemas only. The values arrive when Merge calls AddChild.
''' </summary>
Public Sub New(ByVal parentIn As ExitLinkNetconBends, ByVal itemToClone As ExitLinkNetconBend)
MyBase.New()
m_Parent = parentIn
m_Schema = itemToClone.Schema
Me._AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
Me._Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)
End Sub
Private m_IsDisposed As Boolean
Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
Get
Return Me.m_IsDisposed
End Get
End Property
Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
If Not (Me.m_IsDisposed) Then
If (disposing) Then
Me._AttIndex.Dispose()
Me._AttIndex = Nothing
Me._Position.Dispose()
Me._Position = Nothing
m_Parent = Nothing
End If
End If
Me.m_IsDisposed = True
End Sub
Public Overloads Sub Dispose() Implements IDisposable.Dispose
Me.Dispose(True)
GC.SuppressFinalize(Me)
End Sub
''' <summary>
''' Returns a copy whose parent is the given collection but does not add it to that collection's
''' list. The caller does that, as ExitLinkNetconBends.AddChild does.
''' </summary>
Public Function Merge(ByVal Parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
Dim tParent As ExitLinkNetconBends = DirectCast(Parent, ExitLinkNetconBends)

Dim NewItem As New ExitLinkNetconBend(tParent, Me)
NewItem.AddChild(Me)
Return NewItem
End Function

Public Sub AddChild(ByVal ItemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
Dim typedItem As ExitLinkNetconBend = DirectCast(ItemToCopy, ExitLinkNetconBend)

Me._AttIndex.CopyFrom(typedItem._AttIndex)
Me._Position.CopyFrom(typedItem._Position)
End Sub

''' <summary>
''' Reads Index from the Index attribute and Position from the Position child element. If either is
''' absent, that field keeps its current value; for example, a Bend element with an Index attribute
''' but no Position child loads only the index.
''' </summary>
Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
Dim xmlNode As System.Xml.XmlNode

xmlNode = node.SelectSingleNode("@Index")
If xmlNode IsNot Nothing Then
Me._AttIndex.LoadFromXml(xmlNode)
End If
xmlNode = node.SelectSingleNode("Position")
If xmlNode IsNot Nothing Then
Me._Position.LoadFromXml(xmlNode)
End If
End Sub

''' <summary>
''' The output is "&lt;Bend Index=" plus v between quote characters (Chr(34)) and "&gt;" on one
''' line, where v is ToXmlValue as returned. The Position element and "&lt;/Bend&gt;" follow on the
''' next line, and an empty Position value is written as "&lt;Position/&gt;".
''' </summary>
Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
Dim sValue As String

If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) Then

writer.Write("<Bend")

writer.Write(" Index=" & Chr(34) & Me._AttIndex.ToXmlValue() & Chr(34))

writer.WriteLine(">")

sValue = Me._Position.SaveToXml()
If sValue = "" Then
writer.Write("<Position/>")
Else
writer.Write("<Position>" & sValue & "</Position>")
End If
writer.WriteLine("</Bend>")
End If

End Sub
''' <summary>
''' Changes to Index or Position travel up through ExitLinkNetconBends to ExitLinkNetcon, with the
''' original sender kept.
''' </summary>
Private Sub Child_DataChanged(ByVal Sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
RaiseEvent DataChangedEvent(Sender, e)
End Sub
End Class

End Namespace
