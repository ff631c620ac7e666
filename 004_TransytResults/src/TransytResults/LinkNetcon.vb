' Groups a link's netcon settings, a bend list and five Boolean movement flags, all created under
' the parent link's "Netcon" schema element. It uses the same pattern as its bend list: a defaults
' constructor, an empty clone constructor that Merge fills through AddChild, WriteXml to load from
' an XML node, WriteText to emit a Netcon element, and Dispose to release each child. Change
' events from the bend list and from each flag are passed on through one DataChangedEvent.
' AheadUserMovementShouldShow works out whether the ahead movement applies from the parent link's
' downstreams and the left and right flags.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class LinkNetcon
    Implements IDisposable, IModelObject, IMovementSettings

    ''' <summary>
    ''' Raised for a change in any of the six children, which OnChildDataChanged passes on
    ''' unaltered.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private _parent As Link
    Private ReadOnly _schema As SchemaElement
    Private WithEvents _Bends As LinkNetconBends
    Private WithEvents _LeftUserMovement As BoolDataItem
    Private WithEvents _AheadUserMovement As BoolDataItem
    Private WithEvents _RightUserMovement As BoolDataItem
    Private WithEvents _AutoSetUserMovements As BoolDataItem
    Private WithEvents _ShowPedDoubleHead As BoolDataItem
    Private _disposed As Boolean

    Public ReadOnly Property Parent As Link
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
    ''' Gives IMovementSettings the same LinkNetconBends object that the public Bends property
    ''' returns.
    ''' </summary>
    Private ReadOnly Property IMovementSettings_Bends As IBendCollection Implements IMovementSettings.Bends
        Get
            Return _Bends
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Bends As LinkNetconBends
        Get
            Return _Bends
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property LeftUserMovement As BoolDataItem Implements IMovementSettings.LeftUserMovement
        Get
            Return _LeftUserMovement
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property AheadUserMovement As BoolDataItem Implements IMovementSettings.AheadUserMovement
        Get
            Return _AheadUserMovement
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property RightUserMovement As BoolDataItem Implements IMovementSettings.RightUserMovement
        Get
            Return _RightUserMovement
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property AutoSetUserMovements As BoolDataItem Implements IMovementSettings.AutoSetUserMovements
        Get
            Return _AutoSetUserMovements
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property ShowPedDoubleHead As BoolDataItem Implements IMovementSettings.ShowPedDoubleHead
        Get
            Return _ShowPedDoubleHead
        End Get
    End Property

    Public Sub New(parentIn As Link)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' The parent's schema must have a "Netcon" child. SetDefaults is also handed to
    ''' LinkNetconBends, so with True the list starts with its two default bends and every flag gets
    ''' its schema default; with False the list is empty and the flags are left uninitialised.
    ''' </summary>
    Public Sub New(parentIn As Link, SetDefaults As Boolean)
        _parent = parentIn
        _schema = _parent.Schema.Children("Netcon")
        _Bends = New LinkNetconBends(Me, SetDefaults)
        _LeftUserMovement = New BoolDataItem(Me, "LeftUserMovement")
        _AheadUserMovement = New BoolDataItem(Me, "AheadUserMovement")
        _RightUserMovement = New BoolDataItem(Me, "RightUserMovement")
        _AutoSetUserMovements = New BoolDataItem(Me, "AutoSetUserMovements")
        _ShowPedDoubleHead = New BoolDataItem(Me, "ShowPedDoubleHead")
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_LeftUserMovement)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AheadUserMovement)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_RightUserMovement)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoSetUserMovements)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ShowPedDoubleHead)
        End If
    End Sub

    ''' <summary>
    ''' The bend list comes from the clone constructor of LinkNetconBends, which leaves it empty,
    ''' and each flag shares its schema with itemToClone but not its value. Merge relies on AddChild
    ''' afterwards to fill both in.
    ''' </summary>
    Public Sub New(parentIn As Link, itemToClone As LinkNetcon)
        _parent = parentIn
        _schema = itemToClone.Schema
        _Bends = New LinkNetconBends(Me, itemToClone._Bends)
        _LeftUserMovement = New BoolDataItem(Me, itemToClone._LeftUserMovement.Schema)
        _AheadUserMovement = New BoolDataItem(Me, itemToClone._AheadUserMovement.Schema)
        _RightUserMovement = New BoolDataItem(Me, itemToClone._RightUserMovement.Schema)
        _AutoSetUserMovements = New BoolDataItem(Me, itemToClone._AutoSetUserMovements.Schema)
        _ShowPedDoubleHead = New BoolDataItem(Me, itemToClone._ShowPedDoubleHead.Schema)
    End Sub

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _disposed
        End Get
    End Property

    ''' <summary>
    ''' Each child is disposed before its field is cleared, and disposing _Bends in turn disposes
    ''' every bend it holds. Further calls do nothing more once _disposed is True.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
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
                _parent = Nothing
            End If
        End If
        _disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' parentObject must be a Link or DirectCast throws. The result sits under that link, holds new
    ''' bend objects merged one by one from this object's bends, and has this object's flag values
    ''' copied in.
    ''' </summary>
    Public Function Merge(parentObject As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newParent As Link = DirectCast(parentObject, Link)
        Dim copy As New LinkNetcon(newParent, Me)
        copy.AddChild(Me)
        Return copy
    End Function

    ''' <summary>
    ''' The bend list is rebuilt from source's bends, so any bends already here are dropped. The
    ''' flags get value copies, so source keeps its own objects.
    ''' </summary>
    Public Sub AddChild(node As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim source As LinkNetcon = DirectCast(node, LinkNetcon)
        _Bends.AddChild(source._Bends)
        _LeftUserMovement.CopyFrom(source._LeftUserMovement)
        _AheadUserMovement.CopyFrom(source._AheadUserMovement)
        _RightUserMovement.CopyFrom(source._RightUserMovement)
        _AutoSetUserMovements.CopyFrom(source._AutoSetUserMovements)
        _ShowPedDoubleHead.CopyFrom(source._ShowPedDoubleHead)
    End Sub

    ''' <summary>
    ''' Reads rather than writes: each child element of node that is present is loaded into the
    ''' matching member, and a missing element leaves its member untouched. A Bends element that is
    ''' present replaces the whole bend list, even when it has no Bend children, which leaves the
    ''' list empty.
    ''' </summary>
    Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
        Dim bendsNode As XmlNode = node.SelectSingleNode("Bends")
        If bendsNode IsNot Nothing Then
            _Bends.WriteXml(bendsNode)
        End If
        Dim leftNode As XmlNode = node.SelectSingleNode("LeftUserMovement")
        If leftNode IsNot Nothing Then
            _LeftUserMovement.ReadXml(leftNode)
        End If
        Dim aheadNode As XmlNode = node.SelectSingleNode("AheadUserMovement")
        If aheadNode IsNot Nothing Then
            _AheadUserMovement.ReadXml(aheadNode)
        End If
        Dim rightNode As XmlNode = node.SelectSingleNode("RightUserMovement")
        If rightNode IsNot Nothing Then
            _RightUserMovement.ReadXml(rightNode)
        End If
        Dim autoSetNode As XmlNode = node.SelectSingleNode("AutoSetUserMovements")
        If autoSetNode IsNot Nothing Then
            _AutoSetUserMovements.ReadXml(autoSetNode)
        End If
        Dim pedNode As XmlNode = node.SelectSingleNode("ShowPedDoubleHead")
        If pedNode IsNot Nothing Then
            _ShowPedDoubleHead.ReadXml(pedNode)
        End If
    End Sub

    Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
        ' When this schema is not permitted nothing is written, the bends included, whatever
        ' LinkNetconBends would decide for its own schema.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
            writer.WriteLine("<Netcon>")
            ' The bends are emitted before the flags, so inside Netcon the Bends element always
            ' comes first, followed by the five flag elements in a fixed order.
            _Bends.WriteText(writer)
            Dim value As String = _LeftUserMovement.WriteXml()
            ' A flag that writes an empty string becomes a self-closing element; the same rule is
            ' used for each of the four flags below.
            If value = "" Then
                writer.Write("<LeftUserMovement/>")
            Else
                writer.Write("<LeftUserMovement>" & value & "</LeftUserMovement>")
            End If
            value = _AheadUserMovement.WriteXml()
            If value = "" Then
                writer.Write("<AheadUserMovement/>")
            Else
                writer.Write("<AheadUserMovement>" & value & "</AheadUserMovement>")
            End If
            value = _RightUserMovement.WriteXml()
            If value = "" Then
                writer.Write("<RightUserMovement/>")
            Else
                writer.Write("<RightUserMovement>" & value & "</RightUserMovement>")
            End If
            value = _AutoSetUserMovements.WriteXml()
            If value = "" Then
                writer.Write("<AutoSetUserMovements/>")
            Else
                writer.Write("<AutoSetUserMovements>" & value & "</AutoSetUserMovements>")
            End If
            value = _ShowPedDoubleHead.WriteXml()
            If value = "" Then
                writer.Write("<ShowPedDoubleHead/>")
            Else
                writer.Write("<ShowPedDoubleHead>" & value & "</ShowPedDoubleHead>")
            End If
            writer.WriteLine("</Netcon>")
        End If
    End Sub

    ''' <summary>
    ''' A single handler serves all six children. The sender passed on is the child that changed,
    ''' not this LinkNetcon.
    ''' </summary>
    Private Sub OnChildDataChanged(sender As IHierarchyNode, args As IDataChangeArgs) Handles _Bends.DataChangedEvent, _LeftUserMovement.DataChangedEvent, _AheadUserMovement.DataChangedEvent, _RightUserMovement.DataChangedEvent, _AutoSetUserMovements.DataChangedEvent, _ShowPedDoubleHead.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

    ''' <summary>
    ''' Returns True when the parent link has no downstreams and neither left nor right is set,
    ''' whatever the stored ahead flag says; otherwise it returns the stored ahead flag. For
    ''' example, no downstreams with Left, Right and Ahead all False gives True, while one
    ''' downstream with the same flags gives False. Parent must still be set, so it cannot be read
    ''' after Dispose.
    ''' </summary>
    Public ReadOnly Property AheadUserMovementShouldShow As Boolean
        Get
            Dim result As Boolean
            If Parent.Downstreams.Count() = 0 And Not LeftUserMovement.Value And Not RightUserMovement.Value Then
                result = True
            Else
                result = AheadUserMovement.Value
            End If
            Return result
        End Get
    End Property

End Class
End Namespace
