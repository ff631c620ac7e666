' Holds the stop and delay results of an entry link as fourteen child value nodes: nine
' DoubleField, one MetaString, one VehicleFlowItem and three NestedMeasureNode, grouped under the
' "StopsAndDelays" schema element of a parent EntryLinkResults. An instance is built either with
' defaults from the parent's schema or as a schema-only clone, then filled by WriteXml from an XML
' node or by AddChild copying another instance. WriteText emits the fields as an XML fragment to a
' stream. Merge chains the clone constructor and AddChild to produce a copy under a new parent.
' Every child's change event is re-raised through this node, and Dispose releases all children and
' the parent link, after which the fields are Nothing.
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
Public Class EntryLinkStopsAndDelays
    Implements IDisposable, IModelObject, IResultsStopsAndDelays

    ''' <summary>
    ''' Raised only from WrappedEvent, which passes the child's sender and arguments through
    ''' unchanged; nothing else in this class raises it.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Returns Nothing once Dispose(True) has run, because Dispose clears _Parent.
    ''' </summary>
    Public ReadOnly Property Parent As EntryLinkResults
        Get
            Return _Parent
        End Get
    End Property

    Private _Parent As EntryLinkResults

    ''' <summary>
    ''' Exposes the same parent reference as Parent, widened to IModelObject for hierarchy code that
    ''' does not know the concrete type.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Set once in each constructor: the default path takes the parent's "StopsAndDelays" child
    ''' schema, and the clone path reuses the very same schema reference as the source instance.
    ''' </summary>
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema

    ''' <summary>
    ''' Every private field is declared WithEvents, so the Handles clause on WrappedEvent follows
    ''' whatever object is currently assigned; setting a field to Nothing in Dispose also drops its
    ''' subscription.
    ''' </summary>
    Private WithEvents _MeanCruiseTimePerPCU As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property MeanCruiseTimePerPCU As DoubleField Implements IResultsStopsAndDelays.MeanCruiseTimePerPCU
        Get
            Return _MeanCruiseTimePerPCU
        End Get
    End Property

    ''' <summary>
    ''' The only MetaString field; it is loaded with ReadXml and written with GetXmlText, while
    ''' every other field uses LoadFromXml and ToXmlValue.
    ''' </summary>
    Private WithEvents _SignalledLoS As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property SignalledLoS As MetaString Implements IResultsStopsAndDelays.SignalledLoS
        Get
            Return _SignalledLoS
        End Get
    End Property

    ''' <summary>
    ''' The only VehicleFlowItem field, but it is initialised, copied, loaded and written through
    ''' the same calls as the DoubleField members.
    ''' </summary>
    Private WithEvents _MeanDelayPerPCU As VehicleFlowItem

    <CollectionItem(True, False)>
    Public ReadOnly Property MeanDelayPerPCU As VehicleFlowItem Implements IResultsStopsAndDelays.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property

    ''' <summary>
    ''' The three NestedMeasureNode fields are still created, copied by AddChild, loaded, written
    ''' and disposed exactly like the other fields.
    ''' </summary>
    Private WithEvents _UniformDelay As NestedMeasureNode

    <CollectionItem(True, False)>
    Public ReadOnly Property UniformDelay As NestedMeasureNode Implements IResultsStopsAndDelays.UniformDelay
        Get
            Return _UniformDelay
        End Get
    End Property

    Private WithEvents _RandomPlusOversatDelay As NestedMeasureNode

    <CollectionItem(True, False)>
    Public ReadOnly Property RandomPlusOversatDelay As NestedMeasureNode Implements IResultsStopsAndDelays.RandomPlusOversatDelay
        Get
            Return _RandomPlusOversatDelay
        End Get
    End Property

    Private WithEvents _TotalDelay As NestedMeasureNode

    <CollectionItem(True, False)>
    Public ReadOnly Property TotalDelay As NestedMeasureNode Implements IResultsStopsAndDelays.TotalDelay
        Get
            Return _TotalDelay
        End Get
    End Property

    Private WithEvents _UnweightedCostOfDelay As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property UnweightedCostOfDelay As DoubleField Implements IResultsStopsAndDelays.UnweightedCostOfDelay
        Get
            Return _UnweightedCostOfDelay
        End Get
    End Property

    Private WithEvents _WeightedCostOfDelay As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfDelay As DoubleField Implements IResultsStopsAndDelays.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property

    Private WithEvents _MeanStopsPerPCU As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property MeanStopsPerPCU As DoubleField Implements IResultsStopsAndDelays.MeanStopsPerPCU
        Get
            Return _MeanStopsPerPCU
        End Get
    End Property

    Private WithEvents _UniformStops As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property UniformStops As DoubleField Implements IResultsStopsAndDelays.UniformStops
        Get
            Return _UniformStops
        End Get
    End Property

    Private WithEvents _RandomStops As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property RandomStops As DoubleField Implements IResultsStopsAndDelays.RandomStops
        Get
            Return _RandomStops
        End Get
    End Property

    Private WithEvents _TotalStops As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property TotalStops As DoubleField Implements IResultsStopsAndDelays.TotalStops
        Get
            Return _TotalStops
        End Get
    End Property

    Private WithEvents _UnweightedCostOfStops As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property UnweightedCostOfStops As DoubleField Implements IResultsStopsAndDelays.UnweightedCostOfStops
        Get
            Return _UnweightedCostOfStops
        End Get
    End Property

    Private WithEvents _WeightedCostOfStops As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfStops As DoubleField Implements IResultsStopsAndDelays.WeightedCostOfStops
        Get
            Return _WeightedCostOfStops
        End Get
    End Property

    ''' <summary>
    ''' Chains to the main constructor with SetDefaults True, so a plain construction always gets
    ''' initialised field values.
    ''' </summary>
    Sub New(ByVal parentIn As EntryLinkResults)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(parentIn As EntryLinkResults, SetDefaults As Boolean)
        ' _Parent must be set first because the next line reads the parent's schema; a Nothing
        ' parentIn makes that line throw NullReferenceException.
        _Parent = parentIn

        Schema = _Parent.Schema.Children("StopsAndDelays")

        ' Each child is created with Me as owner and an element name; these names match the
        ' elements WriteXml looks up and WriteText writes, so renaming one means changing all
        ' three places.
        _MeanCruiseTimePerPCU = New DoubleField(Me, "MeanCruiseTimePerPCU")

        _SignalledLoS = New MetaString(Me, "SignalledLoS")

        _MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU")

        _UniformDelay = New NestedMeasureNode(Me, "UniformDelay")

        _RandomPlusOversatDelay = New NestedMeasureNode(Me, "RandomPlusOversatDelay")

        _TotalDelay = New NestedMeasureNode(Me, "TotalDelay")

        _UnweightedCostOfDelay = New DoubleField(Me, "UnweightedCostOfDelay")

        _WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")

        _MeanStopsPerPCU = New DoubleField(Me, "MeanStopsPerPCU")

        _UniformStops = New DoubleField(Me, "UniformStops")

        _RandomStops = New DoubleField(Me, "RandomStops")

        _TotalStops = New DoubleField(Me, "TotalStops")

        _UnweightedCostOfStops = New DoubleField(Me, "UnweightedCostOfStops")

        _WeightedCostOfStops = New DoubleField(Me, "WeightedCostOfStops")

        ' Only the DoubleField, MetaString and VehicleFlowItem fields are passed to InitializeFieldValue.
        ' UniformDelay, RandomPlusOversatDelay and TotalDelay are not passed here.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanCruiseTimePerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_SignalledLoS)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UnweightedCostOfDelay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanStopsPerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UniformStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_RandomStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UnweightedCostOfStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfStops)
        End If

    End Sub

    ''' <summary>
    ''' Builds an empty twin of itemToClone: only the node schema and each field's schema are taken
    ''' from it, and no values are copied or defaulted, so callers such as Merge must follow up with
    ''' AddChild.
    ''' </summary>
    Public Sub New(parentIn As EntryLinkResults, itemToClone As EntryLinkStopsAndDelays)
        _Parent = parentIn

        ' Shares the source's Schema reference rather than looking it up under parentIn, so the
        ' clone keeps the source's schema even if the new parent's schema differs.
        Schema = itemToClone.Schema

        _MeanCruiseTimePerPCU = New DoubleField(Me, itemToClone._MeanCruiseTimePerPCU.Schema)

        _SignalledLoS = New MetaString(Me, itemToClone._SignalledLoS.Schema)

        _MeanDelayPerPCU = New VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)

        _UniformDelay = New NestedMeasureNode(Me, itemToClone._UniformDelay.Schema)

        _RandomPlusOversatDelay = New NestedMeasureNode(Me, itemToClone._RandomPlusOversatDelay.Schema)

        _TotalDelay = New NestedMeasureNode(Me, itemToClone._TotalDelay.Schema)

        _UnweightedCostOfDelay = New DoubleField(Me, itemToClone._UnweightedCostOfDelay.Schema)

        _WeightedCostOfDelay = New DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)

        _MeanStopsPerPCU = New DoubleField(Me, itemToClone._MeanStopsPerPCU.Schema)

        _UniformStops = New DoubleField(Me, itemToClone._UniformStops.Schema)

        _RandomStops = New DoubleField(Me, itemToClone._RandomStops.Schema)

        _TotalStops = New DoubleField(Me, itemToClone._TotalStops.Schema)

        _UnweightedCostOfStops = New DoubleField(Me, itemToClone._UnweightedCostOfStops.Schema)

        _WeightedCostOfStops = New DoubleField(Me, itemToClone._WeightedCostOfStops.Schema)

    End Sub

    ''' <summary>
    ''' Set by Dispose(disposing) whether or not child objects were released; read through
    ''' IsDisposed.
    ''' </summary>
    Private _IsDisposed As Boolean

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Standard dispose pattern: with disposing True it disposes all fourteen children, nulls each
    ''' field and clears _Parent; afterwards AddChild, WriteXml and WriteText would fail with
    ''' NullReferenceException on the nulled fields.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The guard makes a second call a no-op, so children are never disposed twice.
        If Not Me._IsDisposed Then
            ' With disposing False no child is touched, yet the object is still marked disposed.
            If disposing Then
                _MeanCruiseTimePerPCU.Dispose()
                _MeanCruiseTimePerPCU = Nothing

                _SignalledLoS.Dispose()
                _SignalledLoS = Nothing

                _MeanDelayPerPCU.Dispose()
                _MeanDelayPerPCU = Nothing

                _UniformDelay.Dispose()
                _UniformDelay = Nothing

                _RandomPlusOversatDelay.Dispose()
                _RandomPlusOversatDelay = Nothing

                _TotalDelay.Dispose()
                _TotalDelay = Nothing

                _UnweightedCostOfDelay.Dispose()
                _UnweightedCostOfDelay = Nothing

                _WeightedCostOfDelay.Dispose()
                _WeightedCostOfDelay = Nothing

                _MeanStopsPerPCU.Dispose()
                _MeanStopsPerPCU = Nothing

                _UniformStops.Dispose()
                _UniformStops = Nothing

                _RandomStops.Dispose()
                _RandomStops = Nothing

                _TotalStops.Dispose()
                _TotalStops = Nothing

                _UnweightedCostOfStops.Dispose()
                _UnweightedCostOfStops = Nothing

                _WeightedCostOfStops.Dispose()
                _WeightedCostOfStops = Nothing

                ' Cleared after the children so both Parent properties report Nothing once
                ' disposal finishes.
                _Parent = Nothing

            End If

            ' Note that this is not thread safe.
        End If
        Me._IsDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs the full release path before finalization is suppressed.
        Dispose(True)
        ' This object will be cleaned up by the Dispose method.
        ' Therefore, you should call GC.SupressFinalize to
        ' take this object off the finalization queue 
        ' and prevent finalization code for this object
        ' from executing a second time.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The clone constructor copies only schemas, so it must run before AddChild copies the values.
    ''' parentIn must be a EntryLinkResults, otherwise the constructor call fails with
    ''' InvalidCastException.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' parentIn is passed straight to the EntryLinkResults constructor parameter; the new node
        ' gets this node's schemas but no values yet.
        Dim newItem As New EntryLinkStopsAndDelays(parentIn, Me)

        ' Copies every field value from this instance into the new one; Me itself is left
        ' unchanged and still attached to its own parent.
        newItem.AddChild(Me)

        ' The caller owns the returned node and is responsible for disposing it.
        Return newItem
    End Function

    Public Sub AddChild(item As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' Any item that is not a EntryLinkStopsAndDelays fails this conversion with InvalidCastException.
        ' Each field's value is overwritten from the item, so nothing is appended.
        Dim newItem As EntryLinkStopsAndDelays = item

        ' Each of the fourteen fields, including the three NestedMeasureNode fields left out of
        ' InitializeFieldValue, is copied by its own CopyFrom; passing Me copies every field onto
        ' itself.
        _MeanCruiseTimePerPCU.CopyFrom(newItem._MeanCruiseTimePerPCU)

        _SignalledLoS.CopyFrom(newItem._SignalledLoS)

        _MeanDelayPerPCU.CopyFrom(newItem._MeanDelayPerPCU)

        _UniformDelay.CopyFrom(newItem._UniformDelay)

        _RandomPlusOversatDelay.CopyFrom(newItem._RandomPlusOversatDelay)

        _TotalDelay.CopyFrom(newItem._TotalDelay)

        _UnweightedCostOfDelay.CopyFrom(newItem._UnweightedCostOfDelay)

        _WeightedCostOfDelay.CopyFrom(newItem._WeightedCostOfDelay)

        _MeanStopsPerPCU.CopyFrom(newItem._MeanStopsPerPCU)

        _UniformStops.CopyFrom(newItem._UniformStops)

        _RandomStops.CopyFrom(newItem._RandomStops)

        _TotalStops.CopyFrom(newItem._TotalStops)

        _UnweightedCostOfStops.CopyFrom(newItem._UnweightedCostOfStops)

        _WeightedCostOfStops.CopyFrom(newItem._WeightedCostOfStops)

    End Sub

    ''' <summary>
    ''' Despite its name this loads values: each field is filled from the direct child element of
    ''' xmlNode with the same name, and a missing child leaves that field as it was. For example a
    ''' node holding only a TotalStops element updates _TotalStops and keeps the other thirteen
    ''' values or defaults.
    ''' </summary>
    Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml
        ' A bare name in SelectSingleNode is a relative XPath, so only direct children match and
        ' the first of any duplicates is used.
        Dim xmlNode_MeanCruiseTimePerPCU As XmlNode = xmlNode.SelectSingleNode("MeanCruiseTimePerPCU")
        If Not xmlNode_MeanCruiseTimePerPCU Is Nothing Then
            _MeanCruiseTimePerPCU.LoadFromXml(xmlNode_MeanCruiseTimePerPCU)
        End If

        Dim xmlNode_SignalledLoS As XmlNode = xmlNode.SelectSingleNode("SignalledLoS")
        If Not xmlNode_SignalledLoS Is Nothing Then
            ' SignalledLoS is read through ReadXml, the MetaString counterpart of LoadFromXml.
            _SignalledLoS.ReadXml(xmlNode_SignalledLoS)
        End If

        Dim xmlNode_MeanDelayPerPCU As XmlNode = xmlNode.SelectSingleNode("MeanDelayPerPCU")
        If Not xmlNode_MeanDelayPerPCU Is Nothing Then
            _MeanDelayPerPCU.LoadFromXml(xmlNode_MeanDelayPerPCU)
        End If

        Dim xmlNode_UniformDelay As XmlNode = xmlNode.SelectSingleNode("UniformDelay")
        If Not xmlNode_UniformDelay Is Nothing Then
            _UniformDelay.LoadFromXml(xmlNode_UniformDelay)
        End If

        Dim xmlNode_RandomPlusOversatDelay As XmlNode = xmlNode.SelectSingleNode("RandomPlusOversatDelay")
        If Not xmlNode_RandomPlusOversatDelay Is Nothing Then
            _RandomPlusOversatDelay.LoadFromXml(xmlNode_RandomPlusOversatDelay)
        End If

        Dim xmlNode_TotalDelay As XmlNode = xmlNode.SelectSingleNode("TotalDelay")
        If Not xmlNode_TotalDelay Is Nothing Then
            _TotalDelay.LoadFromXml(xmlNode_TotalDelay)
        End If

        Dim xmlNode_UnweightedCostOfDelay As XmlNode = xmlNode.SelectSingleNode("UnweightedCostOfDelay")
        If Not xmlNode_UnweightedCostOfDelay Is Nothing Then
            _UnweightedCostOfDelay.LoadFromXml(xmlNode_UnweightedCostOfDelay)
        End If

        Dim xmlNode_WeightedCostOfDelay As XmlNode = xmlNode.SelectSingleNode("WeightedCostOfDelay")
        If Not xmlNode_WeightedCostOfDelay Is Nothing Then
            _WeightedCostOfDelay.LoadFromXml(xmlNode_WeightedCostOfDelay)
        End If

        Dim xmlNode_MeanStopsPerPCU As XmlNode = xmlNode.SelectSingleNode("MeanStopsPerPCU")
        If Not xmlNode_MeanStopsPerPCU Is Nothing Then
            _MeanStopsPerPCU.LoadFromXml(xmlNode_MeanStopsPerPCU)
        End If

        Dim xmlNode_UniformStops As XmlNode = xmlNode.SelectSingleNode("UniformStops")
        If Not xmlNode_UniformStops Is Nothing Then
            _UniformStops.LoadFromXml(xmlNode_UniformStops)
        End If

        Dim xmlNode_RandomStops As XmlNode = xmlNode.SelectSingleNode("RandomStops")
        If Not xmlNode_RandomStops Is Nothing Then
            _RandomStops.LoadFromXml(xmlNode_RandomStops)
        End If

        Dim xmlNode_TotalStops As XmlNode = xmlNode.SelectSingleNode("TotalStops")
        If Not xmlNode_TotalStops Is Nothing Then
            _TotalStops.LoadFromXml(xmlNode_TotalStops)
        End If

        Dim xmlNode_UnweightedCostOfStops As XmlNode = xmlNode.SelectSingleNode("UnweightedCostOfStops")
        If Not xmlNode_UnweightedCostOfStops Is Nothing Then
            _UnweightedCostOfStops.LoadFromXml(xmlNode_UnweightedCostOfStops)
        End If

        Dim xmlNode_WeightedCostOfStops As XmlNode = xmlNode.SelectSingleNode("WeightedCostOfStops")
        If Not xmlNode_WeightedCostOfStops Is Nothing Then
            _WeightedCostOfStops.LoadFromXml(xmlNode_WeightedCostOfStops)
        End If

    End Sub

    ''' <summary>
    ''' Writes one StopsAndDelays element holding all fourteen fields in a fixed order; each field's
    ''' string is inserted between its tags as returned.
    ''' </summary>
    Public Sub WriteText(streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
        ' When the schema is not permitted nothing at all is written, not even the wrapper tags.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then

            ' Only the opening and closing tags end with a line break; the field elements are
            ' written with Write, so they all share one line between them.
            streamWriter.WriteLine("<StopsAndDelays>")

            Dim tempStr As String

            ' An empty value becomes a self-closing tag; for example, if ToXmlValue returned
            ' "12.5" the output would be <MeanCruiseTimePerPCU>12.5</MeanCruiseTimePerPCU>, and ""
            ' gives <MeanCruiseTimePerPCU/>.
            tempStr = _MeanCruiseTimePerPCU.ToXmlValue()
            If tempStr = "" Then
                streamWriter.Write("<MeanCruiseTimePerPCU/>")
            Else
                streamWriter.Write("<MeanCruiseTimePerPCU>" & tempStr & "</MeanCruiseTimePerPCU>")
            End If


            ' SignalledLoS is converted with GetXmlText instead of ToXmlValue, matching its use of
            ' ReadXml when loading.
            tempStr = _SignalledLoS.GetXmlText()
            If tempStr = "" Then
                streamWriter.Write("<SignalledLoS/>")
            Else
                streamWriter.Write("<SignalledLoS>" & tempStr & "</SignalledLoS>")
            End If


            tempStr = _MeanDelayPerPCU.ToXmlValue()
            If tempStr = "" Then
                streamWriter.Write("<MeanDelayPerPCU/>")
            Else
                streamWriter.Write("<MeanDelayPerPCU>" & tempStr & "</MeanDelayPerPCU>")
            End If


            ' The NestedMeasureNode fields follow the same empty-or-wrapped rule as the plain
            ' fields.
            tempStr = _UniformDelay.ToXmlValue()
            If tempStr = "" Then
                streamWriter.Write("<UniformDelay/>")
            Else
                streamWriter.Write("<UniformDelay>" & tempStr & "</UniformDelay>")
            End If


            tempStr = _RandomPlusOversatDelay.ToXmlValue()
            If tempStr = "" Then
                streamWriter.Write("<RandomPlusOversatDelay/>")
            Else
                streamWriter.Write("<RandomPlusOversatDelay>" & tempStr & "</RandomPlusOversatDelay>")
            End If


            tempStr = _TotalDelay.ToXmlValue()
            If tempStr = "" Then
                streamWriter.Write("<TotalDelay/>")
            Else
                streamWriter.Write("<TotalDelay>" & tempStr & "</TotalDelay>")
            End If


            tempStr = _UnweightedCostOfDelay.ToXmlValue()
            If tempStr = "" Then
                streamWriter.Write("<UnweightedCostOfDelay/>")
            Else
                streamWriter.Write("<UnweightedCostOfDelay>" & tempStr & "</UnweightedCostOfDelay>")
            End If


            tempStr = _WeightedCostOfDelay.ToXmlValue()
            If tempStr = "" Then
                streamWriter.Write("<WeightedCostOfDelay/>")
            Else
                streamWriter.Write("<WeightedCostOfDelay>" & tempStr & "</WeightedCostOfDelay>")
            End If


            tempStr = _MeanStopsPerPCU.ToXmlValue()
            If tempStr = "" Then
                streamWriter.Write("<MeanStopsPerPCU/>")
            Else
                streamWriter.Write("<MeanStopsPerPCU>" & tempStr & "</MeanStopsPerPCU>")
            End If


            tempStr = _UniformStops.ToXmlValue()
            If tempStr = "" Then
                streamWriter.Write("<UniformStops/>")
            Else
                streamWriter.Write("<UniformStops>" & tempStr & "</UniformStops>")
            End If


            tempStr = _RandomStops.ToXmlValue()
            If tempStr = "" Then
                streamWriter.Write("<RandomStops/>")
            Else
                streamWriter.Write("<RandomStops>" & tempStr & "</RandomStops>")
            End If


            tempStr = _TotalStops.ToXmlValue()
            If tempStr = "" Then
                streamWriter.Write("<TotalStops/>")
            Else
                streamWriter.Write("<TotalStops>" & tempStr & "</TotalStops>")
            End If


            tempStr = _UnweightedCostOfStops.ToXmlValue()
            If tempStr = "" Then
                streamWriter.Write("<UnweightedCostOfStops/>")
            Else
                streamWriter.Write("<UnweightedCostOfStops>" & tempStr & "</UnweightedCostOfStops>")
            End If


            tempStr = _WeightedCostOfStops.ToXmlValue()
            If tempStr = "" Then
                streamWriter.Write("<WeightedCostOfStops/>")
            Else
                streamWriter.Write("<WeightedCostOfStops>" & tempStr & "</WeightedCostOfStops>")
            End If


            ' Closes the wrapper and ends the line so the next element written to the stream
            ' starts on a new line.
            streamWriter.WriteLine("</StopsAndDelays>")

        End If

    End Sub

    ''' <summary>
    ''' One handler serves all fourteen fields via the Handles list; any field added to the class
    ''' must also be added here, or its changes will not propagate.
    ''' </summary>
    Private Sub WrappedEvent(ByVal sender As IHierarchyNode, ByVal Args As IDataChangeArgs) Handles _MeanCruiseTimePerPCU.DataChangedEvent, _SignalledLoS.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _UniformDelay.DataChangedEvent, _RandomPlusOversatDelay.DataChangedEvent, _TotalDelay.DataChangedEvent, _UnweightedCostOfDelay.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _MeanStopsPerPCU.DataChangedEvent, _UniformStops.DataChangedEvent, _RandomStops.DataChangedEvent, _TotalStops.DataChangedEvent, _UnweightedCostOfStops.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent

        ' Forwards the original sender, so listeners see the child field that changed rather than
        ' this node, and can reach this node through the child's parent.
        RaiseEvent DataChangedEvent(sender, Args)

    End Sub

End Class
End Namespace
