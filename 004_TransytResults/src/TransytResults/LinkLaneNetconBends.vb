Imports System.Xml
Imports System.IO

Namespace TransytResults
''' <summary>
''' Class Bends in item of class LinkLaneNetcon
''' - container for items of class LinkLaneNetconBend
''' </summary>
Public Class LinkLaneNetconBends
    Implements IDisposable, Core.IModelObject, BendContracts.IBendList, IBendCollection

    ''' <summary>
    ''' Ordered container of LinkLaneNetconBend items under one LinkLaneNetcon. Its XML form is a Bends element holding
    ''' one Bend element per item, in list order.
    ''' </summary>
    Private m_Parent As LinkLaneNetcon
    Private ReadOnly m_Schema As SchemaModel.SchemaElement
    Private WithEvents _Bends As Core.DataCollection(Of LinkLaneNetconBend)
    Private m_IsDisposed As Boolean

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    Public ReadOnly Property Parent() As LinkLaneNetcon
        Get
            Return m_Parent
        End Get
    End Property

    Private ReadOnly Property Parent_Interface() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
        Get
            Return m_Schema
        End Get
    End Property

    Private ReadOnly Property BendList_Bend() As Core.ISchemaEnumerable(Of BendContracts.IIndexedBend) Implements BendContracts.IBendList.Bend
        Get
            Return _Bends
        End Get
    End Property

    Private ReadOnly Property BendCollection_Bend() As Core.ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) Implements IBendCollection.Bend
        Get
            Return _Bends
        End Get
    End Property

    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Bends() As Core.ISortableList(Of LinkLaneNetconBend)
        Get
            Return _Bends
        End Get
    End Property

    ' Constructor - called from New instance of LinkLaneNetcon
    Public Sub New(ByVal parentIn As LinkLaneNetcon)
        Call Me.New(parentIn, True)
    End Sub

    ' Constructor - called from New instance of LinkLaneNetcon
    Public Sub New(ByVal parentIn As LinkLaneNetcon, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        m_Schema = m_Parent.Schema.Children("Bends")
        ' The collection is named "Bend", which is the same element name that WriteXml selects and
        ' that LinkLaneNetconBend.WriteText emits.
        _Bends = New Core.DataCollection(Of LinkLaneNetconBend)(Me, "Bend")
        If SetDefaults Then
            ' A default bend list always holds exactly two bends, each built with its own
            ' defaults.
            _Bends.Add(New LinkLaneNetconBend(Me, SetDefaults))
            _Bends.Add(New LinkLaneNetconBend(Me, SetDefaults))
        End If
    End Sub

    ' Clone Constructor - called from New instance of LinkLaneNetcon
    Public Sub New(ByVal parentIn As LinkLaneNetcon, ByVal itemToClone As LinkLaneNetconBends)
        m_Parent = parentIn
        m_Schema = itemToClone.Schema
        ' Like LinkLaneNetcon's clone constructor, this copies only the schema. The list stays empty
        ' until AddChild fills it.
        _Bends = New Core.DataCollection(Of LinkLaneNetconBend)(Me, itemToClone._Bends.Schema)
    End Sub

    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Disposes a Bends instance
    ''' </summary>
    ''' <param name="disposing">True if the contained items should be disposed as well.</param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_IsDisposed Then
            If disposing Then
                ' Each bend is disposed here because the list is then cleared and dropped, leaving
                ' no other reference from this object.
                For Each Itm As LinkLaneNetconBend In _Bends
                    Itm.Dispose()
                Next
                _Bends.Clear()
                _Bends = Nothing
                m_Parent = Nothing
            End If
        End If
        m_IsDisposed = True
    End Sub

    ''' <summary>
    ''' Disposes a Bends instance - use only if the parent item is being disposed
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Call Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Create a new instance of Bends which is a clone of this one
    ''' </summary>
    ''' <param name="parentIn">The LinkLaneNetcon instance which will be the parent of the new instance. May or may not be the same as the original instance parent - depending on circumstances.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim ParentCast As LinkLaneNetcon = DirectCast(parentIn, LinkLaneNetcon)
        Dim NewCopy As New LinkLaneNetconBends(ParentCast, Me)
        NewCopy.AddChild(Me)
        Return NewCopy
    End Function

    ''' <summary>
    ''' Copy data from an existing instance of Bends into this one
    ''' </summary>
    ''' <param name="itemToCopy"></param>
    ''' <remarks></remarks>
    Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim CastItem As LinkLaneNetconBends = DirectCast(itemToCopy, LinkLaneNetconBends)
        ' Clearing comes first, so itemToCopy must not be this same instance. Otherwise the source
        ' is emptied before the loop and the result has zero bends.
        _Bends.Clear()
        For Each Itm As LinkLaneNetconBend In CastItem._Bends
            ' Each bend is deep-copied through Merge with this list as its parent. The copies are
            ' never shared with the source list.
            Me._Bends.Add(DirectCast(Itm.Merge(Me), LinkLaneNetconBend))
        Next
    End Sub

    ''' <summary>
    ''' Populate the instance from an xmlNode
    ''' </summary>
    ''' <param name="xmlNode">The xml node containing the item data</param>
    ''' <remarks></remarks>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
        ' Replaces the whole list, including any default bends. A Bends node with no Bend children
        ' leaves the list empty.
        _Bends.Clear()
        Dim BendNodeList As XmlNodeList
        BendNodeList = xmlNode.SelectNodes("Bend")
        For Each XMLBendNode As XmlNode In BendNodeList
            ' Built with SetDefaults False, so an attribute or element missing from the XML stays
            ' at the constructor value rather than the schema default.
            Dim Itm As New LinkLaneNetconBend(Me, False)
            Itm.WriteXml(XMLBendNode)
            _Bends.Add(Itm)
        Next XMLBendNode
    End Sub

    ''' <summary>
    ''' Write out data in xml format
    ''' </summary>
    ''' <param name="streamWriter"></param>
    ''' <remarks></remarks>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
        ' If the list is not permitted, no Bends element is written. A later read then keeps
        ' whatever bends the new LinkLaneNetcon was constructed with.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            streamWriter.WriteLine("<Bends>")
            For Each Itm As LinkLaneNetconBend In _Bends
                Itm.WriteText(streamWriter)
            Next
            streamWriter.WriteLine("</Bends>")
        End If
    End Sub

    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

End Class 'LinkLaneNetconBends

End Namespace
