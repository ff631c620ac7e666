' Holds the ordered bend list of one connector in a DataCollection of ExitLinkLaneNetconBend. That
' same collection is exposed as IBendList, IBendCollection and a sortable typed list. Default
' construction creates two bends. Loading from XML and copying from another list both clear the
' collection first and then rebuild it, so old and new bends are never mixed. WriteText wraps each
' bend's own text in a <Bends> element, and changes raised by the collection are forwarded through
' DataChangedEvent.
Imports Core
Imports SchemaModel
Imports BendContracts
Imports System.IO
Imports Utilities
Imports DataTypes
Imports System.ComponentModel
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class ExitLinkLaneNetconBends
    Implements System.IDisposable
    Implements IModelObject
    Implements IBendList
    Implements IBendCollection

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private m_Parent As ExitLinkLaneNetcon
    Public ReadOnly Property Parent() As ExitLinkLaneNetcon
        Get
            Return m_Parent
        End Get
    End Property

    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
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
    ''' WithEvents routes the collection's DataChangedEvent to ChildDataChanged.
    ''' </summary>
    Private WithEvents _Bends As DataCollection(Of ExitLinkLaneNetconBend)
    Private ReadOnly Property IBendList_Bend() As ISchemaEnumerable(Of IIndexedBend) Implements IBendList.Bend
        Get
            Return _Bends
        End Get
    End Property
    Private ReadOnly Property IBendCollection_Bend() As ISchemaEnumerable(Of IBend) Implements IBendCollection.Bend
        Get
            Return _Bends
        End Get
    End Property
    <CollectionItem(True, True)> _
    Public ReadOnly Property Bends() As ISortableList(Of ExitLinkLaneNetconBend)
        Get
            Return _Bends
        End Get
    End Property

    Public Sub New(ByVal parentIn As ExitLinkLaneNetcon)
        Me.New(parentIn, True)
    End Sub
    Public Sub New(ByVal parentIn As ExitLinkLaneNetcon, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        ' Relies on the parent's Schema being set already, which ExitLinkLaneNetcon does before
        ' creating this list.
        m_Schema = m_Parent.Schema.Children("Bends")

        _Bends = New DataCollection(Of ExitLinkLaneNetconBend)(Me, "Bend")
        'initialize element properties
        If SetDefaults Then
            ' Two bends, each built with SetDefaults True, so a defaulted connector starts with
            ' both bend points initialized.
            _Bends.Add(New ExitLinkLaneNetconBend(Me, SetDefaults))
            _Bends.Add(New ExitLinkLaneNetconBend(Me, SetDefaults))
        End If
    End Sub
    Public Sub New(ByVal parentIn As ExitLinkLaneNetcon, ByVal itemToClone As ExitLinkLaneNetconBends)
        m_Parent = parentIn
        m_Schema = itemToClone.Schema

        ' The collection starts empty with the source's schema, and AddChild fills it.
        _Bends = New DataCollection(Of ExitLinkLaneNetconBend)(Me, itemToClone._Bends.Schema)
    End Sub
    Private m_IsDisposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_IsDisposed Then
            If disposing Then
                ' Each bend is disposed before the collection is cleared and released.
                For Each member As ExitLinkLaneNetconBend In _Bends
                    member.Dispose()
                Next
                _Bends.Clear()
                _Bends = Nothing
                m_Parent = Nothing
            End If
        End If
        Me.m_IsDisposed = True
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim parent2 As ExitLinkLaneNetcon = DirectCast(parentIn, ExitLinkLaneNetcon)
        Dim temp As ExitLinkLaneNetconBends = New ExitLinkLaneNetconBends(parent2, Me)
        temp.AddChild(Me)
        Return temp
    End Function

    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim val As ExitLinkLaneNetconBends = DirectCast(source, ExitLinkLaneNetconBends)
        ' Clearing first makes this a replacement. For example, a list holding two bends that
        ' copies from a source with three ends with exactly three copies.
        _Bends.Clear()
        For Each member As ExitLinkLaneNetconBend In val._Bends
            ' Merge with Me as parent gives each copy this list as its parent and leaves the
            ' source bend unchanged.
            _Bends.Add(DirectCast(member.Merge(Me), ExitLinkLaneNetconBend))
        Next member
    End Sub

    ''' <summary>
    ''' Despite its name, this reads. Each &lt;Bend&gt; child becomes a new bend built with
    ''' SetDefaults False and loaded from the node. A list holding two default bends that reads
    ''' three &lt;Bend&gt; elements ends with three, and one that reads none ends empty.
    ''' </summary>
    Public Sub WriteXml(ByVal parentNode As XmlNode) Implements IModelObject.WriteXml
        _Bends.Clear()
        For Each node As XmlNode In parentNode.SelectNodes("Bend")
            Dim item As ExitLinkLaneNetconBend = New ExitLinkLaneNetconBend(Me, False)
            item.WriteXml(node)
            _Bends.Add(item)
        Next node
    End Sub

    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        ' When the schema is not permitted, no <Bends> element is written at all.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) = False Then
            Return
        End If
        writer.WriteLine("<Bends>")
        For Each member As ExitLinkLaneNetconBend In _Bends
            member.WriteText(writer)
        Next

        writer.WriteLine("</Bends>")
    End Sub

    ''' <summary>
    ''' Forwards the collection's change events unchanged to listeners of this list.
    ''' </summary>
    Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Bends.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
