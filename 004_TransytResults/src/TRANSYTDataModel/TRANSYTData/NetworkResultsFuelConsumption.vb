' Holds the network-wide fuel consumption and fuel economy results as eight value nodes, four
' ExtraNode and four PlainNode, under a parent NetworkResults and the FuelConsumption child of the
' parent's schema. The constructors build the nodes and can also initialise them. Merge pairs the
' cloning constructor, which copies only schemas, with AddChild, which then copies the values.
' WriteXml loads node values from matching child elements of an XML node, and WriteText emits them
' as a FuelConsumption element when the schema is permitted. Change events from every node are
' re-raised through this object's DataChangedEvent, and Dispose releases the nodes and the parent
' link.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TransytResults
Namespace TRANSYTDataModel.TRANSYTData

Public Class NetworkResultsFuelConsumption
    Implements IDisposable
    Implements IModelObject
    Implements IResultsFuelConsumption

#Region "Private Data"
    ''' <summary>
    ''' Raised again for every change reported by any of the eight nodes; see OnDataChanged.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set by every constructor and cleared to Nothing by Dispose(True), so Parent returns Nothing
    ''' after disposal.
    ''' </summary>
    Private _Parent As NetworkResults
    ''' <summary>
    ''' Fixed at construction. It is looked up by name in the parent's schema, or taken from the
    ''' item being cloned. WriteText checks it before writing anything.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement     '--- Schema for the class
#End Region

#Region "Public Data Items"
    Public ReadOnly Property Parent As NetworkResults
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Exposes the same parent through the IHierarchyNode interface, so callers that hold only the
    ''' interface can still walk up the tree.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so OnDataChanged receives its changes. Setting it to Nothing in Dispose
    ''' detaches that handler. The other seven node fields follow the same pattern.
    ''' </summary>
    Private WithEvents _FuelConsumptionCruise As ExtraNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FuelConsumptionCruise As ExtraNode Implements IResultsFuelConsumption.FuelConsumptionCruise
        Get
            Return _FuelConsumptionCruise
        End Get
    End Property
    Private WithEvents _FuelConsumptionDelay As ExtraNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FuelConsumptionDelay As ExtraNode Implements IResultsFuelConsumption.FuelConsumptionDelay
        Get
            Return _FuelConsumptionDelay
        End Get
    End Property
    Private WithEvents _FuelConsumptionStops As ExtraNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FuelConsumptionStops As ExtraNode Implements IResultsFuelConsumption.FuelConsumptionStops
        Get
            Return _FuelConsumptionStops
        End Get
    End Property
    Private WithEvents _FuelConsumptionTotal As ExtraNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FuelConsumptionTotal As ExtraNode Implements IResultsFuelConsumption.FuelConsumptionTotal
        Get
            Return _FuelConsumptionTotal
        End Get
    End Property
    Private WithEvents _FuelEconomyCruise As PlainNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FuelEconomyCruise As PlainNode Implements IResultsFuelConsumption.FuelEconomyCruise
        Get
            Return _FuelEconomyCruise
        End Get
    End Property
    Private WithEvents _FuelEconomyDelay As PlainNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FuelEconomyDelay As PlainNode Implements IResultsFuelConsumption.FuelEconomyDelay
        Get
            Return _FuelEconomyDelay
        End Get
    End Property
    Private WithEvents _FuelEconomyStops As PlainNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FuelEconomyStops As PlainNode Implements IResultsFuelConsumption.FuelEconomyStops
        Get
            Return _FuelEconomyStops
        End Get
    End Property
    Private WithEvents _FuelEconomyTotal As PlainNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FuelEconomyTotal As PlainNode Implements IResultsFuelConsumption.FuelEconomyTotal
        Get
            Return _FuelEconomyTotal
        End Get
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Passes SetDefaults = True, so a result built this way has every node initialised.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkResults)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' When SetDefaults is False the nodes are only created, and their values are left to be filled
    ''' later, for example by WriteXml or AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkResults, ByVal SetDefaults As Boolean)

        _Parent = parentIn
        ' _Schema is assigned before any node is built, so it is already set when each node
        ' receives Me as its owner.
        _Schema = _Parent.Schema.Children.Item("FuelConsumption")

        ' Nodes here are created from their element names, while the cloning constructor passes
        ' the schema objects of the source's nodes instead.
        _FuelConsumptionCruise = New ExtraNode(Me, "FuelConsumptionCruise")
        _FuelConsumptionDelay = New ExtraNode(Me, "FuelConsumptionDelay")
        _FuelConsumptionStops = New ExtraNode(Me, "FuelConsumptionStops")
        _FuelConsumptionTotal = New ExtraNode(Me, "FuelConsumptionTotal")
        _FuelEconomyCruise = New PlainNode(Me, "FuelEconomyCruise")
        _FuelEconomyDelay = New PlainNode(Me, "FuelEconomyDelay")
        _FuelEconomyStops = New PlainNode(Me, "FuelEconomyStops")
        _FuelEconomyTotal = New PlainNode(Me, "FuelEconomyTotal")

        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionCruise)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionDelay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionTotal)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyCruise)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyDelay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyTotal)
        End If

    End Sub

    ''' <summary>
    ''' Copies structure only: this object's schema and each node's schema come from itemToClone,
    ''' but no values are copied and no defaults are set. Merge follows this with AddChild to bring
    ''' the values across.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkResults, ByVal itemToClone As NetworkResultsFuelConsumption)
        _Parent = parentIn
        _Schema = itemToClone.Schema

        _FuelConsumptionCruise = New ExtraNode(Me, itemToClone._FuelConsumptionCruise.Schema)
        _FuelConsumptionDelay = New ExtraNode(Me, itemToClone._FuelConsumptionDelay.Schema)
        _FuelConsumptionStops = New ExtraNode(Me, itemToClone._FuelConsumptionStops.Schema)
        _FuelConsumptionTotal = New ExtraNode(Me, itemToClone._FuelConsumptionTotal.Schema)
        _FuelEconomyCruise = New PlainNode(Me, itemToClone._FuelEconomyCruise.Schema)
        _FuelEconomyDelay = New PlainNode(Me, itemToClone._FuelEconomyDelay.Schema)
        _FuelEconomyStops = New PlainNode(Me, itemToClone._FuelEconomyStops.Schema)
        _FuelEconomyTotal = New PlainNode(Me, itemToClone._FuelEconomyTotal.Schema)
    End Sub
#End Region

#Region "IDisposable Support"
    Private bDisposed As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return bDisposed
        End Get
    End Property

    ''' <summary>
    ''' The bDisposed guard makes repeat calls do nothing, which matters because the node fields are
    ''' Nothing after the first call. bDisposed is set even when disposing is False, although
    ''' nothing is released in that case.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.bDisposed Then
            If disposing Then
                '--- Dispose of other objects that Me owns.

                _FuelConsumptionCruise.Dispose()
                _FuelConsumptionCruise = Nothing
                _FuelConsumptionDelay.Dispose()
                _FuelConsumptionDelay = Nothing
                _FuelConsumptionStops.Dispose()
                _FuelConsumptionStops = Nothing
                _FuelConsumptionTotal.Dispose()
                _FuelConsumptionTotal = Nothing
                _FuelEconomyCruise.Dispose()
                _FuelEconomyCruise = Nothing
                _FuelEconomyDelay.Dispose()
                _FuelEconomyDelay = Nothing
                _FuelEconomyStops.Dispose()
                _FuelEconomyStops = Nothing
                _FuelEconomyTotal.Dispose()
                _FuelEconomyTotal = Nothing
                '--- Release references to parents that we own.
                _Parent = Nothing

            End If

        End If
        Me.bDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        '--- Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Clone"
    ''' <summary>
    ''' Returns a new copy and leaves this object unchanged. The cloning constructor attaches the
    ''' copy to parentIn with this object's schemas, and AddChild(Me) then copies each node's value
    ''' from this object. CType throws InvalidCastException if parentIn is not a NetworkResults.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim item As New NetworkResultsFuelConsumption(CType(parentIn, NetworkResults), Me)
        item.AddChild(Me)
        Return item
    End Function
#End Region

#Region "Copy Values From Item of same Type"
    ''' <summary>
    ''' Adds no child. Instead it overwrites each of this object's eight nodes with the matching
    ''' node of item, field by field. item must be a NetworkResultsFuelConsumption, or the CType
    ''' cast throws InvalidCastException.
    ''' </summary>
    Public Sub AddChild(item As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim sourceItem As NetworkResultsFuelConsumption = CType(item, NetworkResultsFuelConsumption)

        _FuelConsumptionCruise.CopyFrom(sourceItem._FuelConsumptionCruise)
        _FuelConsumptionDelay.CopyFrom(sourceItem._FuelConsumptionDelay)
        _FuelConsumptionStops.CopyFrom(sourceItem._FuelConsumptionStops)
        _FuelConsumptionTotal.CopyFrom(sourceItem._FuelConsumptionTotal)
        _FuelEconomyCruise.CopyFrom(sourceItem._FuelEconomyCruise)
        _FuelEconomyDelay.CopyFrom(sourceItem._FuelEconomyDelay)
        _FuelEconomyStops.CopyFrom(sourceItem._FuelEconomyStops)
        _FuelEconomyTotal.CopyFrom(sourceItem._FuelEconomyTotal)
    End Sub
#End Region

#Region "XML Serialisation"
    ''' <summary>
    ''' Reads rather than writes. For each of the eight element names it looks for a direct child
    ''' element of myData and, if one is found, loads that node from it. A missing element leaves
    ''' the node's current value untouched, so a fragment containing only FuelEconomyTotal changes
    ''' just that node.
    ''' </summary>
    Public Sub WriteXml(ByVal myData As System.Xml.XmlNode) Implements IModelObject.WriteXml

        Dim myNode As System.Xml.XmlNode
        myNode = myData.SelectSingleNode("FuelConsumptionCruise")
        If (Not (myNode) Is Nothing) Then
            _FuelConsumptionCruise.LoadFromXml(myNode)
        End If
        myNode = myData.SelectSingleNode("FuelConsumptionDelay")
        If (Not (myNode) Is Nothing) Then
            _FuelConsumptionDelay.LoadFromXml(myNode)
        End If
        myNode = myData.SelectSingleNode("FuelConsumptionStops")
        If (Not (myNode) Is Nothing) Then
            _FuelConsumptionStops.LoadFromXml(myNode)
        End If
        myNode = myData.SelectSingleNode("FuelConsumptionTotal")
        If (Not (myNode) Is Nothing) Then
            _FuelConsumptionTotal.LoadFromXml(myNode)
        End If
        myNode = myData.SelectSingleNode("FuelEconomyCruise")
        If (Not (myNode) Is Nothing) Then
            _FuelEconomyCruise.LoadFromXml(myNode)
        End If
        myNode = myData.SelectSingleNode("FuelEconomyDelay")
        If (Not (myNode) Is Nothing) Then
            _FuelEconomyDelay.LoadFromXml(myNode)
        End If
        myNode = myData.SelectSingleNode("FuelEconomyStops")
        If (Not (myNode) Is Nothing) Then
            _FuelEconomyStops.LoadFromXml(myNode)
        End If
        myNode = myData.SelectSingleNode("FuelEconomyTotal")
        If (Not (myNode) Is Nothing) Then
            _FuelEconomyTotal.LoadFromXml(myNode)
        End If

    End Sub

    Public Sub WriteText(ByVal myWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
        ' If the schema is not permitted for this object, nothing is written at all, not even an
        ' empty FuelConsumption element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then

            Dim myText As String
            ' Only the wrapper tags end with a newline. The eight child elements are written with
            ' Write, so they all land on a single line between the wrapper tags.
            myWriter.WriteLine("<FuelConsumption>")

            ' An empty value becomes a self-closing tag; any other value is wrapped in start and
            ' end tags. For example, a value of 12.5 writes
            ' <FuelConsumptionCruise>12.5</FuelConsumptionCruise>, and an empty value writes
            ' <FuelConsumptionCruise/>. The seven blocks below repeat this pattern in a fixed
            ' order.
            myText = _FuelConsumptionCruise.ToXmlValue()
            If myText = "" Then
                myWriter.Write("<FuelConsumptionCruise/>")
            Else
                myWriter.Write("<FuelConsumptionCruise>" & myText & "</FuelConsumptionCruise>")
            End If

            myText = _FuelConsumptionDelay.ToXmlValue()
            If myText = "" Then
                myWriter.Write("<FuelConsumptionDelay/>")
            Else
                myWriter.Write("<FuelConsumptionDelay>" & myText & "</FuelConsumptionDelay>")
            End If

            myText = _FuelConsumptionStops.ToXmlValue()
            If myText = "" Then
                myWriter.Write("<FuelConsumptionStops/>")
            Else
                myWriter.Write("<FuelConsumptionStops>" & myText & "</FuelConsumptionStops>")
            End If

            myText = _FuelConsumptionTotal.ToXmlValue()
            If myText = "" Then
                myWriter.Write("<FuelConsumptionTotal/>")
            Else
                myWriter.Write("<FuelConsumptionTotal>" & myText & "</FuelConsumptionTotal>")
            End If

            myText = _FuelEconomyCruise.ToXmlValue()
            If myText = "" Then
                myWriter.Write("<FuelEconomyCruise/>")
            Else
                myWriter.Write("<FuelEconomyCruise>" & myText & "</FuelEconomyCruise>")
            End If

            myText = _FuelEconomyDelay.ToXmlValue()
            If myText = "" Then
                myWriter.Write("<FuelEconomyDelay/>")
            Else
                myWriter.Write("<FuelEconomyDelay>" & myText & "</FuelEconomyDelay>")
            End If

            myText = _FuelEconomyStops.ToXmlValue()
            If myText = "" Then
                myWriter.Write("<FuelEconomyStops/>")
            Else
                myWriter.Write("<FuelEconomyStops>" & myText & "</FuelEconomyStops>")
            End If

            myText = _FuelEconomyTotal.ToXmlValue()
            If myText = "" Then
                myWriter.Write("<FuelEconomyTotal/>")
            Else
                myWriter.Write("<FuelEconomyTotal>" & myText & "</FuelEconomyTotal>")
            End If

            myWriter.WriteLine("</FuelConsumption>")
        End If

    End Sub
#End Region

#Region "Handle data changed on lower levels"
    ''' <summary>
    ''' Passes the original sender through unchanged, so listeners on this object can see which node
    ''' changed, not just that this object changed.
    ''' </summary>
    Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _FuelConsumptionCruise.DataChangedEvent, _FuelConsumptionDelay.DataChangedEvent, _FuelConsumptionStops.DataChangedEvent, _FuelConsumptionTotal.DataChangedEvent, _FuelEconomyCruise.DataChangedEvent, _FuelEconomyDelay.DataChangedEvent, _FuelEconomyStops.DataChangedEvent, _FuelEconomyTotal.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
#End Region

End Class
End Namespace
