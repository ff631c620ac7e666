' Holds the movement settings of one exit link lane's connector: a bend list and five boolean
' flags. Each of them is bound to a child of this node's "Netcon" schema element. The regular
' constructor builds children from that schema and can apply defaults. The cloning constructor
' only reuses the source's schemas, so Merge pairs it with AddChild to copy the values. WriteXml
' loads values from an XML node. WriteText emits a <Netcon> element unless PermittedTrafficChecker
' rejects the schema. After Dispose the child fields are Nothing, so the object must not be used
' again.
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
''' Connector node under a ExitLinkLane, bound to the parent's "Netcon" schema child. It holds the bend
''' list and five flag items, and re-raises their change events as its own.
''' </summary>
Public Class ExitLinkLaneNetcon
    Implements System.IDisposable
    Implements IModelObject
    Implements IMovementSettings

    ''' <summary>
    ''' Raised with the original child as sender, so a listener learns which item changed rather
    ''' than seeing this connector.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private m_Parent As ExitLinkLane
    Public ReadOnly Property Parent() As ExitLinkLane
        Get
            Return m_Parent
        End Get
    End Property

    ''' <summary>
    ''' Explicit interface member that exposes the typed parent as IModelObject for code that walks
    ''' the hierarchy generically.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property

    ''' <summary>
    ''' Must be assigned before _Bends is built, because the ExitLinkLaneNetconBends constructor
    ''' reads Children("Bends") from this connector's Schema.
    ''' </summary>
    Private ReadOnly m_Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

    ''' <summary>
    ''' WithEvents lets ChildDataChanged receive the list's changes. The same object is returned by
    ''' both IMovementSettings.Bends and the typed Bends property.
    ''' </summary>
    Private WithEvents _Bends As ExitLinkLaneNetconBends
    Private ReadOnly Property IMovementSettings_Bends() As IBendCollection Implements IMovementSettings.Bends
        Get
            Return _Bends
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property Bends() As ExitLinkLaneNetconBends
        Get
            Return _Bends
        End Get
    End Property

    Private WithEvents _LeftUserMovement As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property LeftUserMovement() As BoolDataItem Implements IMovementSettings.LeftUserMovement
        Get
            Return _LeftUserMovement
        End Get
    End Property

    Private WithEvents _AheadUserMovement As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property AheadUserMovement() As BoolDataItem Implements IMovementSettings.AheadUserMovement
        Get
            Return _AheadUserMovement
        End Get
    End Property

    Private WithEvents _RightUserMovement As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property RightUserMovement() As BoolDataItem Implements IMovementSettings.RightUserMovement
        Get
            Return _RightUserMovement
        End Get
    End Property

    Private WithEvents _AutoSetUserMovements As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property AutoSetUserMovements() As BoolDataItem Implements IMovementSettings.AutoSetUserMovements
        Get
            Return _AutoSetUserMovements
        End Get
    End Property

    Private WithEvents _ShowPedDoubleHead As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property ShowPedDoubleHead() As BoolDataItem Implements IMovementSettings.ShowPedDoubleHead
        Get
            Return _ShowPedDoubleHead
        End Get
    End Property

    ''' <summary>
    ''' Uses SetDefaults True, so a new connector starts with two default bends and initialized
    ''' flags.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkLane)
        Me.New(parentIn, True)
    End Sub
    Public Sub New(ByVal parentIn As ExitLinkLane, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        ' Set before any child is created, since the bend list's constructor derives its own
        ' schema from this one.
        m_Schema = m_Parent.Schema.Children("Netcon")

        ' SetDefaults is passed on: True gives the list two default bends, False leaves it empty
        ' for a later load or copy.
        _Bends = New ExitLinkLaneNetconBends(Me, SetDefaults)

        _LeftUserMovement = New BoolDataItem(Me, "LeftUserMovement")

        _AheadUserMovement = New BoolDataItem(Me, "AheadUserMovement")

        _RightUserMovement = New BoolDataItem(Me, "RightUserMovement")

        _AutoSetUserMovements = New BoolDataItem(Me, "AutoSetUserMovements")

        _ShowPedDoubleHead = New BoolDataItem(Me, "ShowPedDoubleHead")

        'initialize property defaults
        If SetDefaults Then
            ' Runs only when SetDefaults is True. Otherwise the flags keep their freshly
            ' constructed state until WriteXml or AddChild fills them.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_LeftUserMovement)

            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AheadUserMovement)

            DataModelUtilities.UtilDataModel.InitializeFieldValue(_RightUserMovement)

            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoSetUserMovements)

            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ShowPedDoubleHead)

        End If
    End Sub
    ''' <summary>
    ''' Copies only schemas, not values, and the bend list comes from the Bends cloning constructor
    ''' as an empty collection. Callers such as Merge must follow with AddChild to bring the data
    ''' over.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkLane, ByVal itemToClone As ExitLinkLaneNetcon)
        m_Parent = parentIn
        m_Schema = itemToClone.Schema

        _Bends = New ExitLinkLaneNetconBends(Me, itemToClone._Bends)
        _LeftUserMovement = New BoolDataItem(Me, itemToClone._LeftUserMovement.Schema)
        _AheadUserMovement = New BoolDataItem(Me, itemToClone._AheadUserMovement.Schema)
        _RightUserMovement = New BoolDataItem(Me, itemToClone._RightUserMovement.Schema)
        _AutoSetUserMovements = New BoolDataItem(Me, itemToClone._AutoSetUserMovements.Schema)
        _ShowPedDoubleHead = New BoolDataItem(Me, itemToClone._ShowPedDoubleHead.Schema)
    End Sub
    Private m_IsDisposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property
    ''' <summary>
    ''' The m_IsDisposed guard makes a second call do nothing. The flag is set even when disposing
    ''' is False, and in that case the children are left untouched.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_IsDisposed Then
            If disposing Then
                _Bends.Dispose()
                _Bends = Nothing

                _LeftUserMovement.Dispose()
                _LeftUserMovement = Nothing

                _AheadUserMovement.Dispose()
                _AheadUserMovement = Nothing

                _RightUserMovement.Dispose()
                _RightUserMovement = Nothing

                _AutoSetUserMovements.Dispose()
                _AutoSetUserMovements = Nothing

                _ShowPedDoubleHead.Dispose()
                _ShowPedDoubleHead = Nothing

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
    ''' Builds a copy under parentIn without touching this instance. parentIn must be a ExitLinkLane, or
    ''' DirectCast throws InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim parent2 As ExitLinkLane = DirectCast(parentIn, ExitLinkLane)
        Dim temp As ExitLinkLaneNetcon = New ExitLinkLaneNetcon(parent2, Me)
        ' Fills the schema-only clone with this instance's bends and flag values. Without this
        ' call the copy would keep only its constructed starting state.
        temp.AddChild(Me)
        Return temp
    End Function

    ''' <summary>
    ''' Takes all values from source, which must be a ExitLinkLaneNetcon. The bend list is replaced with
    ''' copies of source's bends rather than appended to.
    ''' </summary>
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim val As ExitLinkLaneNetcon = DirectCast(source, ExitLinkLaneNetcon)
        ' Each copied bend gets this connector's own list as its parent, not source's list.
        _Bends.AddChild(val._Bends)
        _LeftUserMovement.CopyFrom(val._LeftUserMovement)
        _AheadUserMovement.CopyFrom(val._AheadUserMovement)
        _RightUserMovement.CopyFrom(val._RightUserMovement)
        _AutoSetUserMovements.CopyFrom(val._AutoSetUserMovements)
        _ShowPedDoubleHead.CopyFrom(val._ShowPedDoubleHead)
    End Sub

    ''' <summary>
    ''' Despite its name, this reads. Each matching child element under parentNode is loaded into
    ''' its item, and a missing element leaves that item unchanged. For example, a node with only
    ''' &lt;AheadUserMovement&gt; changes just that one flag.
    ''' </summary>
    Public Sub WriteXml(ByVal parentNode As XmlNode) Implements IModelObject.WriteXml
        ' The <Bends> element is handed to the list, which clears itself and rebuilds from its
        ' <Bend> children.
        Dim node As XmlNode = parentNode.SelectSingleNode("Bends")
        If node IsNot Nothing Then
            _Bends.WriteXml(node)
        End If

        node = parentNode.SelectSingleNode("LeftUserMovement")
        If node IsNot Nothing Then
            _LeftUserMovement.ReadXml(node)
        End If

        node = parentNode.SelectSingleNode("AheadUserMovement")
        If node IsNot Nothing Then
            _AheadUserMovement.ReadXml(node)
        End If

        node = parentNode.SelectSingleNode("RightUserMovement")
        If node IsNot Nothing Then
            _RightUserMovement.ReadXml(node)
        End If

        node = parentNode.SelectSingleNode("AutoSetUserMovements")
        If node IsNot Nothing Then
            _AutoSetUserMovements.ReadXml(node)
        End If

        node = parentNode.SelectSingleNode("ShowPedDoubleHead")
        If node IsNot Nothing Then
            _ShowPedDoubleHead.ReadXml(node)
        End If

    End Sub

    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        ' When the schema is not permitted, nothing is written, not even an empty <Netcon>
        ' element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) = False Then
            Return
        End If
        writer.WriteLine("<Netcon>")
        _Bends.WriteText(writer)
        ' An empty string from the item becomes a self-closing tag such as <LeftUserMovement/>.
        ' The flags are written with Write, so all five follow </Bends> on one line that is ended
        ' by the closing </Netcon>.
        Dim str As String = _LeftUserMovement.WriteXml()
        If str = "" Then
            writer.Write("<LeftUserMovement/>")
        Else
            writer.Write("<LeftUserMovement>" + str + "</LeftUserMovement>")
        End If
        str = _AheadUserMovement.WriteXml()
        If str = "" Then
            writer.Write("<AheadUserMovement/>")
        Else
            writer.Write("<AheadUserMovement>" + str + "</AheadUserMovement>")
        End If
        str = _RightUserMovement.WriteXml()
        If str = "" Then
            writer.Write("<RightUserMovement/>")
        Else
            writer.Write("<RightUserMovement>" + str + "</RightUserMovement>")
        End If
        str = _AutoSetUserMovements.WriteXml()
        If str = "" Then
            writer.Write("<AutoSetUserMovements/>")
        Else
            writer.Write("<AutoSetUserMovements>" + str + "</AutoSetUserMovements>")
        End If
        str = _ShowPedDoubleHead.WriteXml()
        If str = "" Then
            writer.Write("<ShowPedDoubleHead/>")
        Else
            writer.Write("<ShowPedDoubleHead>" + str + "</ShowPedDoubleHead>")
        End If
        writer.WriteLine("</Netcon>")
    End Sub

    ''' <summary>
    ''' One handler covers the bend list and all five flags, and it passes the sender through
    ''' unchanged.
    ''' </summary>
    Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Bends.DataChangedEvent, _LeftUserMovement.DataChangedEvent, _AheadUserMovement.DataChangedEvent, _RightUserMovement.DataChangedEvent, _AutoSetUserMovements.DataChangedEvent, _ShowPedDoubleHead.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
