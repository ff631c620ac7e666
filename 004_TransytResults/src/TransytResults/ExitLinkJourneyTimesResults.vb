' Holds two result records for an exit link, journey times with five fields and flare with six,
' each a child node whose schema is looked up by name under an ExitLinkResults parent. A record
' builds its fields in the constructor and can set their initial values. Merge copies a record in
' two steps: it builds a clone whose fields share the source schemas but hold no values, then
' fills them through AddChild. WriteXml loads field values from child elements of an XML node, and
' WriteText emits the record as an XML fragment, or nothing when PermittedTrafficChecker rejects
' the record's schema. Field change events are passed upward through the record's own
' DataChangedEvent, and Dispose disposes every field and drops the parent link.
Option Strict On
Option Explicit On
Option Infer On
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types
Imports SchemaModel
Imports TRANSYTDataModel.TRANSYTData
Imports Utilities

Namespace TransytResults

''' <summary>
''' Record of five journey-time values kept under the parent's "JourneyTimes" schema element. Every
''' member touches all five fields in the same order, so adding a field means editing both
''' constructors, AddChild, WriteXml, WriteText, Dispose and the Handles list of OnChildDataChanged
''' together.
''' </summary>
Public Class ExitLinkJourneyTimesResults
    Implements IDisposable, IModelObject, IResultsJourneyTimes

#Region "Privates"

    ''' <summary>
    ''' Set by every constructor and cleared by Dispose, so Parent returns Nothing once the record
    ''' is disposed.
    ''' </summary>
    Private parentNode As ExitLinkResults

    ''' <summary>
    ''' Fixed at construction: taken from the parent's schema children for a new record, or shared
    ''' with the source record in the clone constructor.
    ''' </summary>
    Private ReadOnly schemaInfo As SchemaElement

#End Region

#Region "Constructors (including make child list)"

    'Create a new object from scratch
    Public Sub New(parentIn As ExitLinkResults)
        ' Chains with SetDefaults = True, so a record built with only a parent always has each
        ' field passed through InitializeFieldValue.
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' With SetDefaults False the fields are left exactly as their own constructors made them,
    ''' because the InitializeFieldValue calls below are skipped.
    ''' </summary>
    Public Sub New(parentIn As ExitLinkResults, SetDefaults As Boolean)
        'spec the parent
        parentNode = parentIn
        ' parentIn must not be Nothing and its schema must have a "JourneyTimes" child; the lookup
        ' runs before any field exists, and each field below is given only Me and its name.
        schemaInfo = parentNode.Schema.Children("JourneyTimes")
        'Create the properties
        _DistanceTravelled = New DoubleField(Me, "DistanceTravelled")
        _TimeSpent = New DoubleField(Me, "TimeSpent")
        ' The speed is a SpeedNode rather than a DoubleField, so copying, loading and writing it
        ' go through that type's members, even though the calls look the same.
        _MeanJourneySpeed = New SpeedNode(Me, "MeanJourneySpeed")
        _JourneyTimePerPCU = New DoubleField(Me, "JourneyTimePerPCU")
        _RouteJourneyTime = New DoubleField(Me, "RouteJourneyTime")

        ' The five fields get their initial values in the same order they were created.
        If SetDefaults Then
            'Set their defaults
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DistanceTravelled)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TimeSpent)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanJourneySpeed)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_JourneyTimePerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_RouteJourneyTime)
        End If
    End Sub

    'Create a new object from an existing one
    Public Sub New(parentIn As ExitLinkResults, ByVal itemToClone As ExitLinkJourneyTimesResults)
        'spec the parent
        parentNode = parentIn
        'set the schema
        schemaInfo = itemToClone.Schema
        'Create the properties
        _DistanceTravelled = New DoubleField(Me, itemToClone._DistanceTravelled.Schema)
        ' Fields here are built from the source fields' schemas rather than from names, and
        ' nothing reads parentIn's schema, so parentIn may be a different parent from
        ' itemToClone's. No values are copied in this constructor.
        _TimeSpent = New DoubleField(Me, itemToClone._TimeSpent.Schema)
        _MeanJourneySpeed = New SpeedNode(Me, itemToClone._MeanJourneySpeed.Schema)
        _JourneyTimePerPCU = New DoubleField(Me, itemToClone._JourneyTimePerPCU.Schema)
        _RouteJourneyTime = New DoubleField(Me, itemToClone._RouteJourneyTime.Schema)


    End Sub


    ''' <summary>
    ''' The clone constructor only creates fields that share the source schemas and gives them no
    ''' values. The values come from AddChild, so the copy must follow construction. parentIn must
    ''' be a ExitLinkResults, or DirectCast throws InvalidCastException.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newItem As New ExitLinkJourneyTimesResults(DirectCast(parentIn, ExitLinkResults), Me)
        ' The new item starts with empty fields; this call is the only step that gives it Me's
        ' values.
        newItem.AddChild(Me)
        Return newItem
    End Function

    ''' <summary>
    ''' Overwrites every field of this record with the values of ItemToImport. ItemToImport must be
    ''' a ExitLinkJourneyTimesResults, or DirectCast throws.
    ''' </summary>
    Public Sub AddChild(ByVal ItemToImport As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' The cast comes first, so a wrong type throws before any field changes. If ItemToImport
        ' is Nothing, the cast yields Nothing and the next line throws NullReferenceException,
        ' also with no field overwritten.
        Dim newItemToImport As ExitLinkJourneyTimesResults = DirectCast(ItemToImport, ExitLinkJourneyTimesResults)
        _DistanceTravelled.CopyFrom(newItemToImport._DistanceTravelled)
        _TimeSpent.CopyFrom(newItemToImport._TimeSpent)
        _MeanJourneySpeed.CopyFrom(newItemToImport._MeanJourneySpeed)
        _JourneyTimePerPCU.CopyFrom(newItemToImport._JourneyTimePerPCU)
        _RouteJourneyTime.CopyFrom(newItemToImport._RouteJourneyTime)
    End Sub
#End Region

#Region "Serialisation"

    ''' <summary>
    ''' Reads rather than writes: each field is loaded from the child element of XmlNodeIn that has
    ''' the same name. If a child is missing, that field keeps its current value. If a name repeats,
    ''' SelectSingleNode returns only the first match.
    ''' </summary>
    Public Sub WriteXml(ByVal XmlNodeIn As System.Xml.XmlNode) Implements IModelObject.WriteXml
        Dim Node As System.Xml.XmlNode

        'get items from node
        Node = XmlNodeIn.SelectSingleNode("DistanceTravelled")
        ' Example: for an input such as <JourneyTimes><TimeSpent>…</TimeSpent></JourneyTimes>,
        ' only _TimeSpent is loaded, and the other four fields are not touched.
        If Node IsNot Nothing Then
            _DistanceTravelled.LoadFromXml(Node)
        End If

        Node = XmlNodeIn.SelectSingleNode("TimeSpent")
        If Node IsNot Nothing Then
            _TimeSpent.LoadFromXml(Node)
        End If

        Node = XmlNodeIn.SelectSingleNode("MeanJourneySpeed")
        If Node IsNot Nothing Then
            _MeanJourneySpeed.LoadFromXml(Node)
        End If

        Node = XmlNodeIn.SelectSingleNode("JourneyTimePerPCU")
        If Node IsNot Nothing Then
            _JourneyTimePerPCU.LoadFromXml(Node)
        End If

        Node = XmlNodeIn.SelectSingleNode("RouteJourneyTime")
        If Node IsNot Nothing Then
            _RouteJourneyTime.LoadFromXml(Node)
        End If

    End Sub

    ''' <summary>
    ''' Writes the opening tag on its own line, then all five child elements with Write and no line
    ''' breaks between them, then the closing tag followed by a line break.
    ''' </summary>
    Public Sub WriteText(ByVal StreamWriterIn As System.IO.StreamWriter) Implements IModelObject.WriteText

        'if nothing to write then don't
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.schemaInfo) = False Then
            ' The early return writes nothing at all, not even an empty JourneyTimes element, so a
            ' reader sees the record as absent rather than empty.
            Return
        End If

        'write header
        StreamWriterIn.WriteLine("<JourneyTimes>")

        'Write child items
        Dim s As String
        ' Each field is turned into text once and then tested. An empty result gives a
        ' self-closing tag such as <DistanceTravelled/>; a value such as 3.5 gives
        ' <DistanceTravelled>3.5</DistanceTravelled>. The string is placed between the tags
        ' exactly as returned.
        s = _DistanceTravelled.ToXmlValue()
        If s = "" Then
            StreamWriterIn.Write("<DistanceTravelled/>")
        Else
            StreamWriterIn.Write("<DistanceTravelled>" & s & "</DistanceTravelled>")
        End If

        s = _TimeSpent.ToXmlValue()
        If s = "" Then
            StreamWriterIn.Write("<TimeSpent/>")
        Else
            StreamWriterIn.Write("<TimeSpent>" & s & "</TimeSpent>")
        End If

        ' MeanJourneySpeed uses the SpeedNode's own ToXmlValue, so its text format comes from that
        ' type, not from DoubleField.
        s = _MeanJourneySpeed.ToXmlValue()
        If s = "" Then
            StreamWriterIn.Write("<MeanJourneySpeed/>")
        Else
            StreamWriterIn.Write("<MeanJourneySpeed>" & s & "</MeanJourneySpeed>")
        End If

        s = _JourneyTimePerPCU.ToXmlValue()
        If s = "" Then
            StreamWriterIn.Write("<JourneyTimePerPCU/>")
        Else
            StreamWriterIn.Write("<JourneyTimePerPCU>" & s & "</JourneyTimePerPCU>")
        End If

        s = _RouteJourneyTime.ToXmlValue()
        If s = "" Then
            StreamWriterIn.Write("<RouteJourneyTime/>")
        Else
            StreamWriterIn.Write("<RouteJourneyTime>" & s & "</RouteJourneyTime>")
        End If

        'close node
        StreamWriterIn.WriteLine("</JourneyTimes>")

    End Sub

#End Region


#Region "Interface links"

    ''' <summary>
    ''' Returns the element fixed at construction; in a clone it is the same object as the source
    ''' record's schema.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
        Get
            Return schemaInfo
        End Get
    End Property

    ''' <summary>
    ''' Typed access to the owning ExitLinkResults; it is Nothing after Dispose.
    ''' </summary>
    Public ReadOnly Property Parent() As ExitLinkResults
        Get
            Return parentNode
        End Get
    End Property
    ''' <summary>
    ''' Private explicit implementation, so code using IHierarchyNode gets the same parent widened
    ''' to IModelObject, while code using the class gets the typed Parent.
    ''' </summary>
    Private ReadOnly Property Parent1() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Me.Parent
        End Get
    End Property

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' One handler for all five fields. It passes on the field itself as sender, not Me, so
    ''' listeners can tell which value changed.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _DistanceTravelled.DataChangedEvent, _TimeSpent.DataChangedEvent, _MeanJourneySpeed.DataChangedEvent, _JourneyTimePerPCU.DataChangedEvent, _RouteJourneyTime.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Read by IsDisposed and used to make a second Dispose call do nothing.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Once disposedValue is True, the whole block is skipped, so fields that are already
        ' Nothing are never dereferenced twice.
        If Not Me.disposedValue Then
            If disposing Then
                _DistanceTravelled.Dispose()
                ' Assigning Nothing to a WithEvents field also unhooks the Handles wiring from the
                ' old object, so a disposed field can no longer raise this record's event.
                _DistanceTravelled = Nothing
                _TimeSpent.Dispose()
                _TimeSpent = Nothing
                _MeanJourneySpeed.Dispose()
                _MeanJourneySpeed = Nothing
                _JourneyTimePerPCU.Dispose()
                _JourneyTimePerPCU = Nothing
                _RouteJourneyTime.Dispose()
                _RouteJourneyTime = Nothing
                parentNode = Nothing
            End If

        End If
        ' Set even when disposing is False, so a later Dispose(True) would not dispose the fields.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' True after either Dispose overload has run once.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return Me.disposedValue
        End Get
    End Property

#End Region

#Region "JourneyTimes child items used for the collection: ExitLinkJourneyTimesResults"

    'Allow access to properties
    <CollectionItem(True, False)>
    Public ReadOnly Property DistanceTravelled() As DoubleField Implements IResultsJourneyTimes.DistanceTravelled
        Get
            ' Returns Nothing after Dispose, so callers that hold the record must check IsDisposed
            ' first.
            Return _DistanceTravelled
        End Get
    End Property
    ''' <summary>
    ''' Declared WithEvents so that OnChildDataChanged's Handles clause follows whatever object this
    ''' variable holds.
    ''' </summary>
    Private WithEvents _DistanceTravelled As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property TimeSpent() As DoubleField Implements IResultsJourneyTimes.TimeSpent
        Get
            Return _TimeSpent
        End Get
    End Property
    Private WithEvents _TimeSpent As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property MeanJourneySpeed() As SpeedNode Implements IResultsJourneyTimes.MeanJourneySpeed
        Get
            Return _MeanJourneySpeed
        End Get
    End Property
    Private WithEvents _MeanJourneySpeed As SpeedNode

    <CollectionItem(True, False)>
    Public ReadOnly Property JourneyTimePerPCU() As DoubleField Implements IResultsJourneyTimes.JourneyTimePerPCU
        Get
            Return _JourneyTimePerPCU
        End Get
    End Property
    Private WithEvents _JourneyTimePerPCU As DoubleField

    ''' <summary>
    ''' Route journey time is the last of the five fields in every member's order.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property RouteJourneyTime() As DoubleField Implements IResultsJourneyTimes.RouteJourneyTime
        Get
            Return _RouteJourneyTime
        End Get
    End Property
    Private WithEvents _RouteJourneyTime As DoubleField

#End Region

End Class


''' <summary>
''' Flare results for a lane, held in six fields. As in ExitLinkJourneyTimesResults, the fields are Nothing
''' after Dispose.
''' </summary>
Public Class ExitLinkFlareResults
    Implements IDisposable, IModelObject, IResultsFlare

#Region "Privates"

    ''' <summary>
    ''' Same role as in the journey-times record: set by each constructor and cleared in Dispose.
    ''' </summary>
    Private parentNode As ExitLinkResults

    Private ReadOnly schemaInfo As SchemaElement

#End Region

#Region "Constructors (including make child list)"

    'Create a new object from scratch
    Public Sub New(parentIn As ExitLinkResults)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(parentIn As ExitLinkResults, SetDefaults As Boolean)
        'spec the parent
        parentNode = parentIn
        ' parentIn's schema must have a "Flare" child; this is read before the six fields are
        ' created.
        schemaInfo = parentNode.Schema.Children("Flare")
        'Create the properties
        _FlarePresent = New BoolDataItem(Me, "FlarePresent")
        ' FlarePresent and FlareComponents are BoolDataItem and MetaString rather than numeric
        ' nodes, so they load with ReadXml and write with WriteXml and GetXmlText, unlike the
        ' other four fields.
        _FlareComponents = New MetaString(Me, "FlareComponents")
        _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
        _MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
        _CalculatedCapacity = New FlowPcuNode(Me, "CalculatedCapacity")
        _PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")

        ' With SetDefaults False, all six fields stay as their constructors left them.
        If SetDefaults Then
            'Set their defaults
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlarePresent)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlareComponents)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedCapacity)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
        End If
    End Sub

    'Create a new object from an existing one
    Public Sub New(parentIn As ExitLinkResults, ByVal itemToClone As ExitLinkFlareResults)
        'spec the parent
        parentNode = parentIn
        'set the schema
        schemaInfo = itemToClone.Schema
        'Create the properties
        _FlarePresent = New BoolDataItem(Me, itemToClone._FlarePresent.Schema)
        ' As in the journey-times clone, each field takes the source field's schema, and values
        ' arrive only through AddChild.
        _FlareComponents = New MetaString(Me, itemToClone._FlareComponents.Schema)
        _DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        _MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        _CalculatedCapacity = New FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
        _PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)


    End Sub


    ''' <summary>
    ''' The copy is built with fields that have no values yet, then filled by AddChild, so the two
    ''' steps must stay in this order. parentIn must be a ExitLinkResults, or DirectCast throws.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' Both steps run on the new item; if the cast fails, no clone is created.
        Dim newItem As New ExitLinkFlareResults(DirectCast(parentIn, ExitLinkResults), Me)
        newItem.AddChild(Me)
        Return newItem
    End Function

    ''' <summary>
    ''' All six field values are overwritten from ItemToImport, which must be a ExitLinkFlareResults.
    ''' </summary>
    Public Sub AddChild(ByVal ItemToImport As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' Because the cast runs first, a wrong type fails before _FlarePresent is overwritten, and
        ' so does Nothing, on the first field access below.
        Dim newItemToImport As ExitLinkFlareResults = DirectCast(ItemToImport, ExitLinkFlareResults)
        _FlarePresent.CopyFrom(newItemToImport._FlarePresent)
        _FlareComponents.CopyFrom(newItemToImport._FlareComponents)
        _DegreeOfSaturation.CopyFrom(newItemToImport._DegreeOfSaturation)
        _MeanMaxQueue.CopyFrom(newItemToImport._MeanMaxQueue)
        _CalculatedCapacity.CopyFrom(newItemToImport._CalculatedCapacity)
        _PracticalReserveCapacity.CopyFrom(newItemToImport._PracticalReserveCapacity)
    End Sub
#End Region

#Region "Serialisation"

    ''' <summary>
    ''' Loads the six fields from same-named child elements of XmlNodeIn, and leaves unchanged any
    ''' field whose element is missing.
    ''' </summary>
    Public Sub WriteXml(ByVal XmlNodeIn As System.Xml.XmlNode) Implements IModelObject.WriteXml
        Dim Node As System.Xml.XmlNode

        'get items from node
        Node = XmlNodeIn.SelectSingleNode("FlarePresent")
        If Node IsNot Nothing Then
            ' The first two fields use ReadXml; the remaining four use LoadFromXml.
            _FlarePresent.ReadXml(Node)
        End If

        Node = XmlNodeIn.SelectSingleNode("FlareComponents")
        If Node IsNot Nothing Then
            _FlareComponents.ReadXml(Node)
        End If

        Node = XmlNodeIn.SelectSingleNode("DegreeOfSaturation")
        If Node IsNot Nothing Then
            _DegreeOfSaturation.LoadFromXml(Node)
        End If

        Node = XmlNodeIn.SelectSingleNode("MeanMaxQueue")
        If Node IsNot Nothing Then
            _MeanMaxQueue.LoadFromXml(Node)
        End If

        Node = XmlNodeIn.SelectSingleNode("CalculatedCapacity")
        If Node IsNot Nothing Then
            _CalculatedCapacity.LoadFromXml(Node)
        End If

        Node = XmlNodeIn.SelectSingleNode("PracticalReserveCapacity")
        If Node IsNot Nothing Then
            _PracticalReserveCapacity.LoadFromXml(Node)
        End If

    End Sub

    ''' <summary>
    ''' Produces the same layout as the journey-times output: header line, six child elements on one
    ''' line, then the closing line.
    ''' </summary>
    Public Sub WriteText(ByVal StreamWriterIn As System.IO.StreamWriter) Implements IModelObject.WriteText

        'if nothing to write then don't
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.schemaInfo) = False Then
            ' Nothing is written when the schema check fails, not even an empty element.
            Return
        End If

        'write header
        StreamWriterIn.WriteLine("<Flare>")

        'Write child items
        Dim s As String
        ' For a BoolDataItem, WriteXml returns the text to place between the tags; an empty string
        ' gives <FlarePresent/>.
        s = _FlarePresent.WriteXml()
        If s = "" Then
            StreamWriterIn.Write("<FlarePresent/>")
        Else
            StreamWriterIn.Write("<FlarePresent>" & s & "</FlarePresent>")
        End If

        ' MetaString supplies its text through GetXmlText; an empty result gives
        ' <FlareComponents/>.
        s = _FlareComponents.GetXmlText()
        If s = "" Then
            StreamWriterIn.Write("<FlareComponents/>")
        Else
            StreamWriterIn.Write("<FlareComponents>" & s & "</FlareComponents>")
        End If

        s = _DegreeOfSaturation.ToXmlValue()
        If s = "" Then
            StreamWriterIn.Write("<DegreeOfSaturation/>")
        Else
            StreamWriterIn.Write("<DegreeOfSaturation>" & s & "</DegreeOfSaturation>")
        End If

        ' ScalarNode and, below, FlowPcuNode each format their own text through ToXmlValue, with
        ' the same empty-string rule.
        s = _MeanMaxQueue.ToXmlValue()
        If s = "" Then
            StreamWriterIn.Write("<MeanMaxQueue/>")
        Else
            StreamWriterIn.Write("<MeanMaxQueue>" & s & "</MeanMaxQueue>")
        End If

        s = _CalculatedCapacity.ToXmlValue()
        If s = "" Then
            StreamWriterIn.Write("<CalculatedCapacity/>")
        Else
            StreamWriterIn.Write("<CalculatedCapacity>" & s & "</CalculatedCapacity>")
        End If

        s = _PracticalReserveCapacity.ToXmlValue()
        If s = "" Then
            StreamWriterIn.Write("<PracticalReserveCapacity/>")
        Else
            StreamWriterIn.Write("<PracticalReserveCapacity>" & s & "</PracticalReserveCapacity>")
        End If

        'close node
        StreamWriterIn.WriteLine("</Flare>")

    End Sub

#End Region


#Region "Interface links"

    Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
        Get
            Return schemaInfo
        End Get
    End Property

    Public ReadOnly Property Parent() As ExitLinkResults
        Get
            Return parentNode
        End Get
    End Property
    ''' <summary>
    ''' Widens the typed parent to IModelObject for callers that use IHierarchyNode.
    ''' </summary>
    Private ReadOnly Property Parent1() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Me.Parent
        End Get
    End Property

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Passes on the change events of all six fields, with the changed field as sender.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _FlarePresent.DataChangedEvent, _FlareComponents.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Guard against running the release twice; disposedValue is set below whether or not
        ' disposing is True.
        If Not Me.disposedValue Then
            If disposing Then
                _FlarePresent.Dispose()
                _FlarePresent = Nothing
                _FlareComponents.Dispose()
                _FlareComponents = Nothing
                _DegreeOfSaturation.Dispose()
                _DegreeOfSaturation = Nothing
                _MeanMaxQueue.Dispose()
                _MeanMaxQueue = Nothing
                _CalculatedCapacity.Dispose()
                _CalculatedCapacity = Nothing
                _PracticalReserveCapacity.Dispose()
                _PracticalReserveCapacity = Nothing
                ' Clearing the parent last leaves Parent returning Nothing once the record is
                ' disposed.
                parentNode = Nothing
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Reports whether Dispose has already run once.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return Me.disposedValue
        End Get
    End Property

#End Region

#Region "Flare child items used for the collection: ExitLinkFlareResults"

    'Allow access to properties
    <CollectionItem(True, False)>
    Public ReadOnly Property FlarePresent() As BoolDataItem Implements IResultsFlare.FlarePresent
        Get
            Return _FlarePresent
        End Get
    End Property
    ''' <summary>
    ''' WithEvents, so the Handles clause on OnChildDataChanged binds to whatever this holds, and
    ''' unbinds when it is set to Nothing.
    ''' </summary>
    Private WithEvents _FlarePresent As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property FlareComponents() As MetaString Implements IResultsFlare.FlareComponents
        Get
            Return _FlareComponents
        End Get
    End Property
    Private WithEvents _FlareComponents As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements IResultsFlare.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property
    Private WithEvents _DegreeOfSaturation As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements IResultsFlare.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property
    Private WithEvents _MeanMaxQueue As ScalarNode

    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedCapacity() As FlowPcuNode Implements IResultsFlare.CalculatedCapacity
        Get
            Return _CalculatedCapacity
        End Get
    End Property
    ''' <summary>
    ''' The capacity is a FlowPcuNode, a different node type from the DoubleField used for practical
    ''' reserve capacity below.
    ''' </summary>
    Private WithEvents _CalculatedCapacity As FlowPcuNode

    <CollectionItem(True, False)>
    Public ReadOnly Property PracticalReserveCapacity() As DoubleField Implements IResultsFlare.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property
    Private WithEvents _PracticalReserveCapacity As DoubleField

#End Region

End Class

End Namespace
