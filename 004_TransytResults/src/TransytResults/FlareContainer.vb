' Holds the list of flares for one EntryLink, reading its schema element from the link's "Flares"
' child. It keeps the same life cycle as the bend container: Merge creates an empty copy and
' AddChild fills it with per-flare copies, WriteXml rebuilds the list from "Flare" nodes, and
' WriteText emits a <Flares> block. Change events from the collection are re-raised so edits to
' any flare reach the container's listeners.
Imports System.ComponentModel
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Core

Namespace TransytResults
Public Class FlareContainer
    Implements IDisposable, IModelObject, IFlareList

#Region " Class Factory "

    ''' <summary>
    ''' Released by Dispose; Parent returns Nothing afterwards.
    ''' </summary>
    Private _ParentIn As TRANSYTDataModel.TRANSYTData.EntryLink
    Private ReadOnly _Schema As SchemaModel.SchemaElement
    ''' <summary>
    ''' Declared WithEvents so OnChildDataChanged is wired to the collection's change event.
    ''' </summary>
    Private WithEvents _Flares As DataCollection(Of EntryLinkFlare)
    Private _IsDisposed As Boolean

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Public ReadOnly Property [Parent]() As TRANSYTDataModel.TRANSYTData.EntryLink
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
    ''' Exposes the same collection as Flares, typed for the IFlareList contract.
    ''' </summary>
    Private ReadOnly Property Flare() As ISchemaEnumerable(Of IFlare) Implements IFlareList.Flare
        Get
            Return _Flares
        End Get
    End Property
    <CollectionItem(True, True)>
    Public ReadOnly Property Flares() As ISortableList(Of EntryLinkFlare)
        Get
            Return _Flares
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.EntryLink)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' SetDefaults is accepted but has no effect here, so a new container always starts with no
    ''' flares.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.EntryLink, ByVal SetDefaults As Boolean)
        _ParentIn = parentIn
        _Schema = _ParentIn.Schema.Children("Flares")
        _Flares = New DataCollection(Of EntryLinkFlare)(Me, "Flare")
    End Sub
    ''' <summary>
    ''' Builds an empty list with the source's schemas under the new parent; the flares are copied
    ''' by AddChild afterwards.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.EntryLink, ByVal itemToClone As FlareContainer)
        _ParentIn = parentIn
        _Schema = itemToClone.Schema
        _Flares = New DataCollection(Of EntryLinkFlare)(Me, itemToClone._Flares.Schema)
    End Sub

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property
    ''' <summary>
    ''' Flares are disposed before the list is cleared and released. A repeat call does nothing, and
    ''' the flag is set whether or not disposing is True.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me._IsDisposed Then
            If disposing Then
                For Each ChildToDispose As EntryLinkFlare In _Flares
                    ChildToDispose.Dispose()
                Next
                Me._Flares.Clear()
                _Flares = Nothing
                _ParentIn = Nothing
            End If
        End If
        Me._IsDisposed = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' Throws InvalidCastException unless parentIn is an EntryLink.
        Dim NewParent As TRANSYTDataModel.TRANSYTData.EntryLink = CType(parentIn, TRANSYTDataModel.TRANSYTData.EntryLink)
        Dim NewCopy As New FlareContainer(NewParent, Me)
        NewCopy.AddChild(Me)
        Return NewCopy
    End Function
    Public Sub AddChild(ByVal cloneSourceIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim cloneSource As FlareContainer = CType(cloneSourceIn, FlareContainer)
        ' Clears the list first, so the result matches the source's list instead of appending to
        ' it.
        _Flares.Clear()
        For Each oldchild As EntryLinkFlare In cloneSource._Flares
            ' Each flare is merged with Me as its new parent, so the copies belong to this
            ' container.
            Me._Flares.Add(CType(oldchild.Merge(Me), EntryLinkFlare))
        Next
    End Sub
    Public Sub WriteXml(ByVal objectNode As XmlNode) Implements IModelObject.WriteXml
        ' Existing flares are discarded, so the list matches the node's Flare children, which may
        ' be none.
        _Flares.Clear()

        For Each ObjectChildnode As System.Xml.XmlNode In objectNode.SelectNodes("Flare")
            ' Built without defaults, since WriteXml supplies the values.
            Dim NewFlare As New EntryLinkFlare(Me, False)
            NewFlare.WriteXml(ObjectChildnode)
            _Flares.Add(NewFlare)
        Next
    End Sub
    Public Sub WriteText(ByVal streamWriterIn As System.IO.StreamWriter) Implements IModelObject.WriteText
        ' Writes nothing at all when the schema is not permitted for this object.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            streamWriterIn.WriteLine("<Flares>")
            For Each IteratorFlare As EntryLinkFlare In _Flares
                IteratorFlare.WriteText(streamWriterIn)
            Next
            streamWriterIn.WriteLine("</Flares>")
        End If 'Schema.ShouldSerialise
    End Sub

    ''' <summary>
    ''' Re-raises with the original sender, so listeners see which flare changed.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _Flares.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

#End Region
End Class
End Namespace
