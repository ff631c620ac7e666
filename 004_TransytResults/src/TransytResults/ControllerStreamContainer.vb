' Holds a Network's ControllerStream items in a unique-id collection and relays the collection's
' change events upward as this container's own DataChangedEvent. Merge makes deep copies: it
' builds an empty container under the new parent with the clone constructor, then fills it through
' AddChild, which merges each item with the copy as its parent. WriteXml rebuilds the collection
' from the ControllerStream child elements of a node. WriteText emits the items between
' ControllerStreams tags. Dispose disposes the items before dropping the collection and the
' parent.
Imports Core
Imports SchemaModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    Public Class ControllerStreamContainer
        Implements IDisposable, IModelObject

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Private _parent As Network
        Private ReadOnly _schema As SchemaElement
        ''' <summary>
        ''' Declared WithEvents so OnControllerStreamsDataChanged can relay the collection's
        ''' DataChangedEvent; once Dispose sets it to Nothing, that handler is unhooked and nothing
        ''' more is relayed.
        ''' </summary>
        Private WithEvents _ControllerStreams As UniqueIdCollection(Of ControllerStream)
        Private _isDisposed As Boolean

        Public ReadOnly Property Parent As Network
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

        <CollectionItem(True, True)>
        Public ReadOnly Property ControllerStreams As IUniqueIndexed(Of ControllerStream)
            Get
                Return _ControllerStreams
            End Get
        End Property

        Public Sub New(ByVal parentIn As Network)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The schema is looked up by the child name ControllerStreams under the parent's schema,
        ''' so the parent's schema must already be set; the collection starts empty.
        ''' </summary>
        Public Sub New(ByVal parentIn As Network, ByVal SetDefaults As Boolean)
            _parent = parentIn
            _schema = _parent.Schema.Children("ControllerStreams")
            _ControllerStreams = New UniqueIdCollection(Of ControllerStream)(Me, "ControllerStream")
        End Sub

        ''' <summary>
        ''' Reuses the source's container and collection schemas but copies no items; Merge fills
        ''' them afterwards through AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As Network, ByVal itemToClone As ControllerStreamContainer)
            _parent = parentIn
            _schema = itemToClone.Schema
            _ControllerStreams = New UniqueIdCollection(Of ControllerStream)(Me, itemToClone._ControllerStreams.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' Each item is disposed before the collection is cleared and released; a second call skips
        ''' that work because _isDisposed is already True.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not _isDisposed Then
                If disposing Then
                    For Each controllerStreamItem As ControllerStream In _ControllerStreams
                        controllerStreamItem.Dispose()
                    Next
                    _ControllerStreams.Clear()
                    _ControllerStreams = Nothing
                    _parent = Nothing
                End If
            End If
            _isDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentNetwork As Network = DirectCast(newParent, Network)
            Dim copy As New ControllerStreamContainer(parentNetwork, Me)
            copy.AddChild(Me)
            Return copy
        End Function

        ''' <summary>
        ''' Clearing first makes a repeated call replace the items rather than append to them; each
        ''' source item is merged with this container as its new parent, so the copies belong here
        ''' and not to the source.
        ''' </summary>
        Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim sourceContainer As ControllerStreamContainer = DirectCast(source, ControllerStreamContainer)
            _ControllerStreams.Clear()
            For Each controllerStreamItem As ControllerStream In sourceContainer._ControllerStreams
                _ControllerStreams.Add(DirectCast(controllerStreamItem.Merge(Me), ControllerStream))
            Next
        End Sub

        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            ' Existing items are discarded, so afterwards the collection holds exactly the
            ' ControllerStream elements found directly under xmlNode, in document order; a node
            ' with no such children leaves it empty.
            _ControllerStreams.Clear()

            Dim controllerStreamNode As System.Xml.XmlNode
            For Each controllerStreamNode In xmlNode.SelectNodes("ControllerStream")
                Dim newControllerStream = New ControllerStream(Me, False)
                newControllerStream.WriteXml(controllerStreamNode)
                _ControllerStreams.Add(newControllerStream)
            Next
        End Sub

        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            ' When the checker rejects this schema nothing is written, not even the enclosing
            ' tags.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                streamWriter.WriteLine("<ControllerStreams>")
                For Each controllerStreamItem As ControllerStream In _ControllerStreams
                    controllerStreamItem.WriteText(streamWriter)
                Next
                streamWriter.WriteLine("</ControllerStreams>")
            End If
        End Sub

        ''' <summary>
        ''' Passes the sender and arguments through unchanged, so listeners of this container
        ''' receive the collection's own event data.
        ''' </summary>
        Private Sub OnControllerStreamsDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _ControllerStreams.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class

End Namespace
