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
''' <summary>
''' Holds the ordered list of bend points for one connector, using the parent's "Bends" schema
''' child, and exposes the list through both bend interfaces.
''' </summary>
Public Class NetconBends3
    Implements System.IDisposable
    Implements IModelObject
    Implements IBendList
    Implements IBendCollection

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private m_Parent As NetconElement2
    Public ReadOnly Property Parent() As NetconElement2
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

    Private WithEvents _Bends As DataCollection(Of NetconBend2)
    Private ReadOnly Property IBendList_Bend() As ISchemaEnumerable(Of IBend2) Implements IBendList.Bend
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
    Public ReadOnly Property Bends() As ISortableList(Of NetconBend2)
        Get
            Return _Bends
        End Get
    End Property

    Public Sub New(ByVal parentIn As NetconElement2)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' With defaults, the list starts with two defaulted bends. Without them, it starts empty.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetconElement2, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        m_Schema = m_Parent.Schema.Children("Bends")

        _Bends = New DataCollection(Of NetconBend2)(Me, "Bend")
        'initialize element properties
        If SetDefaults Then
            _Bends.Add(New NetconBend2(Me, SetDefaults))
            _Bends.Add(New NetconBend2(Me, SetDefaults))
        End If
    End Sub
    ''' <summary>
    ''' The clone gets the collection schema but no bends. Merge fills them through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetconElement2, ByVal itemToClone As NetconBends3)
        m_Parent = parentIn
        m_Schema = itemToClone.Schema

        _Bends = New DataCollection(Of NetconBend2)(Me, itemToClone._Bends.Schema)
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
                ' Each bend is disposed before the list is cleared, because the list itself does
                ' not dispose its members here.
                For Each member As NetconBend2 In _Bends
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
        Dim parent2 As NetconElement2 = DirectCast(parentIn, NetconElement2)
        Dim temp As NetconBends3 = New NetconBends3(parent2, Me)
        temp.AddChild(Me)
        Return temp
    End Function

    ''' <summary>
    ''' Replaces the whole list with merged copies of source's bends, in source order. An empty
    ''' source leaves this list empty.
    ''' </summary>
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim val As NetconBends3 = DirectCast(source, NetconBends3)
        _Bends.Clear()
        For Each member As NetconBend2 In val._Bends
            _Bends.Add(DirectCast(member.Merge(Me), NetconBend2))
        Next member
    End Sub

    ''' <summary>
    ''' Reads every "Bend" child in document order, replacing any existing bends, including the two
    ''' defaults. With no Bend nodes, the list ends up empty.
    ''' </summary>
    Public Sub WriteXml(ByVal parentNode As XmlNode) Implements IModelObject.WriteXml
        _Bends.Clear()
        For Each node As XmlNode In parentNode.SelectNodes("Bend")
            ' These bends are created without defaults, so values absent from the XML stay unset.
            Dim item As NetconBend2 = New NetconBend2(Me, False)
            item.WriteXml(node)
            _Bends.Add(item)
        Next node
    End Sub

    ''' <summary>
    ''' A list that is not permitted writes nothing, which also skips every bend inside it.
    ''' </summary>
    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) = False Then
            Return
        End If
        writer.WriteLine("<Bends>")
        For Each member As NetconBend2 In _Bends
            member.WriteText(writer)
        Next

        writer.WriteLine("</Bends>")
    End Sub

    Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Bends.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
