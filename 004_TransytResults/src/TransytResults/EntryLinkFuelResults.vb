' Holds the fuel results of one entry link: four consumption values kept in ExtraNode objects and
' four economy values kept in PlainNode objects, all owned by this object under the
' "FuelConsumption" schema child of the parent EntryLinkResults. The constructors create the eight
' nodes, either by name with optional defaults or by reusing the schemas of an existing item.
' Values enter through WriteXml, which reads matching child elements of a given XML node, or
' through AddChild, which copies values from another instance; Merge chains the clone constructor
' and AddChild to produce a copy under a new parent. WriteText emits the values as a
' "FuelConsumption" element, and change events from any of the eight nodes are re-raised through
' this object's own DataChangedEvent.
Option Explicit On
Option Strict On

Imports System.Xml
Imports System.IO
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
''' <summary>
''' Each of the eight fields is created once in a constructor and is Nothing after Dispose(True), so
''' any member that touches a node must not be called after disposal.
''' </summary>
Public Class EntryLinkFuelResults
    Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption, IModelObject, IDisposable

    ''' <summary>
    ''' Raised only by ChildItem_DataChangedEvent, which passes on a change from one of the eight
    ''' nodes unchanged.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set by either constructor and cleared by Dispose(True), after which Parent returns Nothing.
    ''' </summary>
    Private _parent As EntryLinkResults
    Public ReadOnly Property Parent As EntryLinkResults
        Get
            Return _parent
        End Get
    End Property
''' <summary>
''' Gives IHierarchyNode callers the same parent object as Parent, typed as IModelObject.
''' </summary>
Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property

' Schema Item definition
    Private ReadOnly _schema As SchemaElement = Nothing
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _schema
        End Get
    End Property

' Properties implementing IResultsFuelConsumption

Private WithEvents _FuelConsumptionCruise As ExtraNode
<CollectionItem(True, False)>
Public ReadOnly Property FuelConsumptionCruise As ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionCruise
Get
Return _FuelConsumptionCruise
End Get
End Property
Private WithEvents _FuelConsumptionDelay As ExtraNode
<CollectionItem(True, False)>
Public ReadOnly Property FuelConsumptionDelay As ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionDelay
Get
Return _FuelConsumptionDelay
End Get
End Property
Private WithEvents _FuelConsumptionStops As ExtraNode
<CollectionItem(True, False)>
Public ReadOnly Property FuelConsumptionStops As ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionStops
Get
Return _FuelConsumptionStops
End Get
End Property
Private WithEvents _FuelConsumptionTotal As ExtraNode
<CollectionItem(True, False)>
Public ReadOnly Property FuelConsumptionTotal As ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionTotal
Get
Return _FuelConsumptionTotal
End Get
End Property
Private WithEvents _FuelEconomyCruise As PlainNode
<CollectionItem(True, False)>
Public ReadOnly Property FuelEconomyCruise As PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyCruise
Get
Return _FuelEconomyCruise
End Get
End Property
Private WithEvents _FuelEconomyDelay As PlainNode
<CollectionItem(True, False)>
Public ReadOnly Property FuelEconomyDelay As PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyDelay
Get
Return _FuelEconomyDelay
End Get
End Property
Private WithEvents _FuelEconomyStops As PlainNode
<CollectionItem(True, False)>
Public ReadOnly Property FuelEconomyStops As PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyStops
Get
Return _FuelEconomyStops
End Get
End Property
Private WithEvents _FuelEconomyTotal As PlainNode
<CollectionItem(True, False)>
Public ReadOnly Property FuelEconomyTotal As PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyTotal
Get
Return _FuelEconomyTotal
End Get
End Property
' Base constructor
Public Sub New(ByVal parentIn As EntryLinkResults)
    Me.New(parentIn, True)
End Sub
''' <summary>
''' parentIn must not be Nothing, because the schema lookup below reads parentIn.Schema straight
''' away.
''' </summary>
Public Sub New(ByVal parentIn As EntryLinkResults, ByVal SetDefaults As Boolean)
    _parent = parentIn
    _schema = _parent.Schema.Children("FuelConsumption")
    ' Create items for properties
    _FuelConsumptionCruise = New ExtraNode(Me, "FuelConsumptionCruise")
    ' The nodes receive this object as owner and their element name. The same names are used by
    ' WriteXml and WriteText, so all three must stay in step if a name changes.
    _FuelConsumptionDelay = New ExtraNode(Me, "FuelConsumptionDelay")
    _FuelConsumptionStops = New ExtraNode(Me, "FuelConsumptionStops")
    _FuelConsumptionTotal = New ExtraNode(Me, "FuelConsumptionTotal")
    _FuelEconomyCruise = New PlainNode(Me, "FuelEconomyCruise")
    _FuelEconomyDelay = New PlainNode(Me, "FuelEconomyDelay")
    _FuelEconomyStops = New PlainNode(Me, "FuelEconomyStops")
    _FuelEconomyTotal = New PlainNode(Me, "FuelEconomyTotal")
    ' load default settings if required
    If SetDefaults Then
        ' Runs only when SetDefaults is True; with False the nodes stay as constructed, which
        ' suits callers that fill them right after through AddChild or WriteXml.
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

' Clone constructor
Public Sub New(ByVal parentIn As EntryLinkResults, ByVal itemToClone As EntryLinkFuelResults)
    ' Takes the schema from itemToClone, not from parentIn.Schema, so this constructor does not
    ' depend on the new parent's schema tree. Only schemas are copied here; the values are copied
    ' later by AddChild, as Merge does.
    _parent = parentIn
    _schema = itemToClone.Schema
    ' Clone items for properties
    _FuelConsumptionCruise = New ExtraNode(Me, itemToClone._FuelConsumptionCruise.Schema)
    ' Each new node is built from the matching node's schema on itemToClone, so the two items
    ' share schema objects but not node objects.
    _FuelConsumptionDelay = New ExtraNode(Me, itemToClone._FuelConsumptionDelay.Schema)
    _FuelConsumptionStops = New ExtraNode(Me, itemToClone._FuelConsumptionStops.Schema)
    _FuelConsumptionTotal = New ExtraNode(Me, itemToClone._FuelConsumptionTotal.Schema)
    _FuelEconomyCruise = New PlainNode(Me, itemToClone._FuelEconomyCruise.Schema)
    _FuelEconomyDelay = New PlainNode(Me, itemToClone._FuelEconomyDelay.Schema)
    _FuelEconomyStops = New PlainNode(Me, itemToClone._FuelEconomyStops.Schema)
    _FuelEconomyTotal = New PlainNode(Me, itemToClone._FuelEconomyTotal.Schema)
End Sub

' Dispose
    Private _isDisposed As Boolean = False
    ''' <summary>
    ''' True after the first call to either Dispose overload, even when that call was
    ''' Dispose(False).
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property

    ''' <summary>
    ''' A second call does nothing to the children, because they are already Nothing and _isDisposed
    ''' guards the block. With isDisposing False, the children and parent are left alone and only
    ''' the flag is set.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal isDisposing As Boolean)

        If Not _isDisposed Then
            ' Each node is disposed before its field is cleared. Properties such as
            ' FuelConsumptionCruise return Nothing from this point on.
            If (isDisposing) Then
                ' Child variables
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
                ' Remove any references to the objects
                _parent = Nothing
            End If

        End If

        ' Set the disposed boolean to indicate the class has been disposed
        _isDisposed = True
    End Sub

    ' Dispose
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Dispose of resources held by this instance.
        Dispose(True)

        ' Suppress finalization of this disposed instance.
        GC.SuppressFinalize(Me)

    End Sub
''' <summary>
''' Builds a copy under newParent. newParent must be a EntryLinkResults, or CType throws an
''' InvalidCastException.
''' </summary>
Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
        ' The clone constructor gives newItem fresh nodes that share this item's schemas;
        ' AddChild(Me) then copies all eight values from this item into them. For example, if this
        ' item's FuelEconomyTotal holds some value, newItem's FuelEconomyTotal holds a copy of it,
        ' while the two items' nodes stay separate objects.
        Dim newItem As New EntryLinkFuelResults(CType(newParent, EntryLinkResults), Me)
        newItem.AddChild(Me)
        Return newItem
    End Function
    ''' <summary>
    ''' itemToCloneFrom must be a EntryLinkFuelResults, or CType throws. This overwrites all eight values
    ''' and keeps this item's own schemas.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
        'Copy data from cloned item into this
        Dim typedItemToCloneFrom As EntryLinkFuelResults = CType(itemToCloneFrom, EntryLinkFuelResults)
        ' The cast runs before any copy, so a wrong type throws before any of this item's values
        ' change. Copies then run in a fixed order, and each node's change handling may raise
        ' DataChangedEvent along the way.
        _FuelConsumptionCruise.CopyFrom(typedItemToCloneFrom._FuelConsumptionCruise)
        _FuelConsumptionDelay.CopyFrom(typedItemToCloneFrom._FuelConsumptionDelay)
        _FuelConsumptionStops.CopyFrom(typedItemToCloneFrom._FuelConsumptionStops)
        _FuelConsumptionTotal.CopyFrom(typedItemToCloneFrom._FuelConsumptionTotal)
        _FuelEconomyCruise.CopyFrom(typedItemToCloneFrom._FuelEconomyCruise)
        _FuelEconomyDelay.CopyFrom(typedItemToCloneFrom._FuelEconomyDelay)
        _FuelEconomyStops.CopyFrom(typedItemToCloneFrom._FuelEconomyStops)
        _FuelEconomyTotal.CopyFrom(typedItemToCloneFrom._FuelEconomyTotal)
    End Sub

    ''' <summary>
    ''' Reads XML into the nodes. SelectSingleNode with a bare name takes only the first direct
    ''' child element of that name. A missing element leaves that node's current value as it is, so
    ''' a partial XML node updates only the values it contains.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        ' Parse child elements
        Dim xmlChildNode As XmlNode
        xmlChildNode = xmlNode.SelectSingleNode("FuelConsumptionCruise")
        ' Loading is skipped when no such child exists, which leaves any default set by the
        ' constructor in place.
        If xmlChildNode IsNot Nothing Then
            _FuelConsumptionCruise.LoadFromXml(xmlChildNode)
        End If
        xmlChildNode = xmlNode.SelectSingleNode("FuelConsumptionDelay")
        If xmlChildNode IsNot Nothing Then
            _FuelConsumptionDelay.LoadFromXml(xmlChildNode)
        End If
        xmlChildNode = xmlNode.SelectSingleNode("FuelConsumptionStops")
        If xmlChildNode IsNot Nothing Then
            _FuelConsumptionStops.LoadFromXml(xmlChildNode)
        End If
        xmlChildNode = xmlNode.SelectSingleNode("FuelConsumptionTotal")
        If xmlChildNode IsNot Nothing Then
            _FuelConsumptionTotal.LoadFromXml(xmlChildNode)
        End If
        xmlChildNode = xmlNode.SelectSingleNode("FuelEconomyCruise")
        If xmlChildNode IsNot Nothing Then
            _FuelEconomyCruise.LoadFromXml(xmlChildNode)
        End If
        xmlChildNode = xmlNode.SelectSingleNode("FuelEconomyDelay")
        If xmlChildNode IsNot Nothing Then
            _FuelEconomyDelay.LoadFromXml(xmlChildNode)
        End If
        xmlChildNode = xmlNode.SelectSingleNode("FuelEconomyStops")
        If xmlChildNode IsNot Nothing Then
            _FuelEconomyStops.LoadFromXml(xmlChildNode)
        End If
        xmlChildNode = xmlNode.SelectSingleNode("FuelEconomyTotal")
        If xmlChildNode IsNot Nothing Then
            _FuelEconomyTotal.LoadFromXml(xmlChildNode)
        End If
    End Sub

    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
        ' When the schema is not permitted, nothing is written at all, not even the wrapper
        ' element.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then Return
        ' The wrapper opening and closing tags end with a line break, but the eight value elements
        ' are written with Write, so they all share one line between the wrapper lines.
        streamWriter.WriteLine("<" & "FuelConsumption" & ">")
        Dim strData As String
        strData = _FuelConsumptionCruise.ToXmlValue()
        ' An empty value string gives a self-closing element, for example
        ' "<FuelConsumptionCruise/>", and a non-empty one gives an element that wraps the value as
        ' returned by ToXmlValue.
        If (strData = "") Then
            streamWriter.Write("<" & "FuelConsumptionCruise" & "/>")
        Else
            streamWriter.Write("<" & "FuelConsumptionCruise" & ">" & strData & "</" & "FuelConsumptionCruise" & ">")
        End If
        strData = _FuelConsumptionDelay.ToXmlValue()
        ' The same empty-or-filled pattern repeats for each node in a fixed order: the four
        ' consumption values first, then the four economy values.
        If (strData = "") Then
            streamWriter.Write("<" & "FuelConsumptionDelay" & "/>")
        Else
            streamWriter.Write("<" & "FuelConsumptionDelay" & ">" & strData & "</" & "FuelConsumptionDelay" & ">")
        End If
        strData = _FuelConsumptionStops.ToXmlValue()
        If (strData = "") Then
            streamWriter.Write("<" & "FuelConsumptionStops" & "/>")
        Else
            streamWriter.Write("<" & "FuelConsumptionStops" & ">" & strData & "</" & "FuelConsumptionStops" & ">")
        End If
        strData = _FuelConsumptionTotal.ToXmlValue()
        If (strData = "") Then
            streamWriter.Write("<" & "FuelConsumptionTotal" & "/>")
        Else
            streamWriter.Write("<" & "FuelConsumptionTotal" & ">" & strData & "</" & "FuelConsumptionTotal" & ">")
        End If
        ' The economy values are PlainNode objects, but they go through the same ToXmlValue and
        ' empty-string check as the ExtraNode values above.
        strData = _FuelEconomyCruise.ToXmlValue()
        If (strData = "") Then
            streamWriter.Write("<" & "FuelEconomyCruise" & "/>")
        Else
            streamWriter.Write("<" & "FuelEconomyCruise" & ">" & strData & "</" & "FuelEconomyCruise" & ">")
        End If
        strData = _FuelEconomyDelay.ToXmlValue()
        If (strData = "") Then
            streamWriter.Write("<" & "FuelEconomyDelay" & "/>")
        Else
            streamWriter.Write("<" & "FuelEconomyDelay" & ">" & strData & "</" & "FuelEconomyDelay" & ">")
        End If
        strData = _FuelEconomyStops.ToXmlValue()
        If (strData = "") Then
            streamWriter.Write("<" & "FuelEconomyStops" & "/>")
        Else
            streamWriter.Write("<" & "FuelEconomyStops" & ">" & strData & "</" & "FuelEconomyStops" & ">")
        End If
        strData = _FuelEconomyTotal.ToXmlValue()
        If (strData = "") Then
            streamWriter.Write("<" & "FuelEconomyTotal" & "/>")
        Else
            streamWriter.Write("<" & "FuelEconomyTotal" & ">" & strData & "</" & "FuelEconomyTotal" & ">")
        End If
        ' This closing tag matches the opening tag written at the start, so the output stays
        ' balanced whenever the permission check passes.
        streamWriter.WriteLine("</" & "FuelConsumption" & ">")
    End Sub

''' <summary>
''' Handles events from all eight nodes through WithEvents. The sender is passed on as it arrives,
''' so listeners see the node that changed, not this object.
''' </summary>
Private Sub ChildItem_DataChangedEvent(ByVal sender As IHierarchyNode, ByVal changedArgs As IDataChangeArgs) Handles _FuelConsumptionCruise.DataChangedEvent, _FuelConsumptionDelay.DataChangedEvent, _FuelConsumptionStops.DataChangedEvent, _FuelConsumptionTotal.DataChangedEvent, _FuelEconomyCruise.DataChangedEvent, _FuelEconomyDelay.DataChangedEvent, _FuelEconomyStops.DataChangedEvent, _FuelEconomyTotal.DataChangedEvent
        'Pass on event to any external handlers
        RaiseEvent DataChangedEvent(sender, changedArgs)
    End Sub
End Class
End Namespace
