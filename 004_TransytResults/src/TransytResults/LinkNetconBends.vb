' Holds a link netcon's bends in a DataCollection under the "Bends" schema element, and exposes
' that collection as a sortable list and, through two interfaces, as enumerables of indexed and
' plain bends. The list is filled in one of three ways: with default bends, with one bend per Bend
' XML element, or by merging each bend of another list, and the last two clear it first. WriteText
' emits the bends inside a Bends element in list order, while FirstBend and LastBend pick the two
' ends of the list after it is sorted.
Imports System.IO
Imports System.Xml
Imports Core
Imports BendContracts
Imports SchemaModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class LinkNetconBends
    Implements IDisposable, IModelObject, IBendList, IBendCollection

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private _parent As LinkNetcon
    Private ReadOnly _schema As SchemaElement
    ''' <summary>
    ''' Declared WithEvents so that change events from the collection reach OnChildDataChanged.
    ''' </summary>
    Private WithEvents _Bends As DataCollection(Of LinkNetconBendsBend)
    Private _disposed As Boolean

    Public ReadOnly Property Parent As LinkNetcon
        Get
            Return _parent
        End Get
    End Property

    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
        Get
            Return _schema
        End Get
    End Property

    ''' <summary>
    ''' Both interface properties and Bends return the same collection object, so a change made
    ''' through one is seen by the others.
    ''' </summary>
    Private ReadOnly Property IBendList_Bend As ISchemaEnumerable(Of IIndexedBend) Implements IBendList.Bend
        Get
            Return _Bends
        End Get
    End Property

    Private ReadOnly Property IBendCollection_Bend As ISchemaEnumerable(Of IBend) Implements IBendCollection.Bend
        Get
            Return _Bends
        End Get
    End Property

    <CollectionItem(True, True)>
    Public ReadOnly Property Bends As ISortableList(Of LinkNetconBendsBend)
        Get
            Return _Bends
        End Get
    End Property

    Public Sub New(parentIn As LinkNetcon)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' With defaults there are two bends, indexed 0 and 1 as the diagram editor numbers a link's
    ''' bends, so FirstBend and LastBend return different items. Without defaults the list starts
    ''' empty.
    ''' </summary>
    Public Sub New(parentIn As LinkNetcon, SetDefaults As Boolean)
        _parent = parentIn
        _schema = _parent.Schema.Children("Bends")
        _Bends = New DataCollection(Of LinkNetconBendsBend)(Me, "Bend")
        If SetDefaults Then
            ' Each default bend is also built with its own defaults, and its Index is then
            ' overwritten with the loop counter before it is added.
            For index As Integer = 0 To 1
                Dim bend As New LinkNetconBendsBend(Me, SetDefaults)
                bend.Index.Value = index
                _Bends.Add(bend)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The clone starts with no bends; Merge fills it straight afterwards through AddChild.
    ''' </summary>
    Public Sub New(parentIn As LinkNetcon, itemToClone As LinkNetconBends)
        _parent = parentIn
        _schema = itemToClone.Schema
        _Bends = New DataCollection(Of LinkNetconBendsBend)(Me, itemToClone._Bends.Schema)
    End Sub

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _disposed
        End Get
    End Property

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                ' Every bend is disposed before the list is cleared, so none of them outlives the
                ' list undisposed.
                For Each bend As LinkNetconBendsBend In _Bends
                    bend.Dispose()
                Next
                _Bends.Clear()
                _Bends = Nothing
                _parent = Nothing
            End If
        End If
        _disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(parentObject As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newParent As LinkNetcon = DirectCast(parentObject, LinkNetcon)
        Dim copy As New LinkNetconBends(newParent, Me)
        copy.AddChild(Me)
        Return copy
    End Function

    ''' <summary>
    ''' Clearing first means that calling this twice with the same source doesn't double the bends.
    ''' Each source bend is merged with this list as its parent, which gives new bend objects and
    ''' leaves source holding its own bends.
    ''' </summary>
    Public Sub AddChild(node As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim source As LinkNetconBends = DirectCast(node, LinkNetconBends)
        _Bends.Clear()
        For Each bend As LinkNetconBendsBend In source._Bends
            _Bends.Add(DirectCast(bend.Merge(Me), LinkNetconBendsBend))
        Next
    End Sub

    Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
        ' Current bends are dropped without being disposed. The loaded list has exactly one bend
        ' per Bend child of node, in document order, and each is built without defaults so that
        ' only values present in the XML are set. For example, a node with three Bend children
        ' yields three bends.
        _Bends.Clear()
        For Each bendNode As XmlNode In node.SelectNodes("Bend")
            Dim bend As New LinkNetconBendsBend(Me, False)
            bend.WriteXml(bendNode)
            _Bends.Add(bend)
        Next
    End Sub

    Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
            writer.WriteLine("<Bends>")
            ' Written in list order, not in Index order, so the output keeps the order in which
            ' the bends were added or loaded.
            For Each bend As LinkNetconBendsBend In _Bends
                bend.WriteText(writer)
            Next
            writer.WriteLine("</Bends>")
        End If
    End Sub

    Private Sub OnChildDataChanged(sender As IHierarchyNode, args As IDataChangeArgs) Handles _Bends.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

    ''' <summary>
    ''' Needs at least one bend. With exactly one, FirstBend and LastBend return the same item. The
    ''' bends are taken in index order, whether the editor numbered them from 0 or adding a bend
    ''' renumbered them from 1.
    ''' </summary>
    Public Function FirstBend() As LinkNetconBendsBend
        ' The sorted list is built from Bends at each call, so this needs no particular order from
        ' callers.
        Return Bends.ToSortedList.First()
    End Function

    Public Function LastBend() As LinkNetconBendsBend
        Return Bends.ToSortedList.Last()
    End Function

End Class
End Namespace
