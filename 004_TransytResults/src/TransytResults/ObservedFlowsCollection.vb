' Holds the list of observed flows belonging to an ODMatrix, wrapped in a CollectionNode whose
' change events are forwarded to this object's listeners. WriteXml rebuilds the list from each
' "ObservedFlows" child element of a node, and WriteText writes all items inside one outer
' ObservedFlows element. Merge clones the collection under a new ODMatrix and AddChild fills it by
' merging every source item into it, so every copied item gets this collection as its parent.
' Dispose disposes each item before emptying the list.
Imports System.IO
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports SchemaModel

Namespace TransytResults
    Public Class ObservedFlowsCollection
        Implements IDisposable, IModelObject

#Region "Data Members"
        Private mParent As ODMatrix
        Private ReadOnly mSchema As SchemaElement
        ''' <summary>
        ''' WithEvents lets OnChildDataChanged receive the list's DataChangedEvent.
        ''' </summary>
        Private WithEvents _ObservedFlowss As CollectionNode(Of ObservedFlowsObservedFlows)
        Private mDisposed As Boolean
#End Region

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#Region "Object Model"
        Public ReadOnly Property Parent() As ODMatrix
            Get
                Return mParent
            End Get
        End Property

        Private ReadOnly Property ParentObject() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return mParent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return mSchema
            End Get
        End Property

        ''' <summary>
        ''' Exposed as ISchemaList, so callers see the list interface rather than the
        ''' CollectionNode.
        ''' </summary>
        <CollectionItem(True, True)>
        Public ReadOnly Property ObservedFlowss() As ISchemaList(Of ObservedFlowsObservedFlows)
            Get
                Return _ObservedFlowss
            End Get
        End Property

#End Region

#Region "Construction"
        Public Sub New(ByVal parentIn As ODMatrix)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' SetDefaults is accepted but has no effect here: the list always starts empty.
        ''' </summary>
        Public Sub New(ByVal parentIn As ODMatrix, ByVal SetDefaults As Boolean)
            mParent = parentIn
            mSchema = mParent.Schema.Children("ObservedFlows")
            _ObservedFlowss = New CollectionNode(Of ObservedFlowsObservedFlows)(Me, "ObservedFlows")
        End Sub

        Public Sub New(ByVal parentIn As ODMatrix, ByVal itemToClone As ObservedFlowsCollection)
            mParent = parentIn
            mSchema = itemToClone.Schema
            _ObservedFlowss = New CollectionNode(Of ObservedFlowsObservedFlows)(Me, itemToClone._ObservedFlowss.Schema)
        End Sub
#End Region

#Region "Disposal"
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return mDisposed
            End Get
        End Property

        ''' <summary>
        ''' Items are disposed before Clear so each releases its own children; the flag is set even
        ''' when disposing is False.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not mDisposed Then
                If disposing Then
                    For Each item As ObservedFlowsObservedFlows In _ObservedFlowss
                        item.Dispose()
                    Next
                    _ObservedFlowss.Clear()
                    _ObservedFlowss = Nothing
                    mParent = Nothing
                End If
            End If
            mDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "Persistence"
        Public Function Merge(ByVal newParentObject As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newParent As ODMatrix = DirectCast(newParentObject, ODMatrix)
            Dim newItem As ObservedFlowsCollection = New ObservedFlowsCollection(newParent, Me)
            newItem.AddChild(Me)
            Return newItem
        End Function

        Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim other As ObservedFlowsCollection = DirectCast(source, ObservedFlowsCollection)
            ' Clearing first means the result holds exactly the source's items, not an append; for
            ' a source with 3 items this ends with 3 new items.
            _ObservedFlowss.Clear()
            For Each item As ObservedFlowsObservedFlows In other._ObservedFlowss
                ' Merge(Me) gives each copy this collection as parent instead of the source's
                ' collection.
                _ObservedFlowss.Add(DirectCast(item.Merge(Me), ObservedFlowsObservedFlows))
            Next
        End Sub

        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
            ' Reads rather than writes: any existing items are dropped and one item is built per
            ' matching child element, so an empty node gives an empty list.
            _ObservedFlowss.Clear()
            For Each childNode As XmlNode In node.SelectNodes("ObservedFlows")
                ' False skips defaults because WriteXml fills the item's fields next.
                Dim item As ObservedFlowsObservedFlows = New ObservedFlowsObservedFlows(Me, False)
                item.WriteXml(childNode)
                _ObservedFlowss.Add(item)
            Next
        End Sub

        Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
            ' A rejected schema writes nothing, and items are then not asked to write either.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, mSchema) Then
                writer.WriteLine("<ObservedFlows>")
                ' Each item writes its own ObservedFlows element, so the output nests
                ' ObservedFlows inside ObservedFlows; an empty list gives just the outer pair of
                ' lines.
                For Each item As ObservedFlowsObservedFlows In _ObservedFlowss
                    item.WriteText(writer)
                Next
                writer.WriteLine("</ObservedFlows>")
            End If
        End Sub
#End Region

        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _ObservedFlowss.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class
End Namespace
