' Holds one bend of a link's netcon bend list as two child values, an integer index and a position
' vector, under the "Bend" schema element of its parent list. A bend is either built with schema
' defaults, or built empty from another bend's schemas so that Merge can copy the values across
' through AddChild. WriteXml loads the index attribute and the Position element from an XML node,
' and WriteText emits them again as a Bend element. Change events from either value are raised
' again on the bend, so listeners on the bend see edits to both.
Imports System.IO
Imports System.Xml
Imports Core
Imports BendContracts
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TransytResults
Imports Framework.DataModel
Imports Framework.DataModel.Types

Namespace TRANSYTDataModel.TRANSYTData
Public Class LinkNetconBendsBend
    Implements IDisposable, IModelObject, IHasIndex, IMembershipItem, IIndexedBend, IBend

    ''' <summary>
    ''' Raised again, with the original sender and arguments, for each change that _AttIndex or
    ''' _Position reports through OnChildDataChanged.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private _parent As LinkNetconBends
    Private ReadOnly _schema As SchemaElement
    ''' <summary>
    ''' Starts False in both constructors and changes only through the IsInCollection setter, called
    ''' by whatever code manages membership.
    ''' </summary>
    Private _isInCollection As Boolean
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on OnChildDataChanged subscribes to it; assigning
    ''' a new object to the field moves the subscription to that object.
    ''' </summary>
    Private WithEvents _AttIndex As ResultIntField
    Private WithEvents _Position As MetaVector
    Private _disposed As Boolean

    Public ReadOnly Property Parent As LinkNetconBends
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

    Public Property IsInCollection As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return _isInCollection
        End Get
        Set(value As Boolean)
            _isInCollection = value
        End Set
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Index As ResultIntField Implements IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Position As MetaVector Implements IIndexedBend.Position, IBend.Position
        Get
            Return _Position
        End Get
    End Property

    Public Sub New(parentIn As LinkNetconBends)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' The parent's schema must have a "Bend" child, because _schema is taken from it before the
    ''' values are built. With SetDefaults False both values are created but not initialised;
    ''' LinkNetconBends.WriteXml builds bends this way before loading them from XML.
    ''' </summary>
    Public Sub New(parentIn As LinkNetconBends, SetDefaults As Boolean)
        _isInCollection = False
        _parent = parentIn
        _schema = _parent.Schema.Children("Bend")
        _AttIndex = New ResultIntField(Me, "Index")
        _Position = New MetaVector(Me, "Position")
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
        End If
    End Sub

    ''' <summary>
    ''' Builds an empty twin that shares itemToClone's schemas but copies none of its values, and is
    ''' attached to parentIn rather than to the source's parent. Merge calls AddChild straight after
    ''' to fill in the values.
    ''' </summary>
    Public Sub New(parentIn As LinkNetconBends, itemToClone As LinkNetconBendsBend)
        _isInCollection = False
        _parent = parentIn
        _schema = itemToClone.Schema
        _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
        _Position = New MetaVector(Me, itemToClone._Position.Schema)
    End Sub

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _disposed
        End Get
    End Property

    ''' <summary>
    ''' A second call leaves the children alone because _disposed is checked first; with disposing
    ''' False only the flag is set.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _AttIndex.Dispose()
                _AttIndex = Nothing
                _Position.Dispose()
                _Position = Nothing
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
    ''' Clone then copy: parentObject must be a LinkNetconBends or DirectCast throws. The new bend
    ''' belongs to that list and gets this bend's index and position through AddChild, while this
    ''' bend is left unchanged.
    ''' </summary>
    Public Function Merge(parentObject As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newParent As LinkNetconBends = DirectCast(parentObject, LinkNetconBends)
        Dim copy As New LinkNetconBendsBend(newParent, Me)
        copy.AddChild(Me)
        Return copy
    End Function

    ''' <summary>
    ''' Copies the values into this bend's own fields instead of adopting the node's objects, so
    ''' both bends keep separate fields. The node must be a LinkNetconBendsBend.
    ''' </summary>
    Public Sub AddChild(node As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim source As LinkNetconBendsBend = DirectCast(node, LinkNetconBendsBend)
        _AttIndex.CopyFrom(source._AttIndex)
        _Position.CopyFrom(source._Position)
    End Sub

    ''' <summary>
    ''' Reads rather than writes: the Index attribute and the Position child of node are loaded into
    ''' the fields. When one is missing, that field keeps its current value, so a bend built without
    ''' defaults keeps an uninitialised value there.
    ''' </summary>
    Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
        Dim indexNode As XmlNode = node.SelectSingleNode("@Index")
        If indexNode IsNot Nothing Then
            _AttIndex.LoadFromXml(indexNode)
        End If
        Dim positionNode As XmlNode = node.SelectSingleNode("Position")
        If positionNode IsNot Nothing Then
            _Position.LoadFromXml(positionNode)
        End If
    End Sub

    Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
        ' When the checker rejects this schema nothing is written, so the enclosing Bends element
        ' can come out empty.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
            writer.Write("<Bend")
            writer.Write(" Index=""")
            writer.Write(_AttIndex.ToXmlValue())
            writer.Write("""")
            writer.WriteLine(">")
            Dim value As String = _Position.SaveToXml()
            ' An empty saved vector is written as a self-closing Position element rather than as
            ' an empty pair of tags.
            If value = "" Then
                writer.Write("<Position/>")
            Else
                writer.Write("<Position>" & value & "</Position>")
            End If
            writer.WriteLine("</Bend>")
        End If
    End Sub

    Private Sub OnChildDataChanged(sender As IHierarchyNode, args As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

End Class
End Namespace
