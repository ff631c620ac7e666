' Holds the traffic streams of one Arm in a collection keyed by unique ID, sitting between the arm
' and its TrafficStream items. The SetDefaults constructor seeds one stream. The clone constructor
' leaves the list empty, and AddChild later fills it by merging each source stream under this
' collection. WriteXml rebuilds the list from the TrafficStream elements of a node, and WriteText
' wraps each stream's output in a TrafficStreams block. Change events from the list are re-raised
' to the parent.
Imports Core
Imports SchemaModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    Public Class TrafficStreamCollection
        Implements IDisposable, IModelObject

#Region " Generated code "
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
        Public ReadOnly Property Parent() As Arm
            Get
                Return _Parent
            End Get
        End Property
        Private _Parent As Arm
        Private ReadOnly Property Framework_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property
        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property
        Private ReadOnly _Schema As SchemaElement
        ''' <summary>
        ''' Declared WithEvents so ChildDataChanged receives the collection's change events; callers
        ''' only get the read-only IUniqueIndexed view.
        ''' </summary>
        Private WithEvents _TrafficStreams As UniqueIdCollection(Of TrafficStream)
        <CollectionItem(True, True)> _
        Public ReadOnly Property TrafficStreams() As IUniqueIndexed(Of TrafficStream)
            Get
                Return _TrafficStreams
            End Get
        End Property
        Public Sub New(ByVal parentIn As Arm)
            Me.New(parentIn, True)
        End Sub
        Public Sub New(ByVal parentIn As Arm, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            ' Requires the parent Arm's schema to contain a "TrafficStreams" child.
            _Schema = Me._Parent.Schema.Children("TrafficStreams")
            _TrafficStreams = New UniqueIdCollection(Of TrafficStream)(Me, "TrafficStream")
            ' With defaults on, the list starts with exactly one stream, built with the same flag.
            If SetDefaults Then
                Me._TrafficStreams.Add(New TrafficStream(Me, SetDefaults))
            End If
        End Sub
        Public Sub New(ByVal parentIn As Arm, ByVal itemToClone As TrafficStreamCollection)
            _Parent = parentIn
            _Schema = itemToClone.Schema
            ' No streams are copied here; the list stays empty until AddChild runs.
            Me._TrafficStreams = New UniqueIdCollection(Of TrafficStream)(Me, itemToClone._TrafficStreams.Schema)
        End Sub
        Private _IsDisposed As Boolean = False
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me._IsDisposed Then
                If disposing Then
                    ' Streams are disposed one by one before the list is cleared and released.
                    For Each tmpChild As TrafficStream In Me._TrafficStreams
                        tmpChild.Dispose()
                    Next tmpChild
                    Me._TrafficStreams.Clear()
                    Me._TrafficStreams = Nothing
                    Me._Parent = Nothing
                End If
            End If
            Me._IsDisposed = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
        Public Function Merge(ByVal Cloner As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentIn As Arm = DirectCast(Cloner, Arm)
            Dim NewClonee As New TrafficStreamCollection(parentIn, Me)
            NewClonee.AddChild(Me)
            Return NewClonee
        End Function
        Public Sub AddChild(ByVal ItemToClone As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim NewClonee As TrafficStreamCollection = DirectCast(ItemToClone, TrafficStreamCollection)
            ' Clearing first makes AddChild a replace rather than an append. Merging a source with
            ' 2 streams into a collection holding 3 leaves exactly 2, each produced by the
            ' stream's own Merge with this collection as the cloner.
            Me._TrafficStreams.Clear()
            For Each tmpChild As TrafficStream In NewClonee._TrafficStreams
                Me._TrafficStreams.Add(DirectCast(tmpChild.Merge(Me), TrafficStream))
            Next tmpChild
        End Sub
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            Dim tmpXmlNodeList As System.Xml.XmlNodeList
            Dim tmpXmlNode As System.Xml.XmlNode
            ' Also replaces rather than appends: a node with no TrafficStream elements leaves the
            ' list empty, even if defaults had seeded a stream.
            Me._TrafficStreams.Clear()
            tmpXmlNodeList = xmlNode.SelectNodes("TrafficStream")
            For Each tmpXmlNode In tmpXmlNodeList
                ' Each stream is built with SetDefaults False, and its values then come from its
                ' own XML element.
                Dim tmpChild As New TrafficStream(Me, False)
                tmpChild.WriteXml(tmpXmlNode)
                Me._TrafficStreams.Add(tmpChild)
            Next tmpXmlNode
        End Sub
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            ' If the schema is not permitted, no block is emitted at all, not even an empty
            ' TrafficStreams pair.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) Then
                streamWriter.WriteLine("<TrafficStreams>")
                For Each tmpChild As TrafficStream In Me._TrafficStreams
                    tmpChild.WriteText(streamWriter)
                Next
                streamWriter.WriteLine("</TrafficStreams>")
            End If
        End Sub
        ''' <summary>
        ''' Forwards events with the original sender, so a change in any stream reaches the Arm and,
        ''' through it, the levels above.
        ''' </summary>
        Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _TrafficStreams.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
#End Region

    End Class
End Namespace
