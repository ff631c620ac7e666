Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' Where the traffic of a traffic stream comes from: the entry settings and the list of sources.
''' </summary>
Public Class TrafficStreamSources
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TrafficStream
    Public ReadOnly Property Parent As TrafficStream
        Get
            Return _Parent
        End Get
    End Property
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Entry As TrafficStreamSourcesEntry
    Private WithEvents _Sources As Core.DataCollection(Of TrafficStreamSourcesSource)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Sources As Core.ISortableList(Of TrafficStreamSourcesSource)
        Get
            Return _Sources
        End Get
    End Property

    Public Sub New(ByVal parentIn As TrafficStream)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Sources" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStream, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Sources")
        _Entry = New TrafficStreamSourcesEntry(Me, SetDefaults)
        _Sources = New Core.DataCollection(Of TrafficStreamSourcesSource)(Me, "Source")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStream, ByVal itemToClone As TrafficStreamSources)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Entry = New TrafficStreamSourcesEntry(Me, itemToClone._Entry)
        _Sources = New Core.DataCollection(Of TrafficStreamSourcesSource)(Me, itemToClone._Sources.Schema)
        HookChildren()
    End Sub

    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        Return New Core.IModelObject() {_Entry}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"Entry"}
    Private Sub HookChildren()
        For Each child In Nodes()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Nodes()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                child.Dispose()
            Next
            For Each childItem As TrafficStreamSourcesSource In _Sources
                childItem.Dispose()
            Next
            Sources.Clear()
            _Sources = Nothing
            _Parent = Nothing
        End If
        ' Set on every call, so a second call does nothing.
        _IsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim cloneObject As New TrafficStreamSources(DirectCast(parentNode, TrafficStream), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a TrafficStreamSources, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As TrafficStreamSources = DirectCast(dataNode, TrafficStreamSources)
        Dim theirNodes = dataToClone.Nodes()
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            myNodes(index).AddChild(theirNodes(index))
        Next
        Sources.Clear()
        For Each childItem As TrafficStreamSourcesSource In dataToClone._Sources
            _Sources.Add(DirectCast(childItem.Merge(Me), TrafficStreamSourcesSource))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim xmlNode As System.Xml.XmlNode
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            xmlNode = sourceNode.SelectSingleNode(NodeNames(index))
            If xmlNode IsNot Nothing Then myNodes(index).WriteXml(xmlNode)
        Next
        Sources.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Source")
            Dim childItem As New TrafficStreamSourcesSource(Me, False)
            childItem.WriteXml(childNode)
            _Sources.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Sources element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Sources>")
        For Each child In Nodes()
            child.WriteText(writer)
        Next
        For Each childItem As TrafficStreamSourcesSource In _Sources
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Sources>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Sources.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
    ''' <summary>
    ''' Looks up a source by the id it comes from, as the link and path segment sources do: an id
    ''' with a stream separator is matched against the sources' traffic streams, any other id
    ''' against their links. The first match is returned, or Nothing.
    ''' </summary>
    Default Public ReadOnly Property getSourceObj(ByVal sourceIdentifier As String) As TrafficStreamSourcesSource
        Get
            If App.TransytHelpers.ArmTrafficStreamId.HasSeparator(sourceIdentifier) Then
                Return (From source In Sources Where source.SourceTrafficStream.Value = sourceIdentifier).FirstOrDefault()
            Else
                Return (From source In Sources Where source.SourceLink.Value = sourceIdentifier).FirstOrDefault()
            End If
        End Get
    End Property
End Class
End Namespace
