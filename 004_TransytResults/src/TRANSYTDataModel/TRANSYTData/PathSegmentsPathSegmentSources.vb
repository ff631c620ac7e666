' Holds the Sources part of a path segment: one SourceEntry plus an ordered collection of Source
' items, both bound to children of this node's schema. Data comes in two ways. WriteXml fills the
' entry and rebuilds the source list from an XML node. Merge builds an empty shell with the clone
' constructor and then fills it through AddChild. WriteText emits the same structure as tagged
' text when the schema is permitted, and change events from the entry and the collection are
' re-raised with their original sender.
Imports System.IO
Imports System.Xml
Imports App.TransytHelpers
Imports Core
Imports SchemaModel
Imports TransytResults

Namespace TRANSYTDataModel.TRANSYTData

    Public Class PathSegmentsPathSegmentSources
        Implements IDisposable, IModelObject, ILinkSources

        Private _parent As PathSegmentsPathSegment
        Private ReadOnly _schema As SchemaElement
        ''' <summary>
        ''' WithEvents lets OnChildDataChanged handle this field's DataChangedEvent; assigning a new
        ''' object to the field moves the handler to that object.
        ''' </summary>
        Private WithEvents _Entry As SourceEntry
        Private WithEvents _Sources As DataCollection(Of PathSegmentsPathSegmentSourcesSource)
        Private _disposed As Boolean

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As PathSegmentsPathSegment
            Get
                Return _parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

        Private ReadOnly Property ILinkSources_Entry As IEntry Implements ILinkSources.Entry
            Get
                Return _Entry
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Entry As SourceEntry
            Get
                Return _Entry
            End Get
        End Property

        Private ReadOnly Property ILinkSources_Source As ISchemaEnumerable(Of ILinkSource) Implements ILinkSources.Source
            Get
                Return _Sources
            End Get
        End Property

        <CollectionItem(True, True)>
        Public ReadOnly Property Sources As ISortableList(Of PathSegmentsPathSegmentSourcesSource)
            Get
                Return _Sources
            End Get
        End Property

        Public Sub New(ByVal parentIn As PathSegmentsPathSegment)
            Me.New(parentIn, True)
        End Sub

        Public Sub New(ByVal parentIn As PathSegmentsPathSegment, ByVal SetDefaults As Boolean)
            _parent = parentIn
            ' The schema is read from the parent, so the parent's schema must already be set. It
            ' must also be assigned before the entry is created, because the SourceEntry
            ' constructor reads Schema.Children("Entry") from this object.
            _schema = _parent.Schema.Children("Sources")
            _Entry = New SourceEntry(Me, SetDefaults)
            _Sources = New DataCollection(Of PathSegmentsPathSegmentSourcesSource)(Me, "Source")
        End Sub

        ''' <summary>
        ''' Copies only the shape, not the values. The entry mirrors the clone's field schemas and
        ''' the collection starts empty, so Merge depends on the following AddChild to bring data
        ''' across.
        ''' </summary>
        Public Sub New(ByVal parentIn As PathSegmentsPathSegment, ByVal itemToClone As PathSegmentsPathSegmentSources)
            _parent = parentIn
            _schema = itemToClone.Schema
            _Entry = New SourceEntry(Me, itemToClone._Entry)
            _Sources = New DataCollection(Of PathSegmentsPathSegmentSourcesSource)(Me, itemToClone._Sources.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Disposes the entry and each source before dropping references. _disposed becomes True
        ''' even on the disposing False path, so any later call skips all cleanup.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not _disposed Then
                If disposing Then
                    _Entry.Dispose()
                    _Entry = Nothing
                    For Each source As PathSegmentsPathSegmentSourcesSource In _Sources
                        source.Dispose()
                    Next
                    _Sources.Clear()
                    _Sources = Nothing
                    _parent = Nothing
                End If
            End If
            _disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Works in two steps: the clone constructor gives an empty copy under the new parent, then
        ''' AddChild copies the entry values and adds merged copies of every source. Throws
        ''' InvalidCastException if parentObject is not a PathSegmentsPathSegment.
        ''' </summary>
        Public Function Merge(ByVal parentObject As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newParent As PathSegmentsPathSegment = DirectCast(parentObject, PathSegmentsPathSegment)
            Dim copy As New PathSegmentsPathSegmentSources(newParent, Me)
            copy.AddChild(Me)
            Return copy
        End Function

        Public Sub AddChild(ByVal node As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim other As PathSegmentsPathSegmentSources = DirectCast(node, PathSegmentsPathSegmentSources)
            _Entry.AddChild(other._Entry)
            ' Clearing first makes this a replacement rather than an append. Afterwards the list
            ' holds exactly one merged copy per source of the other node, each merged with this
            ' object as its parent.
            _Sources.Clear()
            For Each source As PathSegmentsPathSegmentSourcesSource In other._Sources
                _Sources.Add(DirectCast(source.Merge(Me), PathSegmentsPathSegmentSourcesSource))
            Next
        End Sub

        ''' <summary>
        ''' This fills the object from the XML node rather than writing to it. A missing Entry
        ''' element leaves the entry's current values untouched, but the source list is always
        ''' rebuilt, so a node with no Source children leaves the list empty.
        ''' </summary>
        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
            Dim entryNode As XmlNode = node.SelectSingleNode("Entry")
            If entryNode IsNot Nothing Then
                _Entry.WriteXml(entryNode)
            End If
            _Sources.Clear()
            For Each sourceNode As XmlNode In node.SelectNodes("Source")
                ' Sources are built without defaults because their values come from the XML just
                ' below.
                Dim source As New PathSegmentsPathSegmentSourcesSource(Me, False)
                source.WriteXml(sourceNode)
                _Sources.Add(source)
            Next
        End Sub

        Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
            ' When the schema check fails, nothing is written, not even the wrapper tags.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                writer.WriteLine("<Sources>")
                _Entry.WriteText(writer)
                For Each source As PathSegmentsPathSegmentSourcesSource In _Sources
                    source.WriteText(writer)
                Next
                writer.WriteLine("</Sources>")
            End If
        End Sub

        ''' <summary>
        ''' Forwards the child's sender and arguments unchanged, so listeners can tell which child
        ''' changed; the entry relays its own fields the same way.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Entry.DataChangedEvent, _Sources.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

        ''' <summary>
        ''' An ID for which ArmTrafficStreamId.HasSeparator is true is matched only against
        ''' traffic-stream sources by SourceTrafficStream; any other ID is matched only against link
        ''' sources by SourceLink. So an ID with a separator never finds a Link source, even with
        ''' equal text. Returns Nothing when nothing matches, and only the first match when several
        ''' do.
        ''' </summary>
        Default Public ReadOnly Property getSourceObj(ByVal TrafficStreamId As String) As PathSegmentsPathSegmentSourcesSource
            Get
                If ArmTrafficStreamId.HasSeparator(TrafficStreamId) Then
                    Return (From pathSegmentsPathSegmentSourcesSource In Sources
                        Where pathSegmentsPathSegmentSourcesSource.SourceType.Value = SourceTypeProperty.SourceTypeKind.TrafficStream _
                           And pathSegmentsPathSegmentSourcesSource.SourceTrafficStream.Value = TrafficStreamId).FirstOrDefault()
                Else
                    Return (From pathSegmentsPathSegmentSourcesSource In Sources
                        Where pathSegmentsPathSegmentSourcesSource.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link _
                           And pathSegmentsPathSegmentSourcesSource.SourceLink.Value = TrafficStreamId).FirstOrDefault()
                End If
            End Get
        End Property

    End Class

End Namespace
