' Represents one bend point in a connector's bend list, made of an integer index and a position
' vector. The index travels as the XML attribute Index, while the position is a child element. A
' bend takes its schema from its list's "Bend" child. It is copied through Merge, which uses the
' schema-only cloning constructor followed by AddChild. WriteXml loads it from a <Bend> node, and
' WriteText emits it as a <Bend> element when its schema is permitted. Index and position changes
' are forwarded through DataChangedEvent.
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
Public Class ExitLinkLaneNetconBend
    Implements System.IDisposable
    Implements IModelObject
    Implements Framework.DataModel.IHasIndex
    Implements IMembershipItem
    Implements IIndexedBend
    Implements IBend

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private m_Parent As ExitLinkLaneNetconBends
    Public ReadOnly Property Parent() As ExitLinkLaneNetconBends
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
    ''' Only stored and returned here. This class itself never reads or changes it.
    ''' </summary>
    Private m_IsInCollection As Boolean = False
    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return m_IsInCollection
        End Get
        Set(ByVal value As Boolean)
            m_IsInCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Read from the Index attribute and written back as one, unlike Position, which is a child
    ''' element.
    ''' </summary>
    Private WithEvents _AttIndex As ResultIntField
    <CollectionItem(True, False)> _
    Public ReadOnly Property Index() As ResultIntField Implements Framework.DataModel.IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property

    ''' <summary>
    ''' The same vector instance is returned through IIndexedBend.Position and IBend.Position.
    ''' </summary>
    Private WithEvents _Position As Framework.DataModel.Types.MetaVector
    <CollectionItem(True, False)> _
    Public ReadOnly Property Position() As Framework.DataModel.Types.MetaVector Implements IIndexedBend.Position, IBend.Position
        Get
            Return _Position
        End Get
    End Property

    Public Sub New(ByVal parentIn As ExitLinkLaneNetconBends)
        Me.New(parentIn, True)
    End Sub
    Public Sub New(ByVal parentIn As ExitLinkLaneNetconBends, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        ' ExitLinkLaneNetconBends calls this with SetDefaults False when loading XML, so index and
        ' position then come only from the file.
        m_Schema = m_Parent.Schema.Children("Bend")

        _AttIndex = New ResultIntField(Me, "Index")

        _Position = New Framework.DataModel.Types.MetaVector(Me, "Position")

        'initialize property defaults
        If SetDefaults Then

            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)

            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)

        End If
    End Sub
    ''' <summary>
    ''' Copies only the schemas of index and position. Merge follows it with AddChild to copy the
    ''' values.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkLaneNetconBends, ByVal itemToClone As ExitLinkLaneNetconBend)
        m_Parent = parentIn
        m_Schema = itemToClone.Schema

        _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
        _Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)
    End Sub
    Private m_IsDisposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property
    ''' <summary>
    ''' Guarded so repeated calls are harmless. The children are disposed only when disposing is
    ''' True.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_IsDisposed Then
            If disposing Then
                _AttIndex.Dispose()
                _AttIndex = Nothing

                _Position.Dispose()
                _Position = Nothing

                m_Parent = Nothing
            End If
        End If
        Me.m_IsDisposed = True
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' parentIn must be a ExitLinkLaneNetconBends. The result is a separate copy, and this bend is left
    ''' unchanged.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim parent2 As ExitLinkLaneNetconBends = DirectCast(parentIn, ExitLinkLaneNetconBends)
        Dim temp As ExitLinkLaneNetconBend = New ExitLinkLaneNetconBend(parent2, Me)
        temp.AddChild(Me)
        Return temp
    End Function

    ''' <summary>
    ''' source must be an ExitLinkLaneNetconBend, or DirectCast throws InvalidCastException. Both
    ''' values are copied into this bend's existing fields.
    ''' </summary>
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim val As ExitLinkLaneNetconBend = DirectCast(source, ExitLinkLaneNetconBend)
        _AttIndex.CopyFrom(val._AttIndex)
        _Position.CopyFrom(val._Position)
    End Sub

    Public Sub WriteXml(ByVal parentNode As XmlNode) Implements IModelObject.WriteXml
        Dim indexAtt As XmlNode = parentNode.SelectSingleNode("@Index")
        If indexAtt IsNot Nothing Then
            _AttIndex.LoadFromXml(indexAtt)
        End If

        Dim node As XmlNode = parentNode.SelectSingleNode("Position")
        If node IsNot Nothing Then
            _Position.LoadFromXml(node)
        End If

    End Sub

    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) = False Then
            Return
        End If
        writer.Write("<Bend")
        ' The index is written inside the opening tag, matching the @Index lookup in WriteXml.
        writer.Write(" Index=""" + _AttIndex.ToXmlValue() + """")
        writer.WriteLine(">")

        ' An empty SaveToXml result is written as <Position/>.
        Dim str As String = _Position.SaveToXml()
        If str = "" Then
            writer.Write("<Position/>")
        Else
            writer.Write("<Position>" + str + "</Position>")
        End If

        writer.WriteLine("</Bend>")
    End Sub

    ''' <summary>
    ''' Forwards index and position changes with the changed field as sender.
    ''' </summary>
    Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
