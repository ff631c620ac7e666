' Holds the eight fuel results of one traffic stream under a parent TrafficStreamResults: four
' consumption values as ExtraNode and four economy values as PlainNode, all described by the
' parent's "FuelConsumption" schema element. Values come in from an XML element through WriteXml,
' or from another instance through Merge, which builds an empty twin with the clone constructor
' and then copies the values across with AddChild. WriteText emits the values again as a
' FuelConsumption element, but only when the permitted-schema check passes. Every child's
' DataChangedEvent is re-raised as this object's own event, so a listener here hears about changes
' to any of the eight nodes. Dispose releases the children and the parent link, after which the
' child properties return Nothing.
Imports Core
Imports SchemaModel
Imports DataTypes
Imports Utilities.DataModelUtilities.UtilDataModel

Namespace TransytResults
'====================================================================================
'========================Fuel Consumption============================================
'==================================================================
Public Class TrafficStreamFuelResults ' Fuel Consumption
    Implements IDisposable
    Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption
    Implements IModelObject

#Region "DataChangedEvent"

    ''' <summary>
    ''' Raised only from OnChildDataChanged, which passes on the child's sender and arguments as
    ''' they are.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#End Region

#Region "Internal Parent Information"

    ''' <summary>
    ''' Set once by either constructor and cleared only by Dispose; Parent and IHierarchyNode_Parent
    ''' both read this field, so they always return the same object.
    ''' </summary>
    Private parentItem As TRANSYTDataModel.TRANSYTData.TrafficStreamResults

    Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.TrafficStreamResults
        Get
            Return parentItem
        End Get
    End Property

    ''' <summary>
    ''' Private because it exists only to satisfy IHierarchyNode; callers going through the
    ''' interface get the same object as Parent, typed as IModelObject.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return parentItem
        End Get
    End Property

    ''' <summary>
    ''' Fixed at construction: the normal constructor looks it up by name in the parent's schema,
    ''' while the clone constructor takes the source object's schema as it is. WriteText passes it
    ''' to the permission check.
    ''' </summary>
    Private ReadOnly schemaElement As SchemaElement

    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return schemaElement
        End Get
    End Property

#End Region

#Region "Variables"
#Region "Child Variables Matrix"
    '----- Name ---- ---- ---Class--------------Public Property----- -----internal var-----
    '                                                                   for use by clone
    ':Child:FuelConsumptionCruise           :ExtraNode           :_FuelConsumptionCruise        
    ':Child:FuelConsumptionDelay            :ExtraNode           :_FuelConsumptionDelay         
    ':Child:FuelConsumptionStops            :ExtraNode           :_FuelConsumptionStops         
    ':Child:FuelConsumptionTotal            :ExtraNode           :_FuelConsumptionTotal         
    ':Child:FuelEconomyCruise               :PlainNode           :_FuelEconomyCruise            
    ':Child:FuelEconomyDelay                :PlainNode           :_FuelEconomyDelay             
    ':Child:FuelEconomyStops                :PlainNode           :_FuelEconomyStops             
    ':Child:FuelEconomyTotal                :PlainNode           :_FuelEconomyTotal             
#End Region

    ''' <summary>
    ''' All eight node fields are WithEvents, so assigning one hooks OnChildDataChanged to the new
    ''' node and unhooks it from the old one; setting them to Nothing in Dispose also detaches the
    ''' handler.
    ''' </summary>
    Private WithEvents _FuelConsumptionCruise As ExtraNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property FuelConsumptionCruise As ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionCruise
        Get
            Return _FuelConsumptionCruise
        End Get
    End Property
    Private WithEvents _FuelConsumptionDelay As ExtraNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property FuelConsumptionDelay As ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionDelay
        Get
            Return _FuelConsumptionDelay
        End Get
    End Property
    Private WithEvents _FuelConsumptionStops As ExtraNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property FuelConsumptionStops As ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionStops
        Get
            Return _FuelConsumptionStops
        End Get
    End Property
    Private WithEvents _FuelConsumptionTotal As ExtraNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property FuelConsumptionTotal As ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionTotal
        Get
            Return _FuelConsumptionTotal
        End Get
    End Property
    Private WithEvents _FuelEconomyCruise As PlainNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property FuelEconomyCruise As PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyCruise
        Get
            Return _FuelEconomyCruise
        End Get
    End Property
    Private WithEvents _FuelEconomyDelay As PlainNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property FuelEconomyDelay As PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyDelay
        Get
            Return _FuelEconomyDelay
        End Get
    End Property
    Private WithEvents _FuelEconomyStops As PlainNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property FuelEconomyStops As PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyStops
        Get
            Return _FuelEconomyStops
        End Get
    End Property
    Private WithEvents _FuelEconomyTotal As PlainNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property FuelEconomyTotal As PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyTotal
        Get
            Return _FuelEconomyTotal
        End Get
    End Property
#End Region

#Region "Constructor and Dispose"

    Private disposedValue As Boolean

    ''' <summary>
    ''' Shorthand that always runs InitializeFieldValue on all eight nodes.
    ''' </summary>
    Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamResults)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamResults, SetDefaults As Boolean)
        parentItem = parentIn
        ' The parent must already have its schema, because this reads it; the name looked up here
        ' matches the outer element that WriteText writes.
        schemaElement = parentItem.Schema.Children.Item("FuelConsumption")

        ' Each node is named after its schema entry, and that same name is the XML element
        ' WriteXml looks for and WriteText writes.
        _FuelConsumptionCruise = New ExtraNode(Me, "FuelConsumptionCruise")
        _FuelConsumptionDelay = New ExtraNode(Me, "FuelConsumptionDelay")
        _FuelConsumptionStops = New ExtraNode(Me, "FuelConsumptionStops")
        _FuelConsumptionTotal = New ExtraNode(Me, "FuelConsumptionTotal")
        _FuelEconomyCruise = New PlainNode(Me, "FuelEconomyCruise")
        _FuelEconomyDelay = New PlainNode(Me, "FuelEconomyDelay")
        _FuelEconomyStops = New PlainNode(Me, "FuelEconomyStops")
        _FuelEconomyTotal = New PlainNode(Me, "FuelEconomyTotal")

        ' Pass False to skip InitializeFieldValue, which leaves each node as its own constructor
        ' made it.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionCruise)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionDelay)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionStops)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionTotal)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyCruise)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyDelay)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyStops)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyTotal)
        End If
    End Sub

    'Clone Constructor
    Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamResults, itemToClone As TrafficStreamFuelResults)
        ' Clone constructor: it creates new nodes that reuse the source's schema objects instead
        ' of looking them up by name, and it copies no values and sets no defaults. Merge fills in
        ' the values right afterwards through AddChild.
        parentItem = parentIn
        schemaElement = itemToClone.Schema
        _FuelConsumptionCruise = New ExtraNode(Me, itemToClone._FuelConsumptionCruise.Schema)
        _FuelConsumptionDelay = New ExtraNode(Me, itemToClone._FuelConsumptionDelay.Schema)
        _FuelConsumptionStops = New ExtraNode(Me, itemToClone._FuelConsumptionStops.Schema)
        _FuelConsumptionTotal = New ExtraNode(Me, itemToClone._FuelConsumptionTotal.Schema)
        _FuelEconomyCruise = New PlainNode(Me, itemToClone._FuelEconomyCruise.Schema)
        _FuelEconomyDelay = New PlainNode(Me, itemToClone._FuelEconomyDelay.Schema)
        _FuelEconomyStops = New PlainNode(Me, itemToClone._FuelEconomyStops.Schema)
        _FuelEconomyTotal = New PlainNode(Me, itemToClone._FuelEconomyTotal.Schema)
    End Sub

    'Dispose of this Object.
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            ' Becomes True on the first Dispose call, whether or not disposing was True.
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Guarded by disposedValue, so a second call does nothing. Each node is disposed before its
    ''' field is cleared. Afterwards every child property returns Nothing, so AddChild, WriteXml or
    ''' WriteText called on a disposed object would throw NullReferenceException.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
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
                parentItem = Nothing
            End If
        End If
        ' Set even when disposing is False, so a later call with True will not dispose the
        ' children.
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Tells the garbage collector not to run a finalizer for this object, because cleanup has
        ' already happened.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Clone Method"

    ''' <summary>
    ''' Despite the name, this returns a new object and leaves this one unchanged. parentIn must be
    ''' a TrafficStreamResults, or DirectCast throws InvalidCastException. The result belongs to the
    ''' new parent and has this object's schema and values.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

        Dim parent As TRANSYTDataModel.TRANSYTData.TrafficStreamResults = DirectCast(parentIn, TRANSYTDataModel.TRANSYTData.TrafficStreamResults)

        ' The clone constructor makes only empty nodes, so the AddChild call on the next line must
        ' follow to copy the values from Me into them.
        Dim retClone As New TrafficStreamFuelResults(parent, Me)
        retClone.AddChild(Me)
        Return retClone

    End Function

#End Region

#Region "CopyFrom Method"

    ''' <summary>
    ''' obj must be a TrafficStreamFuelResults. Despite the name, this copies its eight values into this
    ''' object's existing nodes one for one and adds no child.
    ''' </summary>
    Public Sub AddChild(obj As IHierarchyNode) Implements IHierarchyNode.AddChild

        ' Any other type makes DirectCast throw InvalidCastException. Each node copies from the
        ' source node of the same name, so both objects keep their own node instances.
        Dim items As TrafficStreamFuelResults = DirectCast(obj, TrafficStreamFuelResults)
        _FuelConsumptionCruise.CopyFrom(items._FuelConsumptionCruise)
        _FuelConsumptionDelay.CopyFrom(items._FuelConsumptionDelay)
        _FuelConsumptionStops.CopyFrom(items._FuelConsumptionStops)
        _FuelConsumptionTotal.CopyFrom(items._FuelConsumptionTotal)
        _FuelEconomyCruise.CopyFrom(items._FuelEconomyCruise)
        _FuelEconomyDelay.CopyFrom(items._FuelEconomyDelay)
        _FuelEconomyStops.CopyFrom(items._FuelEconomyStops)
        _FuelEconomyTotal.CopyFrom(items._FuelEconomyTotal)

    End Sub

#End Region

#Region "Read From XML Node Method"

    ''' <summary>
    ''' Despite the name, this reads values in. xmlNode must be the FuelConsumption element itself,
    ''' as WriteText writes it, since SelectSingleNode with a bare name matches only direct child
    ''' elements and takes the first match. Names that are missing are skipped, and those nodes keep
    ''' their current values. For example, an element that holds only FuelEconomyTotal updates that
    ''' one node and leaves the other seven untouched.
    ''' </summary>
    Public Sub WriteXml(xmlNode As Xml.XmlNode) Implements IModelObject.WriteXml

        Dim subNode As Xml.XmlNode

        subNode = xmlNode.SelectSingleNode("FuelConsumptionCruise")
        If subNode IsNot Nothing Then _FuelConsumptionCruise.LoadFromXml(subNode)

        subNode = xmlNode.SelectSingleNode("FuelConsumptionDelay")
        If subNode IsNot Nothing Then _FuelConsumptionDelay.LoadFromXml(subNode)

        subNode = xmlNode.SelectSingleNode("FuelConsumptionStops")
        If subNode IsNot Nothing Then _FuelConsumptionStops.LoadFromXml(subNode)

        subNode = xmlNode.SelectSingleNode("FuelConsumptionTotal")
        If subNode IsNot Nothing Then _FuelConsumptionTotal.LoadFromXml(subNode)

        subNode = xmlNode.SelectSingleNode("FuelEconomyCruise")
        If subNode IsNot Nothing Then _FuelEconomyCruise.LoadFromXml(subNode)

        subNode = xmlNode.SelectSingleNode("FuelEconomyDelay")
        If subNode IsNot Nothing Then _FuelEconomyDelay.LoadFromXml(subNode)

        subNode = xmlNode.SelectSingleNode("FuelEconomyStops")
        If subNode IsNot Nothing Then _FuelEconomyStops.LoadFromXml(subNode)

        subNode = xmlNode.SelectSingleNode("FuelEconomyTotal")
        If subNode IsNot Nothing Then _FuelEconomyTotal.LoadFromXml(subNode)

    End Sub

#End Region

#Region "Write As Xml Method"

    ''' <summary>
    ''' If the permission check fails, nothing is written, not even an empty FuelConsumption
    ''' element. The opening and closing tags go out with WriteLine, while the eight children are
    ''' written with Write, so they sit together on one line in a fixed order.
    ''' </summary>
    Public Sub WriteText(streamWriter As IO.StreamWriter) Implements IModelObject.WriteText

        If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) Then

            Dim outstring As String

            streamWriter.WriteLine("<FuelConsumption>")
            outstring = _FuelConsumptionCruise.ToXmlValue
            ' An empty value still produces the element, as a self-closing tag, so WriteXml finds
            ' it on reload and calls LoadFromXml on it. For example, a value of "3.2" gives
            ' <FuelConsumptionCruise>3.2</FuelConsumptionCruise>, and an empty value gives
            ' <FuelConsumptionCruise/>. The value is concatenated as it is, so ToXmlValue must
            ' already return text that is valid inside an element.
            If outstring = "" Then streamWriter.Write("<FuelConsumptionCruise/>") _
            Else streamWriter.Write("<FuelConsumptionCruise>" & outstring & "</FuelConsumptionCruise>")
            outstring = _FuelConsumptionDelay.ToXmlValue
            If outstring = "" Then streamWriter.Write("<FuelConsumptionDelay/>") _
            Else streamWriter.Write("<FuelConsumptionDelay>" & outstring & "</FuelConsumptionDelay>")
            outstring = _FuelConsumptionStops.ToXmlValue
            If outstring = "" Then streamWriter.Write("<FuelConsumptionStops/>") _
            Else streamWriter.Write("<FuelConsumptionStops>" & outstring & "</FuelConsumptionStops>")
            outstring = _FuelConsumptionTotal.ToXmlValue
            If outstring = "" Then streamWriter.Write("<FuelConsumptionTotal/>") _
            Else streamWriter.Write("<FuelConsumptionTotal>" & outstring & "</FuelConsumptionTotal>")
            outstring = _FuelEconomyCruise.ToXmlValue
            If outstring = "" Then streamWriter.Write("<FuelEconomyCruise/>") _
            Else streamWriter.Write("<FuelEconomyCruise>" & outstring & "</FuelEconomyCruise>")
            outstring = _FuelEconomyDelay.ToXmlValue
            If outstring = "" Then streamWriter.Write("<FuelEconomyDelay/>") _
            Else streamWriter.Write("<FuelEconomyDelay>" & outstring & "</FuelEconomyDelay>")
            outstring = _FuelEconomyStops.ToXmlValue
            If outstring = "" Then streamWriter.Write("<FuelEconomyStops/>") _
            Else streamWriter.Write("<FuelEconomyStops>" & outstring & "</FuelEconomyStops>")
            outstring = _FuelEconomyTotal.ToXmlValue
            If outstring = "" Then streamWriter.Write("<FuelEconomyTotal/>") _
            Else streamWriter.Write("<FuelEconomyTotal>" & outstring & "</FuelEconomyTotal>")
            streamWriter.WriteLine("</FuelConsumption>")

        End If

    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' One handler serves all eight nodes through the Handles clause. It forwards the event
    ''' unchanged, so listeners on this object receive the child node, not this object, as the
    ''' sender.
    ''' </summary>
    Private Sub OnChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _FuelConsumptionCruise.DataChangedEvent, _FuelConsumptionDelay.DataChangedEvent, _
    _FuelConsumptionStops.DataChangedEvent, _FuelConsumptionTotal.DataChangedEvent, _FuelEconomyCruise.DataChangedEvent, _FuelEconomyDelay.DataChangedEvent, _
    _FuelEconomyStops.DataChangedEvent, _FuelEconomyTotal.DataChangedEvent

        RaiseEvent DataChangedEvent(sender, e)

    End Sub

#End Region

End Class

End Namespace
