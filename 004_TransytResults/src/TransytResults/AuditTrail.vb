' Holds a network's audit-trail settings as a tree of model nodes. NetworkAuditTrail owns a
' custom-status list, an event-log list and two Boolean flags, and each list section owns its
' items. Every node keeps its parent and a schema element taken by name from the parent's schema.
' Each node loads itself from an XmlNode by picking child elements by name, and writes itself as
' tagged text only when PermittedTrafficChecker allows its schema. Copies are made through Merge,
' which builds an empty node with the source's schemas under a new parent and then calls AddChild
' to copy values and re-merge items recursively. DataChangedEvent from each child is re-raised by
' its owner, so changes bubble up to the top node.
Imports System.IO
Imports System.Xml

Imports Core
Imports SchemaModel
Imports BendContracts
Imports DataTypes
Imports Utilities

Namespace TransytResults

''' <summary>
''' Sits under a Network and exposes its four children both as concrete types and, through
''' IProjectLog, as interface types; every constructor creates all four, and only Dispose releases
''' them.
''' </summary>
Public Class NetworkAuditTrail
    Implements IDisposable, IModelObject, IProjectLog

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set once by a constructor and cleared by Dispose; also returned as the IHierarchyNode
    ''' parent.
    ''' </summary>
    Private Parent_ As TRANSYTDataModel.TRANSYTData.Network

    Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.Network
        Get
            Return Parent_
        End Get
    End Property

    ''' <summary>
    ''' Private so the interface member does not clash with the strongly typed public Parent; both
    ''' return the same field.
    ''' </summary>
    Private ReadOnly Property ParentAsModelObject() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Parent_
        End Get
    End Property

#Region " Schema "

    ''' <summary>
    ''' Read-only after construction; either looked up from the parent's schema or shared with the
    ''' item being cloned.
    ''' </summary>
    Private ReadOnly m_Schema As SchemaElement

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Shortcut that always initializes default values.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Network)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' SetDefaults only decides whether the two Boolean items get their initial values here; the
    ''' sections are always created and receive the flag themselves.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Network, ByVal SetDefaults As Boolean)
        Parent_ = parentIn
        ' Must run before the section constructors, because each of them reads Parent.Schema to
        ' find its own schema child.
        m_Schema = Parent_.Schema.Children("AuditTrail")

        _CustomStatuss = New CustomStatusSection(Me, SetDefaults)
        _ShowCommentScreenOnSave = New BoolDataItem(Me, "ShowCommentScreenOnSave")
        _EventLogss = New EventLogSection(Me, SetDefaults)
        _LogEvents = New BoolDataItem(Me, "LogEvents")
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ShowCommentScreenOnSave)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_LogEvents)
        End If
    End Sub

    ''' <summary>
    ''' Clone constructor: builds children with the same schemas as itemToClone but copies no
    ''' values; Merge follows it with AddChild to fill them in, and the new parent may differ from
    ''' the source's.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Network, ByVal itemToClone As NetworkAuditTrail)
        Parent_ = parentIn
        m_Schema = itemToClone.Schema
        _CustomStatuss = New CustomStatusSection(Me, itemToClone._CustomStatuss)
        _ShowCommentScreenOnSave = New BoolDataItem(Me, itemToClone._ShowCommentScreenOnSave.Schema)
        _EventLogss = New EventLogSection(Me, itemToClone._EventLogss)
        _LogEvents = New BoolDataItem(Me, itemToClone._LogEvents.Schema)
    End Sub

#Region " IDisposable Support "

    ' To detect redundant calls
    Private IsDisposed_ As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return IsDisposed_
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' A second call does nothing; afterwards the child fields are Nothing, so any other member
        ' that touches them throws NullReferenceException.
        If Not Me.IsDisposed Then
            If disposing Then
                ' dispose managed state (managed objects).
                _CustomStatuss.Dispose() : _CustomStatuss = Nothing
                ' Assigning Nothing to a WithEvents field also detaches its Handles subscription,
                ' so disposed children no longer feed RaiseDataChangedEvent.
                _ShowCommentScreenOnSave.Dispose() : _ShowCommentScreenOnSave = Nothing
                _EventLogss.Dispose() : _EventLogss = Nothing
                _LogEvents.Dispose() : _LogEvents = Nothing
                Parent_ = Nothing
            End If
        End If
        ' Set even when disposing is False, so a later Dispose(True) will not release the
        ' children.
        IsDisposed_ = True
    End Sub

    ' this code added to correctly implement IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this instance once it has been disposed
        ' explicitly.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Cloneable "

    ''' <summary>
    ''' Deep copy into another Network: ParentIn must be a Network or the CType throws
    ''' InvalidCastException. The clone constructor gives the new object matching schemas, and
    ''' AddChild then copies the flag values and merges every list item.
    ''' </summary>
    Public Function Merge(ByVal ParentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim NewAuditTrail As New NetworkAuditTrail(CType(ParentIn, TRANSYTDataModel.TRANSYTData.Network), Me)
        NewAuditTrail.AddChild(Me)
        Return NewAuditTrail
    End Function

    ''' <summary>
    ''' Copies values into this node's existing children rather than replacing the child objects;
    ''' CloneIn must be a NetworkAuditTrail, as the implicit conversion otherwise throws.
    ''' </summary>
    Public Sub AddChild(ByVal CloneIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim itemToClone As NetworkAuditTrail = CloneIn
        'NonCollectionChildren
        _CustomStatuss.AddChild(itemToClone._CustomStatuss)
        _ShowCommentScreenOnSave.CopyFrom(itemToClone._ShowCommentScreenOnSave)
        ' Sections are merged item by item, and each clears its own list first, so items already
        ' in this node are replaced, not appended to.
        _EventLogss.AddChild(itemToClone._EventLogss)
        _LogEvents.CopyFrom(itemToClone._LogEvents)
        'CollectionChildren
    End Sub

#End Region

    ''' <summary>
    ''' Loads this node from xmlNode: each child element is found by name, and a missing element
    ''' leaves the matching child as it is, so a partial node only updates what it contains.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        'NonCollectionChildren
        Dim TestNode As XmlNode
        TestNode = xmlNode.SelectSingleNode("CustomStatuss")
        If Not TestNode Is Nothing Then
            ' Sections replace their whole item list from this element, unlike the Boolean items,
            ' which read a single value.
            _CustomStatuss.WriteXml(TestNode)
        End If
        TestNode = xmlNode.SelectSingleNode("ShowCommentScreenOnSave")
        If Not TestNode Is Nothing Then
            _ShowCommentScreenOnSave.ReadXml(TestNode)
        End If
        TestNode = xmlNode.SelectSingleNode("EventLogss")
        If Not TestNode Is Nothing Then
            _EventLogss.WriteXml(TestNode)
        End If
        TestNode = xmlNode.SelectSingleNode("LogEvents")
        If Not TestNode Is Nothing Then
            _LogEvents.ReadXml(TestNode)
        End If
        'CollectionChildren
    End Sub

    ''' <summary>
    ''' Emits the node as tag text in fixed order: CustomStatuss, ShowCommentScreenOnSave,
    ''' EventLogss, LogEvents. If this schema is not permitted, nothing is written, children
    ''' included, even where their own schemas would pass.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
        'NonCollectionChildren
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            streamWriter.WriteLine("<AuditTrail>")
            _CustomStatuss.WriteText(streamWriter)
            Dim ValueText As String = _ShowCommentScreenOnSave.WriteXml()
            ' An empty value text becomes a self-closing tag: if WriteXml returns "", the output
            ' is <ShowCommentScreenOnSave/>. Otherwise the text goes between the tags as returned,
            ' and Write rather than WriteLine leaves the next tag on the same line.
            If (ValueText = "") Then
                streamWriter.Write("<ShowCommentScreenOnSave/>")
            Else
                streamWriter.Write("<ShowCommentScreenOnSave>" & ValueText & "</ShowCommentScreenOnSave>")
            End If
            _EventLogss.WriteText(streamWriter)
            ValueText = _LogEvents.WriteXml()
            If (ValueText = "") Then
                streamWriter.Write("<LogEvents/>")
            Else
                streamWriter.Write("<LogEvents>" & ValueText & "</LogEvents>")
            End If
            'CollectionChildren
            streamWriter.WriteLine("</AuditTrail>")
        End If
    End Sub

#Region " DataChanged "

    ''' <summary>
    ''' One handler serves all four children; sender is passed through unchanged, so listeners
    ''' higher up still see the node that reported the change.
    ''' </summary>
    Private Sub RaiseDataChangedEvent(ByVal sender As IHierarchyNode, ByVal ev As IDataChangeArgs) Handles _CustomStatuss.DataChangedEvent, _ShowCommentScreenOnSave.DataChangedEvent, _EventLogss.DataChangedEvent, _LogEvents.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, ev)
    End Sub

#End Region

#Region "_CustomStatuss"

    ''' <summary>
    ''' WithEvents, so the Handles clause on RaiseDataChangedEvent follows whatever section this
    ''' field holds.
    ''' </summary>
    Private WithEvents _CustomStatuss As CustomStatusSection

    ''' <summary>
    ''' Private interface bridge that hands out the same section as the public CustomStatuss
    ''' property, typed as ICustomStatusList.
    ''' </summary>
    Private ReadOnly Property IProjectLog_CustomStatuss() As ICustomStatusList Implements IProjectLog.CustomStatuss
        Get
            Return _CustomStatuss
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property CustomStatuss() As CustomStatusSection
        Get
            Return _CustomStatuss
        End Get
    End Property


#End Region

#Region "_ShowCommentScreenOnSave"

    Private WithEvents _ShowCommentScreenOnSave As BoolDataItem

    <CollectionItem(True, False)> _
    Public ReadOnly Property ShowCommentScreenOnSave() As BoolDataItem Implements IProjectLog.ShowCommentScreenOnSave
        Get
            Return _ShowCommentScreenOnSave
        End Get
    End Property


#End Region

#Region "_EventLogss"

    Private WithEvents _EventLogss As EventLogSection

    Private ReadOnly Property IProjectLog_EventLogss() As IEventLogList Implements IProjectLog.EventLogss
        Get
            Return _EventLogss
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property EventLogss() As EventLogSection
        Get
            Return _EventLogss
        End Get
    End Property


#End Region

#Region "_LogEvents"

    Private WithEvents _LogEvents As BoolDataItem

    <CollectionItem(True, False)> _
    Public ReadOnly Property LogEvents() As BoolDataItem Implements IProjectLog.LogEvents
        Get
            Return _LogEvents
        End Get
    End Property


#End Region

#Region " Collection "

#End Region

End Class

#Region "CustomStatuss"

''' <summary>
''' List node that owns CustomStatus items in a CollectionNode and stands between NetworkAuditTrail
''' and each item.
''' </summary>
Public Class CustomStatusSection
    Implements IDisposable, IModelObject, ICustomStatusList

#Region " DataChanged "

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Re-raises item changes reported by the collection node so they reach NetworkAuditTrail.
    ''' </summary>
    Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal ev As IDataChangeArgs) Handles _CustomStatuss.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, ev)
    End Sub

#End Region

    Private Parent_ As NetworkAuditTrail
    Public ReadOnly Property Parent() As NetworkAuditTrail
        Get
            Return Parent_
        End Get
    End Property

    Private ReadOnly Property ParentAsModelObject() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Parent_
        End Get
    End Property

#Region " Schema "

    Private ReadOnly m_Schema As SchemaElement

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

#End Region

    Public Sub New(ByVal parentIn As NetworkAuditTrail)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' The collection always starts empty whatever SetDefaults is; items arrive through WriteXml or
    ''' AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkAuditTrail, ByVal SetDefaults As Boolean)
        Parent_ = parentIn
        m_Schema = Parent_.Schema.Children("CustomStatuss")

        ' CustomStatus is the item schema name, matching the element name WriteXml selects and the
        ' name the item constructor looks up.
        _CustomStatuss = New CollectionNode(Of CustomStatus)(Me, "CustomStatus")
    End Sub

    Public Sub New(ByVal parentIn As NetworkAuditTrail, ByVal itemToClone As CustomStatusSection)
        Parent_ = parentIn
        m_Schema = itemToClone.Schema
        ' Only the collection's schema is copied here; AddChild adds the items.
        _CustomStatuss = New CollectionNode(Of CustomStatus)(Me, itemToClone._CustomStatuss.Schema)
    End Sub

#Region " IDisposable Support "

    ' To detect redundant calls
    Private IsDisposed_ As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return IsDisposed_
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Each item is disposed before the list is cleared, so every item is released along with
        ' the section.
        If Not Me.IsDisposed Then
            If disposing Then
                ' dispose managed state (managed objects).
                For Each pChild As CustomStatus In _CustomStatuss
                    pChild.Dispose()
                Next
                _CustomStatuss.Clear()
                _CustomStatuss = Nothing
                Parent_ = Nothing
            End If
        End If
        IsDisposed_ = True
    End Sub

    ' this code added to correctly implement IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Cloneable "

    ''' <summary>
    ''' ParentIn must be a NetworkAuditTrail. Every item is merged with the new section as its
    ''' parent, so the copy shares no CustomStatus instance with the source.
    ''' </summary>
    Public Function Merge(ByVal ParentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim NewCustomStatuss As New CustomStatusSection(CType(ParentIn, NetworkAuditTrail), Me)
        NewCustomStatuss.AddChild(Me)
        Return NewCustomStatuss
    End Function

    ''' <summary>
    ''' Replaces the list: clears it, then appends a merge of each source item in source order.
    ''' Because Clear runs first, CloneIn must be another section; passing this same section would
    ''' leave the loop reading an emptied list.
    ''' </summary>
    Public Sub AddChild(ByVal CloneIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim itemToClone As CustomStatusSection = CloneIn
        'NonCollectionChildren
        'CollectionChildren
        _CustomStatuss.Clear()
        For Each itemLoopClone As CustomStatus In itemToClone._CustomStatuss
            _CustomStatuss.Add(CType(itemLoopClone.Merge(Me), CustomStatus))
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds the list from every CustomStatus child element in document order; with no such
    ''' elements the list ends up empty. Items are built with SetDefaults False, so each holds only
    ''' what the XML supplies.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        'NonCollectionChildren
        'CollectionChildren
        _CustomStatuss.Clear()
        Dim TestNode As XmlNode
        For Each TestNode In xmlNode.SelectNodes("CustomStatus")
            Dim NewItem As New CustomStatus(Me, False)
            NewItem.WriteXml(TestNode)
            _CustomStatuss.Add(NewItem)
        Next
    End Sub

    ''' <summary>
    ''' Items are written in list order inside the section tags; an empty list still writes the
    ''' opening and closing tags when the schema is permitted.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
        'NonCollectionChildren
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            streamWriter.WriteLine("<CustomStatuss>")
            'CollectionChildren
            For Each AnItem As CustomStatus In _CustomStatuss
                AnItem.WriteText(streamWriter)
            Next
            streamWriter.WriteLine("</CustomStatuss>")
        End If
    End Sub

#Region " Collection "

    ''' <summary>
    ''' Returns the same collection node typed as ISchemaEnumerable(Of ICustomStatus) for callers
    ''' working through the interfaces.
    ''' </summary>
    Private ReadOnly Property ICustomStatusList_CustomStatus() As ISchemaEnumerable(Of ICustomStatus) Implements ICustomStatusList.CustomStatus
        Get
            Return _CustomStatuss
        End Get
    End Property

    Private WithEvents _CustomStatuss As CollectionNode(Of CustomStatus)

    <CollectionItem(True, True)> _
    Public ReadOnly Property CustomStatuss() As ISchemaList(Of CustomStatus)
        Get
            Return _CustomStatuss
        End Get
    End Property
#End Region

End Class

#End Region

#Region "CustomStatus"

''' <summary>
''' One custom status entry whose only value is the Status MetaString.
''' </summary>
Public Class CustomStatus
    Implements IDisposable, IModelObject, IMembershipItem, ICustomStatus

#Region " DataChanged "

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal ev As IDataChangeArgs) Handles _Status.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, ev)
    End Sub

#End Region

    Private Parent_ As CustomStatusSection
    Public ReadOnly Property Parent() As CustomStatusSection
        Get
            Return Parent_
        End Get
    End Property

    Private ReadOnly Property ParentAsModelObject() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Parent_
        End Get
    End Property

#Region " Schema "

    Private ReadOnly m_Schema As SchemaElement

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Starts as False and is not changed anywhere in this class.
    ''' </summary>
    Public Property IsInCollection As Boolean = False Implements IMembershipItem.IsInCollection

    Public Sub New(ByVal parentIn As CustomStatusSection)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' With SetDefaults True the Status value is initialized; the section's WriteXml passes False,
    ''' so a freshly read item holds only what the XML supplies.
    ''' </summary>
    Public Sub New(ByVal parentIn As CustomStatusSection, ByVal SetDefaults As Boolean)
        Parent_ = parentIn
        ' Parent_ must be set first, since the schema comes from the parent section's schema child
        ' named CustomStatus.
        m_Schema = Parent_.Schema.Children("CustomStatus")

        _Status = New Framework.DataModel.Types.MetaString(Me, "Status")
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Status)
        End If
    End Sub

    ''' <summary>
    ''' Creates Status with the source's schema but no value; Merge then copies the value through
    ''' AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As CustomStatusSection, ByVal itemToClone As CustomStatus)
        Parent_ = parentIn
        m_Schema = itemToClone.Schema
        _Status = New Framework.DataModel.Types.MetaString(Me, itemToClone._Status.Schema)
    End Sub

#Region " IDisposable Support "

    ' To detect redundant calls
    Private IsDisposed_ As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return IsDisposed_
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Repeat calls do nothing, and Status is Nothing afterwards, so later reads or writes
        ' throw.
        If Not Me.IsDisposed Then
            If disposing Then
                ' dispose managed state (managed objects).
                _Status.Dispose() : _Status = Nothing
                Parent_ = Nothing
            End If
        End If
        IsDisposed_ = True
    End Sub

    ' this code added to correctly implement IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Cloneable "

    ''' <summary>
    ''' ParentIn must be a CustomStatusSection; the section calls this for each item it copies.
    ''' </summary>
    Public Function Merge(ByVal ParentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim NewCustomStatus As New CustomStatus(CType(ParentIn, CustomStatusSection), Me)
        NewCustomStatus.AddChild(Me)
        Return NewCustomStatus
    End Function

    ''' <summary>
    ''' Copies the value into the existing MetaString, keeping this item's own instance and its
    ''' event wiring.
    ''' </summary>
    Public Sub AddChild(ByVal CloneIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim itemToClone As CustomStatus = CloneIn
        'NonCollectionChildren
        _Status.CopyFrom(itemToClone._Status)
        'CollectionChildren
    End Sub

#End Region

    ''' <summary>
    ''' Reads the Status child element if present; otherwise the value stays as constructed.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        'NonCollectionChildren
        Dim TestNode As XmlNode
        TestNode = xmlNode.SelectSingleNode("Status")
        If Not TestNode Is Nothing Then
            _Status.ReadXml(TestNode)
        End If
        'CollectionChildren
    End Sub

    ''' <summary>
    ''' Takes the value text from GetXmlText, whereas the Boolean items in NetworkAuditTrail use
    ''' WriteXml(); an empty text gives &lt;Status/&gt;.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
        'NonCollectionChildren
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            streamWriter.WriteLine("<CustomStatus>")
            Dim ValueText As String = _Status.GetXmlText()
            If (ValueText = "") Then
                streamWriter.Write("<Status/>")
            Else
                streamWriter.Write("<Status>" & ValueText & "</Status>")
            End If
            'CollectionChildren
            streamWriter.WriteLine("</CustomStatus>")
        End If
    End Sub

#Region "_Status"

    ''' <summary>
    ''' WithEvents, so ChildDataChanged receives the value's change events.
    ''' </summary>
    Private WithEvents _Status As Framework.DataModel.Types.MetaString

    <CollectionItem(True, False)> _
    Public ReadOnly Property Status() As Framework.DataModel.Types.MetaString Implements ICustomStatus.Status
        Get
            Return _Status
        End Get
    End Property


#End Region

#Region " Collection "

#End Region

End Class

#End Region

#Region "EventLogs"

''' <summary>
''' Same list-node pattern as CustomStatusSection, but items are EventLogItem objects kept in a
''' DataCollection and exposed as ISortableList.
''' </summary>
Public Class EventLogSection
    Implements IDisposable, IModelObject, IEventLogList

#Region " DataChanged "

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal ev As IDataChangeArgs) Handles _EventLogss.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, ev)
    End Sub

#End Region

    Private Parent_ As NetworkAuditTrail
    Public ReadOnly Property Parent() As NetworkAuditTrail
        Get
            Return Parent_
        End Get
    End Property

    Private ReadOnly Property ParentAsModelObject() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Parent_
        End Get
    End Property

#Region " Schema "

    Private ReadOnly m_Schema As SchemaElement

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

#End Region

    Public Sub New(ByVal parentIn As NetworkAuditTrail)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As NetworkAuditTrail, ByVal SetDefaults As Boolean)
        Parent_ = parentIn
        ' The section's schema name is EventLogss, while items use EventLogs in both the
        ' collection and WriteXml.
        m_Schema = Parent_.Schema.Children("EventLogss")

        _EventLogss = New DataCollection(Of EventLogItem)(Me, "EventLogs")
    End Sub

    Public Sub New(ByVal parentIn As NetworkAuditTrail, ByVal itemToClone As EventLogSection)
        Parent_ = parentIn
        m_Schema = itemToClone.Schema
        _EventLogss = New DataCollection(Of EventLogItem)(Me, itemToClone._EventLogss.Schema)
    End Sub

#Region " IDisposable Support "

    ' To detect redundant calls
    Private IsDisposed_ As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return IsDisposed_
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Disposes every log item before clearing the list, as CustomStatusSection does.
        If Not Me.IsDisposed Then
            If disposing Then
                ' dispose managed state (managed objects).
                For Each pChild As EventLogItem In _EventLogss
                    pChild.Dispose()
                Next
                _EventLogss.Clear()
                _EventLogss = Nothing
                Parent_ = Nothing
            End If
        End If
        IsDisposed_ = True
    End Sub

    ' this code added to correctly implement IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Cloneable "

    ''' <summary>
    ''' ParentIn must be a NetworkAuditTrail; items are copied through EventLogItem.Merge with the
    ''' new section as their parent.
    ''' </summary>
    Public Function Merge(ByVal ParentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim NewEventLogss As New EventLogSection(CType(ParentIn, NetworkAuditTrail), Me)
        NewEventLogss.AddChild(Me)
        Return NewEventLogss
    End Function

    ''' <summary>
    ''' Clears, then re-merges each source item in order; as with CustomStatusSection, CloneIn must
    ''' be a different section or nothing is copied.
    ''' </summary>
    Public Sub AddChild(ByVal CloneIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim itemToClone As EventLogSection = CloneIn
        'NonCollectionChildren
        'CollectionChildren
        _EventLogss.Clear()
        For Each itemLoopClone As EventLogItem In itemToClone._EventLogss
            _EventLogss.Add(CType(itemLoopClone.Merge(Me), EventLogItem))
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds the list from every EventLogs child element in document order, creating each
    ''' EventLogItem with False as the second argument before loading it.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        'NonCollectionChildren
        'CollectionChildren
        _EventLogss.Clear()
        Dim TestNode As XmlNode
        For Each TestNode In xmlNode.SelectNodes("EventLogs")
            Dim NewItem As New EventLogItem(Me, False)
            NewItem.WriteXml(TestNode)
            _EventLogss.Add(NewItem)
        Next
    End Sub

    ''' <summary>
    ''' Writes each item inside EventLogss tags in list order, so any reordering of the collection
    ''' changes the output order.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
        'NonCollectionChildren
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            streamWriter.WriteLine("<EventLogss>")
            'CollectionChildren
            For Each AnItem As EventLogItem In _EventLogss
                AnItem.WriteText(streamWriter)
            Next
            streamWriter.WriteLine("</EventLogss>")
        End If
    End Sub

#Region " Collection "

    ''' <summary>
    ''' Interface view of the same DataCollection, typed as ISchemaEnumerable(Of IEventLog).
    ''' </summary>
    Private ReadOnly Property IEventLogList_EventLogs() As ISchemaEnumerable(Of IEventLog) Implements IEventLogList.EventLogs
        Get
            Return _EventLogss
        End Get
    End Property

    ''' <summary>
    ''' WithEvents, so ChildDataChanged relays changes from the log items.
    ''' </summary>
    Private WithEvents _EventLogss As DataCollection(Of EventLogItem)

    <CollectionItem(True, True)> _
    Public ReadOnly Property EventLogss() As ISortableList(Of EventLogItem)
        Get
            Return _EventLogss
        End Get
    End Property
#End Region

End Class

#End Region

End Namespace
