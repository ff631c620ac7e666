' Models a Netcon node that sits under a FeederPathSegment and holds five boolean movement flags
' plus a Bends list, where each Bend has an Index and a Position. Each level finds its schema
' element by child name under its parent's schema while it is being constructed, so a parent must
' have its schema set before its children are built. WriteXml(XmlNode) loads data by walking down
' the levels from a supplied node. WriteText walks down the same levels and emits nested Netcon,
' Bends and Bend elements. Merge at any level builds an empty clone against the same schema, then
' AddChild fills it by copying values and recursively merging bends; change events from fields and
' bends are re-raised unchanged at every level.
Imports System.Xml
Imports Framework.DataModel.Types
Imports Core
Imports SchemaModel
Imports DataTypes
Imports BendContracts
Imports Utilities

Namespace TransytResults
''' <summary>
''' Owns its Bends list and five flag fields, disposes them, and exposes them both directly and
''' through IMovementSettings.
''' </summary>
Public Class FeederPathSegmentNetcon
    Implements IDisposable, IModelObject, IMovementSettings
#Region "Auto-Generated Code-------------------------------- DO NOT MODIFY by hand"

#Region "Events-------------------------------------------------"
    ''' <summary>
    ''' Raised only from Child_DataChanged, passing the changed child's sender and args through
    ''' untouched.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region

#Region "Construction/Destruction Methods-----------------------"
    ''' <summary>
    ''' Set once by whichever constructor runs, and cleared to Nothing by Dispose.
    ''' </summary>
    Private ParentValue As FeederPathSegment
#Region "Parent"
    Public ReadOnly Property Parent() As FeederPathSegment
        Get
            Return ParentValue
        End Get
    End Property
    ''' <summary>
    ''' Gives IHierarchyNode callers the same object as Parent, typed as IModelObject.
    ''' </summary>
    Private ReadOnly Property Parent_ As IModelObject Implements IHierarchyNode.Parent
        Get
            Return ParentValue
        End Get
    End Property
#End Region ' Parent
#Region "Schema"
    ''' <summary>
    ''' ReadOnly, so only a constructor can assign it: the defaults path finds "Netcon" under the
    ''' parent's schema, and the clone path reuses the source's element.
    ''' </summary>
    Private ReadOnly SchemaValue As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return SchemaValue
        End Get
    End Property
#End Region ' Schema
#End Region ' Construction/Destruction Methods

#Region "Children------------------------------------------------"
#Region "Bends"
    ''' <summary>
    ''' Declared WithEvents so Child_DataChanged hears its changes; Dispose sets it to Nothing,
    ''' which also detaches that handler.
    ''' </summary>
    Private WithEvents _Bends As FeederPathSegmentNetconBends
    ''' <summary>
    ''' The same FeederPathSegmentNetconBends is exposed through IMovementSettings as an IBendCollection.
    ''' </summary>
    Private ReadOnly Property IMovementSettings_Bends() As IBendCollection Implements IMovementSettings.Bends
        Get
            Return _Bends
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property Bends() As FeederPathSegmentNetconBends
        Get
            Return _Bends
        End Get
    End Property
#End Region ' Bends
#Region "LeftUserMovement"
    ''' <summary>
    ''' In the defaults constructor this is built from its element name, and in the clone
    ''' constructor from the source field's schema.
    ''' </summary>
    Private WithEvents _LeftUserMovement As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property LeftUserMovement() As BoolDataItem Implements IMovementSettings.LeftUserMovement
        Get
            Return _LeftUserMovement
        End Get
    End Property
#End Region ' LeftUserMovement
#Region "AheadUserMovement"
    Private WithEvents _AheadUserMovement As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property AheadUserMovement() As BoolDataItem Implements IMovementSettings.AheadUserMovement
        Get
            Return _AheadUserMovement
        End Get
    End Property
#End Region ' AheadUserMovement
#Region "RightUserMovement"
    Private WithEvents _RightUserMovement As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property RightUserMovement() As BoolDataItem Implements IMovementSettings.RightUserMovement
        Get
            Return _RightUserMovement
        End Get
    End Property
#End Region ' RightUserMovement
#Region "AutoSetUserMovements"
    Private WithEvents _AutoSetUserMovements As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property AutoSetUserMovements() As BoolDataItem Implements IMovementSettings.AutoSetUserMovements
        Get
            Return _AutoSetUserMovements
        End Get
    End Property
#End Region ' AutoSetUserMovements
#Region "ShowPedDoubleHead"
    Private WithEvents _ShowPedDoubleHead As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property ShowPedDoubleHead() As BoolDataItem Implements IMovementSettings.ShowPedDoubleHead
        Get
            Return _ShowPedDoubleHead
        End Get
    End Property
#End Region ' ShowPedDoubleHead
#End Region ' Children

#Region "Constructors-------------------------------------------"
    ''' <summary>
    ''' Shorthand for SetDefaults True, which also gives the Bends list two default bends.
    ''' </summary>
    Public Sub New(ByVal parentIn As FeederPathSegment)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' SetDefaults is passed down to the Bends constructor, so False leaves the bend list empty and
    ''' keeps the five flags out of InitializeFieldValue.
    ''' </summary>
    Public Sub New(ByVal parentIn As FeederPathSegment, ByVal SetDefaults As Boolean)
        ParentValue = parentIn
        ' SchemaValue must be set before the children are built, because the FeederPathSegmentNetconBends constructor
        ' reads this object's Schema to find "Bends". parentIn must not be Nothing.
        SchemaValue = ParentValue.Schema.Children("Netcon")

        _Bends = New FeederPathSegmentNetconBends(Me, SetDefaults)
        _LeftUserMovement = New BoolDataItem(Me, "LeftUserMovement")
        _AheadUserMovement = New BoolDataItem(Me, "AheadUserMovement")
        _RightUserMovement = New BoolDataItem(Me, "RightUserMovement")
        _AutoSetUserMovements = New BoolDataItem(Me, "AutoSetUserMovements")
        _ShowPedDoubleHead = New BoolDataItem(Me, "ShowPedDoubleHead")

        ' Defaults are applied only after every flag exists, because each flag needs this object
        ' as its already-built parent.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_LeftUserMovement)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AheadUserMovement)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_RightUserMovement)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoSetUserMovements)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ShowPedDoubleHead)
        End If
    End Sub
    ''' <summary>
    ''' Copies only schemas, never values: every field and the Bends list are created fresh against
    ''' the source's schema elements. Merge relies on a following AddChild call to copy the data.
    ''' </summary>
    Public Sub New(ByVal parentIn As FeederPathSegment, ByVal itemToClone As FeederPathSegmentNetcon)
        ParentValue = parentIn
        SchemaValue = itemToClone.Schema

        ' The bends clone constructor adds no bends, so this list starts with zero items whatever
        ' the source holds.
        _Bends = New FeederPathSegmentNetconBends(Me, itemToClone._Bends)
        _LeftUserMovement = New BoolDataItem(Me, itemToClone._LeftUserMovement.Schema)
        _AheadUserMovement = New BoolDataItem(Me, itemToClone._AheadUserMovement.Schema)
        _RightUserMovement = New BoolDataItem(Me, itemToClone._RightUserMovement.Schema)
        _AutoSetUserMovements = New BoolDataItem(Me, itemToClone._AutoSetUserMovements.Schema)
        _ShowPedDoubleHead = New BoolDataItem(Me, itemToClone._ShowPedDoubleHead.Schema)
    End Sub
#End Region ' Constructors

#Region "System.IDisposable Methods-----------------------------"
    ''' <summary>
    ''' Becomes True on the first Dispose call, and later calls then skip the cleanup block.
    ''' </summary>
    Private disposedValue As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property
    ''' <summary>
    ''' With disposing True, each child is disposed in declaration order and the references to it
    ''' and to the parent are dropped, so the child properties return Nothing afterwards. With
    ''' False, only the flag is set.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                _Bends.Dispose()
                _Bends = Nothing
                _LeftUserMovement.Dispose()
                _LeftUserMovement = Nothing
                _AheadUserMovement.Dispose()
                _AheadUserMovement = Nothing
                _RightUserMovement.Dispose()
                _RightUserMovement = Nothing
                _AutoSetUserMovements.Dispose()
                _AutoSetUserMovements = Nothing
                _ShowPedDoubleHead.Dispose()
                _ShowPedDoubleHead = Nothing
                ParentValue = Nothing
            End If
        End If
        ' Sits outside both Ifs, so the object counts as disposed even when disposing is False.
        disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the runtime not to finalize this object, because cleanup has already run.
        GC.SuppressFinalize(Me)
    End Sub
#End Region ' System.IDisposable Methods

#Region "IModelObject Methods-------------------------------------"
    ''' <summary>
    ''' This builds a new instance under Parent that shares this object's schema, then copies the
    ''' values across with AddChild. Parent must be a FeederPathSegment, or the CType throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal Parent As IModelObject) As IModelObject Implements IModelObject.Merge
        ' For example, merging into segment P gives a Netcon whose Parent is P, whose five flags
        ' match this one, and whose Bends holds fresh copies of this object's bends in the same
        ' order.
        Dim ParentAsSpecificType As FeederPathSegment = CType(Parent, FeederPathSegment)
        Dim ResultAsSpecificType As FeederPathSegmentNetcon = _
            New FeederPathSegmentNetcon(ParentAsSpecificType, Me)
        ' The result receives this object as the source, so values flow from Me into the new
        ' instance.
        ResultAsSpecificType.AddChild(Me)
        Return ResultAsSpecificType
    End Function
    ''' <summary>
    ''' Replaces rather than appends: the bend list is cleared and rebuilt from item's bends, and
    ''' each flag is overwritten from item's matching flag. A non-Netcon argument makes CType throw
    ''' InvalidCastException.
    ''' </summary>
    Public Sub AddChild(ByVal itemToImplement As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim item As FeederPathSegmentNetcon = CType(itemToImplement, FeederPathSegmentNetcon)
        _Bends.AddChild(item._Bends)
        _LeftUserMovement.CopyFrom(item._LeftUserMovement)
        _AheadUserMovement.CopyFrom(item._AheadUserMovement)
        _RightUserMovement.CopyFrom(item._RightUserMovement)
        _AutoSetUserMovements.CopyFrom(item._AutoSetUserMovements)
        _ShowPedDoubleHead.CopyFrom(item._ShowPedDoubleHead)
    End Sub
#End Region ' IModelObject Methods

#Region "IO--- Read, Write, and Purge Data Methods-------------"
    ''' <summary>
    ''' Despite its name, this loads state from the direct children of XmlNodeIn. A missing child
    ''' element leaves the current value as it is, so a partial node updates only what it names. A
    ''' Bends child that is present replaces the whole bend list.
    ''' </summary>
    Public Sub WriteXml(ByVal XmlNodeIn As XmlNode) Implements IModelObject.WriteXml
        Dim NetconNode As XmlNode
        ' A plain name in SelectSingleNode matches only direct children, and when the name
        ' repeats, only the first match is used.
        NetconNode = XmlNodeIn.SelectSingleNode("Bends")
        If NetconNode IsNot Nothing Then _Bends.WriteXml(NetconNode)
        NetconNode = XmlNodeIn.SelectSingleNode("LeftUserMovement")
        If NetconNode IsNot Nothing Then _LeftUserMovement.ReadXml(NetconNode)
        NetconNode = XmlNodeIn.SelectSingleNode("AheadUserMovement")
        If NetconNode IsNot Nothing Then _AheadUserMovement.ReadXml(NetconNode)
        NetconNode = XmlNodeIn.SelectSingleNode("RightUserMovement")
        If NetconNode IsNot Nothing Then _RightUserMovement.ReadXml(NetconNode)
        NetconNode = XmlNodeIn.SelectSingleNode("AutoSetUserMovements")
        If NetconNode IsNot Nothing Then _AutoSetUserMovements.ReadXml(NetconNode)
        NetconNode = XmlNodeIn.SelectSingleNode("ShowPedDoubleHead")
        If NetconNode IsNot Nothing Then _ShowPedDoubleHead.ReadXml(NetconNode)
    End Sub
    ''' <summary>
    ''' Emits nothing when PermittedTrafficChecker rejects this schema, so the whole Netcon subtree,
    ''' bends included, is left out. The output order does not matter for loading, because WriteXml
    ''' looks children up by name.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriterIn As System.IO.StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, SchemaValue) Then
            ' Opening and closing tags use WriteLine while the flags use Write, so all five flags
            ' end up on a single line between the Bends block and </Netcon>.
            streamWriterIn.WriteLine( _
                "<Netcon>")

            _Bends.WriteText(streamWriterIn)
            ' An empty value string gives a self-closing element: "" becomes <LeftUserMovement/>.
            ' Any other value is wrapped in an opening and closing tag.
            Dim LeftUserMovementValue As String = _LeftUserMovement.WriteXml()
            If LeftUserMovementValue = "" Then
                streamWriterIn.Write("<LeftUserMovement/>")
            Else
                streamWriterIn.Write("<LeftUserMovement>" & LeftUserMovementValue & "</LeftUserMovement>")
            End If
            Dim AheadUserMovementValue As String = _AheadUserMovement.WriteXml()
            If AheadUserMovementValue = "" Then
                streamWriterIn.Write("<AheadUserMovement/>")
            Else
                streamWriterIn.Write("<AheadUserMovement>" & AheadUserMovementValue & "</AheadUserMovement>")
            End If
            Dim RightUserMovementValue As String = _RightUserMovement.WriteXml()
            If RightUserMovementValue = "" Then
                streamWriterIn.Write("<RightUserMovement/>")
            Else
                streamWriterIn.Write("<RightUserMovement>" & RightUserMovementValue & "</RightUserMovement>")
            End If
            Dim AutoSetUserMovementsValue As String = _AutoSetUserMovements.WriteXml()
            If AutoSetUserMovementsValue = "" Then
                streamWriterIn.Write("<AutoSetUserMovements/>")
            Else
                streamWriterIn.Write("<AutoSetUserMovements>" & AutoSetUserMovementsValue & "</AutoSetUserMovements>")
            End If
            Dim ShowPedDoubleHeadValue As String = _ShowPedDoubleHead.WriteXml()
            If ShowPedDoubleHeadValue = "" Then
                streamWriterIn.Write("<ShowPedDoubleHead/>")
            Else
                streamWriterIn.Write("<ShowPedDoubleHead>" & ShowPedDoubleHeadValue & "</ShowPedDoubleHead>")
            End If

            streamWriterIn.WriteLine( _
                "</Netcon>")
        End If
    End Sub
#End Region ' IO--- Read, Write, and Purge Data Methods

#Region "Child Events-------------------------------------------"
    ''' <summary>
    ''' A single handler serves all six children, and the sender stays the child that changed rather
    ''' than this Netcon.
    ''' </summary>
    Private Sub Child_DataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _Bends.DataChangedEvent, _LeftUserMovement.DataChangedEvent, _AheadUserMovement.DataChangedEvent, _RightUserMovement.DataChangedEvent, _AutoSetUserMovements.DataChangedEvent, _ShowPedDoubleHead.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub
#End Region ' Child Events
#End Region ' Auto-Generated Code-------------------------------- DO NOT MODIFY by hand
End Class
''' <summary>
''' Holds the ordered bends of one Netcon and presents that one collection through IBendList,
''' IBendCollection and ISortableList.
''' </summary>
Public Class FeederPathSegmentNetconBends
    Implements IDisposable, IModelObject, IBendList, IBendCollection
#Region "Auto-Generated Code-------------------------------- DO NOT MODIFY by hand"
#Region "Events-------------------------------------------------"
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region

#Region "Construction/Destruction Methods-----------------------"
    ''' <summary>
    ''' Set by the constructors and cleared by Dispose.
    ''' </summary>
    Private ParentValue As FeederPathSegmentNetcon
#Region "Parent"
    Public ReadOnly Property Parent() As FeederPathSegmentNetcon
        Get
            Return ParentValue
        End Get
    End Property
    Private ReadOnly Property Parent_ As IModelObject Implements IHierarchyNode.Parent
        Get
            Return ParentValue
        End Get
    End Property
#End Region ' Parent
#Region "Schema"
    Private ReadOnly SchemaValue As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return SchemaValue
        End Get
    End Property
#End Region ' Schema
#End Region ' Construction/Destruction Methods

#Region "Children------------------------------------------------"
#Region "Bends"
    ''' <summary>
    ''' All three properties below return this same instance, so a change made through one view
    ''' shows up in the others.
    ''' </summary>
    Private WithEvents _Bends As DataCollection(Of FeederPathSegmentNetconBend)
    Private ReadOnly Property IBendList_Bend() As ISchemaEnumerable(Of IIndexedBend) Implements IBendList.Bend
        Get
            Return _Bends
        End Get
    End Property
    Private ReadOnly Property IBendCollection_Bend() As ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) Implements IBendCollection.Bend
        Get
            Return _Bends
        End Get
    End Property
    <CollectionItem(True, True)> _
    Public ReadOnly Property Bends() As ISortableList(Of FeederPathSegmentNetconBend)
        Get
            Return _Bends
        End Get
    End Property
#End Region ' Bends
#End Region ' Children

#Region "Constructors-------------------------------------------"
    ''' <summary>
    ''' Shorthand for SetDefaults True, which creates two default bends.
    ''' </summary>
    Public Sub New(ByVal parentIn As FeederPathSegmentNetcon)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' With SetDefaults True, exactly two bends are added, each also built with defaults. With
    ''' False, the list starts empty, as WriteXml needs before it reads bends.
    ''' </summary>
    Public Sub New(ByVal parentIn As FeederPathSegmentNetcon, ByVal SetDefaults As Boolean)
        ParentValue = parentIn
        ' This is likewise set before any FeederPathSegmentNetconBend is created, since each FeederPathSegmentNetconBend looks up "Bend" under
        ' this schema.
        SchemaValue = ParentValue.Schema.Children("Bends")

        ' "Bend" names the item element, and each bend finds its own schema as "Bend" under this
        ' list's schema.
        _Bends = New DataCollection(Of FeederPathSegmentNetconBend)(Me, "Bend")
        If SetDefaults Then
            _Bends.Add(New FeederPathSegmentNetconBend(Me, SetDefaults))
            _Bends.Add(New FeederPathSegmentNetconBend(Me, SetDefaults))
        End If
    End Sub
    ''' <summary>
    ''' Builds an empty collection that uses the source collection's schema; AddChild is what copies
    ''' the bends afterwards.
    ''' </summary>
    Public Sub New(ByVal parentIn As FeederPathSegmentNetcon, ByVal itemToClone As FeederPathSegmentNetconBends)
        ParentValue = parentIn
        SchemaValue = itemToClone.Schema

        _Bends = New DataCollection(Of FeederPathSegmentNetconBend)(Me, itemToClone._Bends.Schema)
    End Sub
#End Region ' Constructors

#Region "System.IDisposable Methods-----------------------------"
    Private disposedValue As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property
    ''' <summary>
    ''' Bends are disposed through an explicit enumerator, so the enumerator is still disposed in
    ''' Finally if one bend's Dispose throws. The list is cleared only after the loop has finished.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Dim enumInstance As IEnumerator(Of FeederPathSegmentNetconBend) = Nothing
        If Not disposedValue Then
            If disposing Then
                Try
                    enumInstance = _Bends.GetEnumerator
                    Do While enumInstance.MoveNext
                        enumInstance.Current.Dispose()
                    Loop
                Finally
                    If enumInstance IsNot Nothing Then
                        enumInstance.Dispose()
                    End If
                End Try
                _Bends.Clear()
                _Bends = Nothing
                ParentValue = Nothing
            End If
        End If
        disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region ' System.IDisposable Methods

#Region "IModelObject Methods-------------------------------------"
    ''' <summary>
    ''' The result shares this list's schema and is filled by AddChild with a copy of every bend.
    ''' Parent must be a FeederPathSegmentNetcon.
    ''' </summary>
    Public Function Merge(ByVal Parent As IModelObject) As IModelObject Implements IModelObject.Merge
        ' For example, a source holding bends A and B merged into Netcon N gives a new list under
        ' N with two new bends carrying A's and B's Index and Position, in that order.
        Dim ParentAsSpecificType As FeederPathSegmentNetcon = CType(Parent, FeederPathSegmentNetcon)
        Dim ResultAsSpecificType As FeederPathSegmentNetconBends = _
            New FeederPathSegmentNetconBends(ParentAsSpecificType, Me)
        ResultAsSpecificType.AddChild(Me)
        Return ResultAsSpecificType
    End Function
    ''' <summary>
    ''' Clears the list, then appends a merged copy of each of item's bends, keeping their order.
    ''' Passing this same list empties it before the loop reads it, so the result has zero bends.
    ''' </summary>
    Public Sub AddChild(ByVal itemToImplement As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim item As FeederPathSegmentNetconBends = CType(itemToImplement, FeederPathSegmentNetconBends)
        _Bends.Clear()
        For Each child As FeederPathSegmentNetconBend In item._Bends
            ' Merge(Me) builds each copy with this list as its parent, so no copy points back at
            ' the source list.
            _Bends.Add(CType(child.Merge(Me), FeederPathSegmentNetconBend))
        Next
    End Sub
#End Region ' IModelObject Methods

#Region "IO--- Read, Write, and Purge Data Methods-------------"
    ''' <summary>
    ''' Loads rather than writes: existing bends are dropped, and one bend is created for each
    ''' direct Bend child, in document order. A node with no Bend children leaves the list empty.
    ''' </summary>
    Public Sub WriteXml(ByVal XmlNodeIn As XmlNode) Implements IModelObject.WriteXml
        _Bends.Clear()
        For Each BendsNode As XmlNode In XmlNodeIn.SelectNodes("Bend")
            ' Created with SetDefaults False, so only values present in the XML are set, and an
            ' absent Index or Position skips InitializeFieldValue.
            Dim ChildVariable As New FeederPathSegmentNetconBend(Me, False)
            ChildVariable.WriteXml(BendsNode)
            _Bends.Add(ChildVariable)
        Next
    End Sub
    ''' <summary>
    ''' With zero bends this still writes an empty &lt;Bends&gt;&lt;/Bends&gt; pair, as long as the
    ''' schema is permitted. Each bend also runs its own permission check and may be left out.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriterIn As System.IO.StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, SchemaValue) Then
            streamWriterIn.WriteLine("<Bends>")
            For Each childVariable As FeederPathSegmentNetconBend In _Bends
                childVariable.WriteText(streamWriterIn)
            Next
            streamWriterIn.WriteLine("</Bends>")
        End If
    End Sub
#End Region ' IO--- Read, Write, and Purge Data Methods

#Region "Child Events-------------------------------------------"
    ''' <summary>
    ''' Bend changes are passed up with the original sender, so FeederPathSegmentNetcon listeners receive the FeederPathSegmentNetconBend
    ''' or field that changed.
    ''' </summary>
    Private Sub Child_DataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _Bends.DataChangedEvent
        ' Events come through the collection's DataChangedEvent, so this list re-raises them
        ' without knowing which bend changed.
        RaiseEvent DataChangedEvent(sender, args)
    End Sub
#End Region ' Child Events
#End Region ' Auto-Generated Code-------------------------------- DO NOT MODIFY by hand

End Class
''' <summary>
''' One bend point of a Netcon, serving the same Index and Position to IIndexedBend, IBend and
''' IHasIndex callers.
''' </summary>
Public Class FeederPathSegmentNetconBend
    Implements IDisposable, IModelObject, Framework.DataModel.IHasIndex, IMembershipItem, IIndexedBend, TRANSYTDataModel.TRANSYTData.IBend
#Region "Auto-Generated Code-------------------------------- DO NOT MODIFY by hand"

#Region "Events-------------------------------------------------"
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region

#Region "Construction/Destruction Methods-----------------------"
    Private ParentValue As FeederPathSegmentNetconBends
#Region "Parent"
    Public ReadOnly Property Parent() As FeederPathSegmentNetconBends
        Get
            Return ParentValue
        End Get
    End Property
    Private ReadOnly Property Parent_ As IModelObject Implements IHierarchyNode.Parent
        Get
            Return ParentValue
        End Get
    End Property
#End Region ' Parent
#Region "Schema"
    Private ReadOnly SchemaValue As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return SchemaValue
        End Get
    End Property
#End Region ' Schema
#Region "Used when stored in a collection"
    ''' <summary>
    ''' Starts as False and is exposed through IMembershipItem; this class only stores the value,
    ''' and neither Merge nor the clone constructor copies it.
    ''' </summary>
    Private isInCollectionValue As Boolean = False
    Public Property IsInCollection As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return isInCollectionValue
        End Get
        Set(value As Boolean)
            isInCollectionValue = value
        End Set
    End Property
#End Region
#End Region ' Construction/Destruction Methods

#Region "Attributes----------------------------------------------"
#Region "Index"
    ''' <summary>
    ''' Index is stored as an XML attribute, while Position is stored as a child element.
    ''' </summary>
    Private WithEvents _AttIndex As ResultIntField
    <CollectionItem(True, False)> _
    Public ReadOnly Property Index() As ResultIntField Implements Framework.DataModel.IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property
#End Region ' Index
#Region "Position"
    Private WithEvents _Position As MetaVector
    <CollectionItem(True, False)> _
    Public ReadOnly Property Position() As MetaVector Implements IIndexedBend.Position, TRANSYTDataModel.TRANSYTData.IBend.Position
        Get
            Return _Position
        End Get
    End Property
#End Region ' Position
#End Region ' Attributes

#Region "Constructors-------------------------------------------"
    Public Sub New(ByVal parentIn As FeederPathSegmentNetconBends)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' SchemaValue is set first because both fields are created under it as children.
    ''' </summary>
    Public Sub New(ByVal parentIn As FeederPathSegmentNetconBends, ByVal SetDefaults As Boolean)
        ParentValue = parentIn
        SchemaValue = ParentValue.Schema.Children("Bend")

        _AttIndex = New ResultIntField(Me, "Index")
        _Position = New MetaVector(Me, "Position")
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
        End If
    End Sub
    ''' <summary>
    ''' Copies only the field schemas; Merge then calls AddChild to copy the Index and Position
    ''' values.
    ''' </summary>
    Public Sub New(ByVal parentIn As FeederPathSegmentNetconBends, ByVal itemToClone As FeederPathSegmentNetconBend)
        ParentValue = parentIn
        SchemaValue = itemToClone.Schema

        _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
        _Position = New MetaVector(Me, itemToClone._Position.Schema)
    End Sub
#End Region ' Constructors

#Region "System.IDisposable Methods-----------------------------"
    Private disposedValue As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property
    ''' <summary>
    ''' Follows the same pattern as the other levels: fields are disposed and set to Nothing, and
    ''' the flag is set even when disposing is False.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                _AttIndex.Dispose()
                _AttIndex = Nothing
                _Position.Dispose()
                _Position = Nothing
                ParentValue = Nothing
            End If
        End If
        disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region ' System.IDisposable Methods

#Region "IModelObject Methods-------------------------------------"
    ''' <summary>
    ''' The result shares this bend's schema, and AddChild then copies Index and Position. Parent
    ''' must be a FeederPathSegmentNetconBends.
    ''' </summary>
    Public Function Merge(ByVal Parent As IModelObject) As IModelObject Implements IModelObject.Merge
        ' For example, merging a bend with a given Index and Position into list L gives a new bend
        ' whose Parent is L and that carries the same Index and Position.
        Dim ParentAsSpecificType As FeederPathSegmentNetconBends = CType(Parent, FeederPathSegmentNetconBends)
        Dim ResultAsSpecificType As FeederPathSegmentNetconBend = _
            New FeederPathSegmentNetconBend(ParentAsSpecificType, Me)
        ResultAsSpecificType.AddChild(Me)
        Return ResultAsSpecificType
    End Function
    Public Sub AddChild(ByVal itemToImplement As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' A non-bend argument makes CType throw InvalidCastException before anything is copied.
        Dim item As FeederPathSegmentNetconBend = CType(itemToImplement, FeederPathSegmentNetconBend)
        _AttIndex.CopyFrom(item._AttIndex)
        _Position.CopyFrom(item._Position)
    End Sub
#End Region ' IModelObject Methods

#Region "IO--- Read, Write, and Purge Data Methods-------------"
    Public Sub WriteXml(ByVal XmlNodeIn As XmlNode) Implements IModelObject.WriteXml
        Dim Node As XmlNode
        Node = XmlNodeIn.SelectSingleNode("@Index")
        If Node IsNot Nothing Then
            _AttIndex.LoadFromXml(Node)
        End If
        Node = XmlNodeIn.SelectSingleNode("Position")
        If Node IsNot Nothing Then
            _Position.LoadFromXml(Node)
        End If
    End Sub
    ''' <summary>
    ''' Writes &lt;Bend Index="..."&gt; as one line, then Position on the next line, then
    ''' &lt;/Bend&gt;. Nothing is written at all when the schema is not permitted.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriterIn As System.IO.StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, SchemaValue) Then
            streamWriterIn.Write("<Bend")

            ' The Index attribute is always written, with whatever ToXmlValue returns placed
            ' between the quotes.
            streamWriterIn.Write(" Index=""")
            streamWriterIn.Write(_AttIndex.ToXmlValue())
            streamWriterIn.Write("""")

            streamWriterIn.WriteLine(">")

            ' An empty result gives <Position/>; any other text is wrapped in Position tags.
            Dim PositionValue As String = _Position.SaveToXml()
            If PositionValue = "" Then
                streamWriterIn.Write("<Position/>")
            Else
                streamWriterIn.Write("<Position>" & PositionValue & "</Position>")
            End If

            streamWriterIn.WriteLine("</Bend>")
        End If
    End Sub
#End Region ' IO--- Read, Write, and Purge Data Methods

#Region "Child Events-------------------------------------------"
    ''' <summary>
    ''' Changes to Index or Position pass up with the field itself as sender, so the Bends list and
    ''' the Netcon see the exact field that changed.
    ''' </summary>
    Private Sub Child_DataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub
#End Region ' Child Events
#End Region ' Auto-Generated Code-------------------------------- DO NOT MODIFY by hand
End Class
End Namespace
