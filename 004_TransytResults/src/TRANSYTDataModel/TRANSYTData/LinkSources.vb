' Holds the sources of one link: a single entry block plus an ordered, sortable collection of
' source records, each of which reports its changes upward through this object. Construction
' builds empty children under the schema child "Sources" of the parent link's schema. Merge builds
' a clone shell and then AddChild copies the values into it. WriteXml loads state from an XML
' node, WriteText streams it back out as XML text, and the default property finds a source by a
' link or traffic-stream identifier.
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports SchemaModel
Imports TransytResults
Imports App.TransytHelpers

Namespace TRANSYTDataModel.TRANSYTData

Public Class LinkSources
  Implements IDisposable, IModelObject, ILinkSources

  Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

  ''' <summary>
  ''' Owning link; it is exposed both directly and as the interface parent, and it supplies the
  ''' schema in the main constructor.
  ''' </summary>
  Private m_Parent As Link
  Public ReadOnly Property Parent As Link
    Get
      Return m_Parent
    End Get
  End Property

  Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
    Get
      Return m_Parent
    End Get
  End Property

  Private ReadOnly m_Schema As SchemaElement
  Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
    Get
      Return m_Schema
    End Get
  End Property

  ''' <summary>
  ''' WithEvents lets Child_DataChanged receive the entry's change events; assigning Nothing in
  ''' Dispose detaches that handler.
  ''' </summary>
  Private WithEvents _Entry As LinkSourcesEntry
  Private ReadOnly Property ILinkSources_Entry() As IEntry Implements ILinkSources.Entry
    Get
      Return _Entry
    End Get
  End Property

  <CollectionItem(True, False)>
  Public ReadOnly Property Entry() As LinkSourcesEntry
    Get
      Return _Entry
    End Get
  End Property

  ''' <summary>
  ''' Also WithEvents, so collection-level change events reach Child_DataChanged; the interface view
  ''' exposes the same list as ILinkSource items.
  ''' </summary>
  Private WithEvents _Sources As DataCollection(Of LinkSourcesSource)
  Private ReadOnly Property ILinkSources_Source() As ISchemaEnumerable(Of ILinkSource) Implements ILinkSources.Source
    Get
      Return _Sources
    End Get
  End Property

  <CollectionItem(True, True)>
  Public ReadOnly Property Sources() As ISortableList(Of LinkSourcesSource)
    Get
      Return _Sources
    End Get
  End Property

#Region " Construction "

  Public Sub New(ByVal parentIn As Link)
    Me.New(parentIn, True)
  End Sub

  ''' <summary>
  ''' SetDefaults is passed straight to the entry; the source collection starts empty either way.
  ''' </summary>
  Public Sub New(ByVal parentIn As Link, ByVal SetDefaults As Boolean)
    m_Parent = parentIn
    ' The parent's schema must already be set, because this node's schema is looked up from it by
    ' the name Sources.
    m_Schema = m_Parent.Schema.Children("Sources")
    _Entry = New LinkSourcesEntry(Me, SetDefaults)
    _Sources = New DataCollection(Of LinkSourcesSource)(Me, "Source")
  End Sub

  ''' <summary>
  ''' Clone constructor: builds empty children that share the original's schema elements but copies
  ''' no values; Merge fills them afterwards through AddChild.
  ''' </summary>
  Public Sub New(ByVal parentIn As Link, ByVal itemToClone As LinkSources)
    m_Parent = parentIn
    m_Schema = itemToClone.Schema
    _Entry = New LinkSourcesEntry(Me, itemToClone._Entry)
    _Sources = New DataCollection(Of LinkSourcesSource)(Me, itemToClone._Sources.Schema)
  End Sub

#End Region

#Region " IDisposable "

  Private m_IsDisposed As Boolean
  Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
    Get
      Return m_IsDisposed
    End Get
  End Property

  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not m_IsDisposed Then
      If disposing Then

        _Entry.Dispose()
        _Entry = Nothing
        For Each child In _Sources : child.Dispose() : Next
        _Sources.Clear()
        _Sources = Nothing

        m_Parent = Nothing

      End If
    End If
    ' Set even when disposing is False, so any later call skips the release block.
    m_IsDisposed = True
  End Sub
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

#Region " Clone method "

  Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
    Dim parent As Link = parentIn
    Dim clone As New LinkSources(parent, Me)
    ' Values are copied after construction because the clone constructor only creates empty
    ' fields.
    clone.AddChild(Me)
    Return clone
  End Function

  Public Sub AddChild(ByVal itemIn As IHierarchyNode) Implements IHierarchyNode.AddChild
    Dim itemToCopy As LinkSources = itemIn

    _Entry.AddChild(itemToCopy._Entry)
    ' Clearing first makes AddChild replace the source list rather than append to it; each copy is
    ' merged with this object as its parent.
    _Sources.Clear()
    For Each child In itemToCopy._Sources : _Sources.Add(child.Merge(Me)) : Next

  End Sub

#End Region

#Region " Read/Write XML Methods "

  ''' <summary>
  ''' Loads state from xmlNode: the entry is read only if an Entry child node exists, so a missing
  ''' node keeps the current entry values.
  ''' </summary>
  Public Sub WriteXml(ByVal xmlNode As Xml.XmlNode) Implements IModelObject.WriteXml

    Dim xmlChildNode As XmlNode = Nothing

    ' Read Entry
    xmlChildNode = xmlNode.SelectSingleNode("Entry")
    If (Not xmlChildNode Is Nothing) Then
      _Entry.WriteXml(xmlChildNode)
    End If

    ' Read Sources
    _Sources.Clear()
    For Each xmlChildNode In xmlNode.SelectNodes("Source")
      ' The source list is rebuilt in document order; each new source is created with False as its
      ' second argument and then filled from its own node.
      Dim child As New LinkSourcesSource(Me, False)
      child.WriteXml(xmlChildNode)
      _Sources.Add(child)
    Next

  End Sub

  ''' <summary>
  ''' If the permission check fails, nothing is written, not even the Sources tags, so the entry and
  ''' all sources are omitted together.
  ''' </summary>
  Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText

    ' Begin with the current element
    If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then

      ' Write start of current element
      streamWriter.WriteLine("<Sources>")

      ' Write Entry
      _Entry.WriteText(streamWriter)

      ' Write Sources
      For Each _child In _Sources
        _child.WriteText(streamWriter)
      Next

      ' Write end of current element
      streamWriter.WriteLine("</Sources>")

    End If

  End Sub

#End Region

#Region " Event handlers "

  ''' <summary>
  ''' The child's sender is passed on unchanged, so listeners above this node see which child
  ''' changed.
  ''' </summary>
  Private Sub Child_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Entry.DataChangedEvent, _Sources.DataChangedEvent
    RaiseEvent DataChangedEvent(sender, e)
  End Sub

#End Region

#Region " User defined functions "

  ''' <summary>
  ''' Returns Nothing when no source matches; if several match, the first in list order is returned.
  ''' </summary>
  Default Public ReadOnly Property getSourceObj(ByVal strSourceIdentifier As String) As LinkSourcesSource
    Get
      ' An identifier containing the traffic-stream separator is matched only against
      ' traffic-stream sources, and any other identifier only against link sources.
      If ArmTrafficStreamId.HasSeparator(strSourceIdentifier) Then
        Return (From obj In Sources Where (obj.SourceType.Value = SourceTypeProperty.SourceTypeKind.TrafficStream And obj.SourceTrafficStream.Value = strSourceIdentifier)).FirstOrDefault
      Else
        Return (From obj In Sources Where (obj.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link And obj.SourceLink.Value = strSourceIdentifier)).FirstOrDefault
      End If
    End Get
  End Property

#End Region

End Class

End Namespace
