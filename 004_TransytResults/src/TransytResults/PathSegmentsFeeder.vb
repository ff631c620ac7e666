' Holds the feeder path segments belonging to one traffic stream, keeping them in a unique-id
' collection whose change events are re-raised as this node's own DataChangedEvent. Segments
' arrive by reading XML PathSegment nodes in WriteXml, or by Merge, which builds a copy under a
' new parent and fills it through AddChild. WriteText emits them inside a PathSegmentsFeeder
' element. Dispose disposes each segment and releases the collection and parent link.
Namespace TransytResults
Public Class PathSegmentsFeeder
    Implements IDisposable
    Implements Core.IModelObject
    Implements IPathSegmentList

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.TrafficStream
        Get
            Return ParentTrafficStream
        End Get
    End Property
    Private Readonly Property parent_Interface As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return ParentTrafficStream
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return m_ProtoTypeNode
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStream)
        Me.new(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal SetDefaults As Boolean)
        ParentTrafficStream = parentIn
        ' The schema is looked up by name among the parent's schema children, so parentIn must be
        ' non-null and its schema must have a PathSegmentsFeeder child.
        m_ProtoTypeNode = ParentTrafficStream.Schema.Children("PathSegmentsFeeder")
        _PathSegments = New Core.UniqueIdCollection(Of FeederPathSegment)(Me, "PathSegment")
    End Sub
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal itemToClone As PathSegmentsFeeder)
        ParentTrafficStream = parentIn
        m_ProtoTypeNode = itemToClone.Schema

        ' The cloning constructor reuses the source's schemas but copies no segments; Merge fills
        ' them afterwards through AddChild.
        _PathSegments = New Core.UniqueIdCollection(Of FeederPathSegment)(Me, itemToClone._PathSegments.Schema)
    End Sub

    Private ParentTrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream
    Dim m_ProtoTypeNode As SchemaModel.SchemaElement

    Private WithEvents _PathSegments As Core.UniqueIdCollection(Of FeederPathSegment)
    ''' <summary>
    ''' Exposes the same collection as an enumerable of ILink for IPathSegmentList callers.
    ''' </summary>
    Private ReadOnly Property PathSegment As Core.ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.ILink) Implements IPathSegmentList.PathSegment
        Get
            Return _PathSegments
        End Get
    End Property
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property PathSegments As Core.IUniqueIndexed(Of FeederPathSegment)
        Get
            Return _PathSegments
        End Get
    End Property

    Private disposedValue As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the first call with disposing True releases children; disposedValue is then set, so
        ' repeated Dispose calls skip the release.
        If Not disposedValue AndAlso (disposing) Then
            For Each PathSegment As FeederPathSegment In _PathSegments
                PathSegment.Dispose()
            Next
            _PathSegments.Clear()
            _PathSegments = Nothing
            ParentTrafficStream = Nothing
        End If
        disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim a = CType(newParent, TRANSYTDataModel.TRANSYTData.TrafficStream)
        ' The new instance shares this one's schemas; AddChild then copies each segment merged
        ' onto the new owner. CType throws if newParent is not a TrafficStream.
        Dim b As New PathSegmentsFeeder(a, Me)
        b.AddChild(Me)
        Return b
    End Function

    Public Sub AddChild(ByVal sourceNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim Source = CType(sourceNode, PathSegmentsFeeder)

        ' Clearing first makes the result hold exactly the source's segments rather than appending
        ' to existing ones.
        _PathSegments.Clear()
        For Each PathSegment_loopVariable In Source._PathSegments
            Dim PathSegment = PathSegment_loopVariable
            _PathSegments.Add(PathSegment.Merge(Me))
        Next PathSegment_loopVariable
    End Sub
    ''' <summary>
    ''' Despite its name, this reads from the node: it replaces all segments with one
    ''' FeederPathSegment per direct PathSegment child element, in document order.
    ''' </summary>
    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        _PathSegments.Clear()

        For Each ChildNode As System.Xml.XmlNode In node.SelectNodes("PathSegment")
            Dim act = New FeederPathSegment(Me, False)
            act.WriteXml(ChildNode)
            _PathSegments.Add(act)
        Next ChildNode
    End Sub
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When the schema element is not permitted, nothing is written, not even the enclosing
        ' tags.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, m_ProtoTypeNode) Then Exit Sub
        writer.WriteLine("<PathSegmentsFeeder>")
        For Each PathSegment As FeederPathSegment In _PathSegments
            PathSegment.WriteText(writer)
        Next
        writer.WriteLine("</PathSegmentsFeeder>")
    End Sub



    Private Sub _PathSegments_DataChangedEvent(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _PathSegments.DataChangedEvent
        ' Forwards collection changes unchanged so listeners on this node see edits to any
        ' segment.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
    Public Function GetPathSegment(ByVal key As String) As FeederPathSegment
        Return PathSegments(key)
    End Function
    ''' <summary>
    ''' Performs the same key lookup on PathSegments as GetPathSegment.
    ''' </summary>
    Public Function FindPathSegment(ByVal key As String) As FeederPathSegment
        Return PathSegments(key)
    End Function
End Class
End Namespace
