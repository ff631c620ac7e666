' Holds the sources part of an exit link result: one entry plus an ordered collection of source
' items, under an ExitLink parent. The constructors create the children. WriteXml fills them from
' an XML node, or Merge and AddChild fill them from another instance, and WriteText writes them
' back out as a Sources element. Change events from the entry and the collection are re-raised
' from this object, so a listener here sees edits made anywhere beneath it. Dispose tears down the
' children and drops the parent link.
Option Strict On
Imports System.Xml

Namespace TransytResults

    Public Class ExitLinkSources
        Implements IDisposable, Core.IModelObject, ILinkSources

        ''' <summary>
        ''' Not ReadOnly, unlike the schema, because Dispose clears it.
        ''' </summary>
        Private m__Parent As TRANSYTDataModel.TRANSYTData.ExitLink
        Private ReadOnly m__Schema As SchemaModel.SchemaElement
        Private WithEvents _Entry As ExitLinkSourcesEntry
        ''' <summary>
        ''' One collection serves both the sortable Sources property and the interface view;
        ''' WithEvents lets OnChildDataChanged hear its changes.
        ''' </summary>
        Private WithEvents _Sources As Core.DataCollection(Of ExitLinkSourcesSource)
        Private m__IsDisposed As Boolean

        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.ExitLink
            Get
                Return m__Parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return m__Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
            Get
                Return m__Schema
            End Get
        End Property

#Region "Renamed Property Declarations"
        Private ReadOnly Property ILinkSources_Entry() As IEntry Implements ILinkSources.Entry
            Get
                Return _Entry
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Entry() As ExitLinkSourcesEntry
            Get
                Return _Entry
            End Get
        End Property

        ''' <summary>
        ''' The same list is exposed here as ILinkSource items for the interface, and as a sortable
        ''' list of ExitLinkSourcesSource below.
        ''' </summary>
        Private ReadOnly Property ILinkSources_Source() As Core.ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.ILinkSource) Implements ILinkSources.Source
            Get
                Return _Sources
            End Get
        End Property

        <Core.CollectionItem(True, True)>
        Public ReadOnly Property Sources() As Core.ISortableList(Of ExitLinkSourcesSource)
            Get
                Return _Sources
            End Get
        End Property
#End Region

        Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ExitLink)
            MyClass.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The schema is looked up as the "Sources" child of the parent's schema, so the parent's
        ''' schema must already be set. SetDefaults is passed on to the entry only; the source
        ''' collection always starts empty.
        ''' </summary>
        Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ExitLink, ByVal SetDefaults As Boolean)
            MyBase.New()
            m__Parent = parentIn
            m__Schema = m__Parent.Schema.Children("Sources")
            Me._Entry = New ExitLinkSourcesEntry(Me, SetDefaults)
            Me._Sources = New Core.DataCollection(Of ExitLinkSourcesSource)(CType(Me, Core.IModelObject), "Source")
        End Sub

        ''' <summary>
        ''' Builds empty children with the same schemas as itemToClone but copies no source items;
        ''' Merge fills them afterwards through AddChild.
        ''' </summary>
        Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ExitLink, ByVal itemToClone As ExitLinkSources)
            MyBase.new()
            m__Parent = parentIn
            m__Schema = itemToClone.Schema
            Me._Entry = New ExitLinkSourcesEntry(Me, itemToClone._Entry)
            Me._Sources = New Core.DataCollection(Of ExitLinkSourcesSource)(CType(Me, Core.IModelObject), itemToClone._Sources.Schema)
        End Sub

        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return m__IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' The flag is set even when disposing is False, so any later call skips the teardown;
        ''' child and parent references are released only on the disposing path. Each source is
        ''' disposed before the collection is cleared.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not m__IsDisposed Then
                If disposing Then
                    Me._Entry.Dispose()
                    Me._Entry = Nothing
                    For Each source As ExitLinkSourcesSource In Me._Sources
                        source.Dispose()
                    Next
                    Me._Sources.Clear()
                    Me._Sources = Nothing
                    m__Parent = Nothing
                End If
            End If
            m__IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' The order matters: the clone constructor first gives the new object its own children
        ''' under newParent, then AddChild copies this object's values into them. newParent must be
        ''' an ExitLink or the cast throws.
        ''' </summary>
        Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim parentIn As TRANSYTDataModel.TRANSYTData.ExitLink = CType(newParent, TRANSYTDataModel.TRANSYTData.ExitLink)
            Dim clone_ As New ExitLinkSources(parentIn, Me)
            clone_.AddChild(Me)
            Return clone_
        End Function

        ''' <summary>
        ''' Replaces rather than appends: the collection is cleared, then each source of itemToCopy
        ''' is merged with this object as its new parent, so the copies belong here and not to
        ''' itemToCopy.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopy1 As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            Dim itemToCopy As ExitLinkSources = CType(itemToCopy1, ExitLinkSources)
            Me._Entry.AddChild(itemToCopy._Entry)
            Me._Sources.Clear()
            For Each item As ExitLinkSourcesSource In itemToCopy._Sources
                Me._Sources.Add(CType(item.Merge(Me), ExitLinkSourcesSource))
            Next
        End Sub

        ''' <summary>
        ''' Loads values from xmlNode into this object. A missing Entry element leaves the entry
        ''' unchanged, but the sources are always cleared. A node with three Source children ends
        ''' with three sources in document order, and a node with none leaves the collection empty.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
            Dim entry_node As XmlNode = xmlNode.SelectSingleNode("Entry")
            If entry_node IsNot Nothing Then Me._Entry.WriteXml(entry_node)
            Me._Sources.Clear()
            For Each source_node As XmlNode In xmlNode.SelectNodes("Source")
                ' Built without defaults, so a field missing from the Source element stays as the
                ' ExitLinkSourcesSource constructor leaves it.
                Dim newSource As New ExitLinkSourcesSource(Me, False)
                newSource.WriteXml(source_node)
                Me._Sources.Add(newSource)
            Next
        End Sub

        ''' <summary>
        ''' If the permission check fails, nothing is written, not even the Sources tags; otherwise
        ''' the entry comes first, then each source in collection order.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, m__Schema) Then
                streamWriter.WriteLine("<Sources>")
                Me._Entry.WriteText(streamWriter)
                For Each source As ExitLinkSourcesSource In Me._Sources
                    source.WriteText(streamWriter)
                Next
                streamWriter.WriteLine("</Sources>")
            End If
        End Sub

        ''' <summary>
        ''' The child's own sender is passed on unchanged, so handlers can tell which child changed.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Entry.DataChangedEvent, _Sources.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class

End Namespace
