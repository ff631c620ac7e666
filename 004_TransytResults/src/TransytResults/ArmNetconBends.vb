' Keeps the ordered list of bends for one network connection in a DataCollection built against the
' "Bends" schema found through the parent ArmNetcon. A new list either receives two default bends
' or starts empty. Reading XML and copying from another list both clear the list and rebuild it
' bend by bend. The same collection object is handed out through IBendList, IBendCollection and
' the public Bends property, and its change events are re-raised towards the parent.
Option Explicit On
Imports System.IO
Imports System.Xml
Imports Core
Imports SchemaModel
Imports BendContracts
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class ArmNetconBends
    Implements IDisposable, IModelObject, IBendList, IBendCollection

#Region "Constructor(s)"

    Public Sub New(ByVal parentIn As ArmNetcon)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' With SetDefaults True, two bends are made, each with its fields initialised before its Index
    ''' is set, so the list holds Index 0 then Index 1. With False the list starts empty.
    ''' </summary>
    Public Sub New(ByVal parentIn As ArmNetcon, ByVal SetDefaults As Boolean)
        m_parent = parentIn
        m_schema = m_parent.Schema.Children("Bends")

        '   Create Items objects and add to items collection.
        _Bends = New DataCollection(Of TRANSYTDataModel.TRANSYTData.ArmNetconBendsBend)(Me, "Bend")

        ' Set Default Values for attributes. 
        If SetDefaults Then
            ' Bends are indexed from 0, as a link's default bends and the diagram editor's are.
            For index As Integer = 0 To 1
                Dim bend As New TRANSYTDataModel.TRANSYTData.ArmNetconBendsBend(Me, SetDefaults)
                bend.Index.Value = index
                _Bends.Add(bend)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clone constructor: only an empty collection sharing the source's schema is made; AddChild
    ''' supplies the bends.
    ''' </summary>
    Public Sub New(ByVal parentIn As ArmNetcon, ByVal itemToClone As ArmNetconBends)
        m_parent = parentIn
        m_schema = itemToClone.Schema
        _Bends = New DataCollection(Of TRANSYTDataModel.TRANSYTData.ArmNetconBendsBend)(Me, itemToClone._Bends.Schema)
    End Sub

#End Region


#Region "Dispose"

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Each bend is disposed before the collection holding it, and this happens only on the first
    ''' call.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_isDisposed Then
            If disposing Then ' Dispose managed resources. 

                ' Child Collection(s). 
                For Each item As TRANSYTDataModel.TRANSYTData.ArmNetconBendsBend In _Bends
                    item.Dispose()
                Next
                _Bends.Dispose()
                _Bends = Nothing

                ' References to Parent(s). 
                m_parent = Nothing
            End If
        End If
        m_isDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Rather put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region


#Region "XML Serialisation"

    ''' <summary>
    ''' parentObject must be an ArmNetcon. The copy starts empty, and AddChild fills it with copies
    ''' of this list's bends.
    ''' </summary>
    Public Function Merge(ByVal parentObject As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim Parent As ArmNetcon = DirectCast(parentObject, ArmNetcon)
        Dim item As New ArmNetconBends(Parent, Me)
        item.AddChild(Me)
        Return item
    End Function

    ''' <summary>
    ''' The list is cleared first, so existing bends, defaults included, are replaced rather than
    ''' added to. Each source bend is merged with this collection as its parent, so the copies
    ''' belong here and not to the source.
    ''' </summary>
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim itemToCopy As ArmNetconBends = DirectCast(source, ArmNetconBends)

        ' Child Collection(s). 
        _Bends.Clear()
        For Each item As TRANSYTDataModel.TRANSYTData.ArmNetconBendsBend In itemToCopy._Bends
            _Bends.Add(DirectCast(item.Merge(Me), TRANSYTDataModel.TRANSYTData.ArmNetconBendsBend))
        Next
    End Sub

    ''' <summary>
    ''' Reads node into the list. The list is cleared, then each Bend child element, in document
    ''' order, becomes one new bend built without defaults and filled from that element. For
    ''' example, three Bend elements give three bends whatever was held before, and none gives an
    ''' empty list.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
        ' Child Collection(s). 
        _Bends.Clear()
        For Each ChildNode As XmlNode In node.SelectNodes("Bend")
            Dim itemToRead As New TRANSYTDataModel.TRANSYTData.ArmNetconBendsBend(Me, False)
            itemToRead.WriteXml(ChildNode)
            _Bends.Add(itemToRead)
        Next
    End Sub

    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        ' When the schema check fails, no Bends element is written, and so none of its bends are
        ' written either.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, m_schema) Then
            Return
        End If
		writer.WriteLine("<Bends>")

        ' Child Collection(s). 
        For Each item As TRANSYTDataModel.TRANSYTData.ArmNetconBendsBend In _Bends
            ' Bends are written in list order, and each bend still applies its own schema check.
            item.WriteText(writer)
        Next

		writer.WriteLine("</Bends>")
    End Sub

#End Region


#Region "Schema Property"

    Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
        Get
            Return m_schema
        End Get
    End Property

#End Region


#Region "Events"

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private Sub PassOnDataChangedEvent(ByVal UpdatedObject As IHierarchyNode, ByVal hint As IDataChangeArgs) Handles _Bends.DataChangedEvent
        RaiseEvent DataChangedEvent(UpdatedObject, hint)
    End Sub

#End Region

#Region "Class Members"

    Private m_parent As ArmNetcon       ' Reference to Parent object.
	Private ReadOnly m_schema As SchemaElement
    Private m_isDisposed As Boolean                         ' To detect redundant calls

    ' Child Collection member variables. 
    Private WithEvents _Bends As DataCollection(Of TRANSYTDataModel.TRANSYTData.ArmNetconBendsBend)

#End Region

#Region "Class Public Properties"

	Public ReadOnly Property Parent() As ArmNetcon
		Get
			Return m_parent
		End Get
	End Property

    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_parent
        End Get
    End Property

    ' Child Collection(s). 
    Private ReadOnly Property IBendList_Bend() As ISchemaEnumerable(Of IIndexedBend) Implements IBendList.Bend
        Get
            ' Both interface views return this same collection, typed as enumerables of
            ' IIndexedBend and of IBend; the bend class implements both interfaces.
            Return _Bends
        End Get
    End Property
    Private ReadOnly Property IBendCollection_Bend() As ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) Implements IBendCollection.Bend
        Get
            Return _Bends
        End Get
    End Property
    <CollectionItem(True, True)> _
    Public ReadOnly Property Bends() As ISortableList(Of TRANSYTDataModel.TRANSYTData.ArmNetconBendsBend)
        Get
            ' Public access to the same collection as a sortable list of the concrete bend type.
            Return _Bends
        End Get
    End Property

#End Region

End Class

End Namespace
