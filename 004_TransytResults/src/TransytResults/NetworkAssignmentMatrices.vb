' Holds the assignment matrices that belong to one network, in a unique-id collection this object
' owns. An instance starts empty, built from the parent's schema or from another instance. It is
' then filled from an XML node, or by merging each item of a source instance under the new owner.
' Change events from the collection are passed upward. Disposal tears down each item before
' releasing the collection and the parent.
Imports Core
Imports SchemaModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
    Public Class NetworkAssignmentMatrices
        Implements IModelObject, IDisposable
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As Network
            Get
                Return _Parent
            End Get
        End Property
        Private _Parent As Network
        Private ReadOnly Property _IParent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property
        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property
        Private ReadOnly _Schema As SchemaElement

        <CollectionItem(True, True)>
        Public ReadOnly Property AssignmentMatrixs As IUniqueIndexed(Of AssignmentMatrix)
            Get
                Return _AssignmentMatrixs
            End Get
        End Property
        ''' <summary>
        ''' WithEvents lets OnDataChanged handle the collection's DataChangedEvent; disposal sets
        ''' this field to Nothing, so members that use it must not run afterwards.
        ''' </summary>
        Private WithEvents _AssignmentMatrixs As UniqueIdCollection(Of AssignmentMatrix)

        Public Sub New(ByVal parentIn As Network)
            Me.New(parentIn, True)
        End Sub

        Public Sub New(ByVal parentIn As Network, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            ' The schema is looked up by child name on the parent's schema, so the parent's schema
            ' must already be in place.
            _Schema = Parent.Schema.Children("AssignmentMatrices")
            _AssignmentMatrixs = New UniqueIdCollection(Of AssignmentMatrix)(Me, "AssignmentMatrix")
        End Sub
        Public Sub New(ByVal parentIn As Network, ByVal itemToClone As NetworkAssignmentMatrices)
            _Parent = parentIn
            _Schema = itemToClone.Schema
            ' Only the collection schema is copied from the source; the new collection starts
            ' empty and is filled by AddChild, as Merge does.
            _AssignmentMatrixs = New UniqueIdCollection(Of AssignmentMatrix)(Me, itemToClone._AssignmentMatrixs.Schema)
        End Sub
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        ' IDisposable
        ''' <summary detaillevel="0">
        ''' Dispose the assignment matrices.
        ''' </summary>
        ''' <param name="disposing">if True clean up all managed and unmanaged resources. If False clean up only unmanaged
        ''' resources.</param>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Repeated Dispose calls find IsDisposed True and skip the cleanup, only setting the
            ' flag again.
            If Not IsDisposed Then
                If disposing Then
                    ' Each matrix is disposed while still reachable, before the collection is
                    ' cleared and released.
                    For Each item As AssignmentMatrix In _AssignmentMatrixs
                        item.Dispose()
                    Next
                    _AssignmentMatrixs.Clear()
                    _AssignmentMatrixs = Nothing
                    _Parent = Nothing
                End If
                ' These classes do not have unmanaged resources.
            End If
            _IsDisposed = True
        End Sub
        ''' <summary detaillevel="0">
        ''' Dispose of this instance of the assignment matrices and all managed and unmanaged resources.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Dispose(True) has already done all cleanup, so no finalizer run is needed.
            System.GC.SuppressFinalize(Me)
        End Sub
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' The argument must be a Network; any other type fails this conversion at run time.
            Dim ParentCast As Network = parentIn
            ' The clone constructor gives an empty collection, and AddChild then fills it, so a
            ' source with three matrices yields three new matrices owned by newnetwork.
            Dim newnetwork As New NetworkAssignmentMatrices(ParentCast, Me)
            newnetwork.AddChild(Me)
            Return newnetwork
        End Function
        Public Sub AddChild(ByVal thingToCopyFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim assignmentMatricesTC As NetworkAssignmentMatrices = thingToCopyFrom
            ' Existing contents are dropped first, so AddChild replaces the collection rather than
            ' appending to it.
            _AssignmentMatrixs.Clear()
            For Each item In assignmentMatricesTC._AssignmentMatrixs
                ' Each item's Merge is given Me, so the copy is owned by this instance and not by
                ' the source.
                _AssignmentMatrixs.Add(DirectCast(item.Merge(Me), AssignmentMatrix))
            Next
        End Sub
        Public Sub WriteXml(xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            ' Loads state from the node: the collection is replaced by one matrix per
            ' AssignmentMatrix child node, in document order.
            _AssignmentMatrixs.Clear()
            For Each XmlNode1 As System.Xml.XmlNode In xmlNode.SelectNodes("AssignmentMatrix")
                Dim newAssignmentMatrix As New AssignmentMatrix(Me, False)
                newAssignmentMatrix.WriteXml(XmlNode1)
                _AssignmentMatrixs.Add(newAssignmentMatrix)
            Next
        End Sub
        Public Sub WriteText(streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            ' When the schema is not permitted, nothing is written, not even the enclosing tags.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                streamWriter.WriteLine("<" & "AssignmentMatrices" & ">")
                For Each item In _AssignmentMatrixs
                    item.WriteText(streamWriter)
                Next
                streamWriter.WriteLine("</" & "AssignmentMatrices" & ">")
            End If
        End Sub


        ''' <summary>
        ''' Passes change notifications from any matrix in the collection to this object's
        ''' listeners, keeping the original sender.
        ''' </summary>
        Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _AssignmentMatrixs.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
    End Class
End Namespace
