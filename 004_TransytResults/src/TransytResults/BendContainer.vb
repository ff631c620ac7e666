' Holds the ordered list of bend points for one EntryLinkSourceNetcon, reading its schema element
' from the parent's "Bends" child. Copying takes two steps: Merge builds an empty container, and
' AddChild then fills it with per-bend copies. WriteXml rebuilds the list from "Bend" nodes, and
' WriteText emits a <Bends> block. Change events from the collection are re-raised here, so
' listeners on the container hear about edits to any bend.
Imports System.ComponentModel
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Core

Namespace TransytResults
Public Class BendContainer
    Implements IDisposable, IModelObject, BendContracts.IBendList, IBendCollection

#Region " Class Factory "

    ''' <summary>
    ''' Cleared by Dispose, so Parent returns Nothing after disposal.
    ''' </summary>
    Private _ParentIn As EntryLinkSourceNetcon
    Private ReadOnly _Schema As SchemaModel.SchemaElement
    ''' <summary>
    ''' WithEvents lets OnChildDataChanged receive the collection's DataChangedEvent, which is how
    ''' bend edits reach the container's listeners.
    ''' </summary>
    Private WithEvents _Bends As DataCollection(Of EntryLinkSourceNetconBend)
    Private _IsDisposed As Boolean

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Public ReadOnly Property [Parent]() As EntryLinkSourceNetcon
        Get
            Return _ParentIn
        End Get
    End Property
    Private ReadOnly Property Parent1() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _ParentIn
        End Get
    End Property
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property
    ''' <summary>
    ''' Both interface views return the same collection object, so an item added through one is seen
    ''' through the other and through Bends.
    ''' </summary>
    Private ReadOnly Property Bend() As ISchemaEnumerable(Of BendContracts.IIndexedBend) Implements BendContracts.IBendList.Bend
        Get
            Return _Bends
        End Get
    End Property
    Private ReadOnly Property Bend1() As ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) Implements IBendCollection.Bend
        Get
            Return _Bends
        End Get
    End Property
    <CollectionItem(True, True)>
    Public ReadOnly Property Bends() As ISortableList(Of EntryLinkSourceNetconBend)
        Get
            Return _Bends
        End Get
    End Property

    ''' <summary>
    ''' Default construction passes True, so a fresh container starts with two default bends.
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLinkSourceNetcon)
        Me.New(parentIn, True)
    End Sub
    Public Sub New(ByVal parentIn As EntryLinkSourceNetcon, ByVal SetDefaults As Boolean)
        _ParentIn = parentIn
        ' The parent must already have a schema with a "Bends" child; the collection and every
        ' bend take their own schemas from this element.
        _Schema = _ParentIn.Schema.Children("Bends")
        _Bends = New DataCollection(Of EntryLinkSourceNetconBend)(Me, "Bend")
        ' With SetDefaults False the list starts empty, which is the state WriteXml and AddChild
        ' expect before they fill it.
        If SetDefaults Then
            _Bends.Add(New EntryLinkSourceNetconBend(Me, SetDefaults))
            _Bends.Add(New EntryLinkSourceNetconBend(Me, SetDefaults))
        End If
    End Sub
    ''' <summary>
    ''' Reuses the source's schemas instead of looking them up through the new parent, and copies no
    ''' bends; callers must follow it with AddChild, as Merge does.
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLinkSourceNetcon, ByVal itemToClone As BendContainer)
        _ParentIn = parentIn
        _Schema = itemToClone.Schema
        _Bends = New DataCollection(Of EntryLinkSourceNetconBend)(Me, itemToClone._Bends.Schema)
    End Sub

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property
    ''' <summary>
    ''' Children are disposed before the list is cleared and released, so each bend frees its own
    ''' fields. A second call does nothing, and _IsDisposed is set even when disposing is False.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me._IsDisposed Then
            If disposing Then
                For Each ChildToDispose As EntryLinkSourceNetconBend In _Bends
                    ChildToDispose.Dispose()
                Next
                Me._Bends.Clear()
                _Bends = Nothing
                _ParentIn = Nothing
            End If
        End If
        Me._IsDisposed = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Makes a deep copy under a new parent. parentIn must be a EntryLinkSourceNetcon or the CType throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim NewParent As EntryLinkSourceNetcon = CType(parentIn, EntryLinkSourceNetcon)
        Dim NewCopy As New BendContainer(NewParent, Me)
        ' AddChild does the real copying; the constructor only sets up an empty collection.
        NewCopy.AddChild(Me)
        Return NewCopy
    End Function
    Public Sub AddChild(ByVal cloneSourceIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim cloneSource As BendContainer = CType(cloneSourceIn, BendContainer)
        ' Clearing first makes AddChild replace the contents rather than append, so calling it
        ' twice still yields one copy of each bend.
        _Bends.Clear()
        For Each oldchild As EntryLinkSourceNetconBend In cloneSource._Bends
            ' Each bend is merged with Me as parent, so the copies point at this container and not
            ' at the source.
            Me._Bends.Add(CType(oldchild.Merge(Me), EntryLinkSourceNetconBend))
        Next
    End Sub
    Public Sub WriteXml(ByVal objectNode As XmlNode) Implements IModelObject.WriteXml
        ' Existing bends are dropped, so the list ends up holding exactly the Bend nodes found,
        ' and none if there are none.
        _Bends.Clear()

        For Each ObjectChildnode As System.Xml.XmlNode In objectNode.SelectNodes("Bend")
            ' False skips default field values, so any attribute or element missing from the node
            ' leaves that field uninitialised.
            Dim NewBend As New EntryLinkSourceNetconBend(Me, False)
            NewBend.WriteXml(ObjectChildnode)
            _Bends.Add(NewBend)
        Next
    End Sub
    Public Sub WriteText(ByVal streamWriterIn As System.IO.StreamWriter) Implements IModelObject.WriteText
        ' When the schema is not permitted, nothing is written, not even an empty <Bends/>
        ' element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            streamWriterIn.WriteLine("<Bends>")
            For Each IteratorBend As EntryLinkSourceNetconBend In _Bends
                IteratorBend.WriteText(streamWriterIn)
            Next
            streamWriterIn.WriteLine("</Bends>")
        End If 'Schema.ShouldSerialise
    End Sub

    ''' <summary>
    ''' Passes on the original sender, so handlers can tell which bend or field changed.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _Bends.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

#End Region
End Class
End Namespace
