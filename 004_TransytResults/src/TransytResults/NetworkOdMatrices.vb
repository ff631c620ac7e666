' Keeps a network's ODMatrix items in a unique-id collection and re-raises each change the
' collection reports through its own DataChangedEvent. WriteXml loads items from child XML nodes
' named ODMatrix. WriteText saves them inside an ODMatrices element, but only when
' PermittedTrafficChecker accepts the schema. Merge copies the set to another network by building
' an empty shell with the cloning constructor and then filling it through AddChild. Dispose
' disposes every item before releasing the collection and the parent.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTDataModel
Imports System.IO
Imports System.Xml
Imports Debug = System.Diagnostics.Debug

Namespace TransytResults
Public Class NetworkOdMatrices : Implements IDisposable, Core.IModelObject
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    Private _Parent As Network
    Public ReadOnly Property Parent As Network
        Get
            Return _Parent
        End Get
    End Property
    Private ReadOnly Property Core_IHierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    Private ReadOnly _Schema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
        Get
            Return _Schema
        End Get
    End Property

    Private WithEvents _ODMatrixs As Core.UniqueIdCollection(Of ODMatrix)
    <Core.CollectionItem(True, True)> Public ReadOnly Property ODMatrixs As Core.IUniqueIndexed(Of ODMatrix)
        Get
            Return _ODMatrixs
        End Get
    End Property

    Public Sub New(ByVal parentIn As Network)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema comes from the parent's "ODMatrices" child, so the parent's Schema must already
    ''' be set before this runs.
    ''' </summary>
    Public Sub New(ByVal parentIn As Network, ByVal SetDefaults As Boolean)
        _Parent = parentIn

        'Set schema
        _Schema = _Parent.Schema.Children("ODMatrices")

        'Instantiate ODMatrix lists
        Me._ODMatrixs = New Core.UniqueIdCollection(Of ODMatrix)(Me, "ODMatrix")
    End Sub

    ''' <summary>
    ''' Only the schema is taken from itemToClone, and the new collection reuses the source
    ''' collection's schema. No items are copied here; Merge fills them afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As Network, ByVal itemToClone As NetworkOdMatrices)
        _Parent = parentIn

        'Set schema
        _Schema = itemToClone.Schema

        'Instantiate ODMatrix lists
        Me._ODMatrixs = New Core.UniqueIdCollection(Of ODMatrix)(Me, itemToClone._ODMatrixs.Schema)
    End Sub

#Region "IDisposable Support"
    Private _IsDisposed As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' This guard makes any repeated Dispose call do nothing. The flag below is set even when
        ' disposing is False.
        If Not Me._IsDisposed Then
            If disposing Then
                'Dispose dependents
                For Each item As ODMatrix In Me._ODMatrixs
                    item.Dispose()
                Next

                'Remove event handler
                Me._ODMatrixs.Clear()
                ' Setting the WithEvents field to Nothing detaches OnChildDataChanged. After disposal,
                ' members that touch the collection throw NullReferenceException.
                Me._ODMatrixs = Nothing

                'Set parent to nothing
                _Parent = Nothing

            End If
        End If
        Me._IsDisposed = True
    End Sub

    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return Me._IsDisposed
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' newParent must be a Network, or DirectCast throws InvalidCastException before anything is
    ''' built.
    ''' </summary>
    Public Function Merge(newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim o = DirectCast(newParent, Network)
        Dim out As New NetworkOdMatrices(o, Me)
        out.AddChild(Me)
        Return out
    End Function

    ''' <summary>
    ''' Clearing first means each call replaces the contents rather than appending to them. Each new
    ''' entry is whatever the source item's Merge returns with this object as its new parent.
    ''' </summary>
    Public Sub AddChild(ObjectToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim source = DirectCast(ObjectToCopy, NetworkOdMatrices)
        'Copy ODMatrixs
        Me._ODMatrixs.Clear()
        For Each item As ODMatrix In source._ODMatrixs
            Me._ODMatrixs.Add(DirectCast(item.Merge(Me), ODMatrix))
        Next
    End Sub

#Region "Load"
    ''' <summary>
    ''' Despite its name, this reads from XML. Each matching child node becomes one ODMatrix, built
    ''' with SetDefaults False and filled from its node before it joins the collection.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml
        Me._ODMatrixs.Clear()
        'Create ODMatrix items
        For Each child As XmlNode In node.SelectNodes("ODMatrix")
            Dim newChild As New ODMatrix(Me, False)
            newChild.WriteXml(child)
            Me._ODMatrixs.Add(newChild)
        Next
    End Sub
#End Region

#Region "Save"
    Public Sub WriteText(ByVal writer As StreamWriter) Implements Core.IModelObject.WriteText
        'Write ODMatrixs
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Return
        writer.WriteLine("<ODMatrices>")
        For Each item As ODMatrix In Me._ODMatrixs
            item.WriteText(writer)
        Next
        writer.WriteLine("</ODMatrices>")
    End Sub
#End Region

    ''' <summary>
    ''' Because the field is declared WithEvents, this handler follows whichever collection the
    ''' field holds. The original sender is passed on, so listeners see which child changed.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _ODMatrixs.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
