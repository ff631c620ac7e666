' Holds one set of stop and delay results under a BusResults parent, with each value kept in a
' field object owned by this instance. The constructors build the fields either by element name
' under the parent's "StopsAndDelays" schema child or from another instance's field schemas. Merge
' pairs the cloning constructor with AddChild to produce a copy that carries the values. WriteXml
' loads the fields from child elements of an XML node, and WriteText emits them as one
' StopsAndDelays element. Change events from all fourteen fields pass through a single handler and
' are re-raised as this object's DataChangedEvent.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
    ''' <summary>
    ''' Every public property returns the same field object for the life of the instance, until
    ''' Dispose replaces it with Nothing, so callers that hold a field reference see later loads and
    ''' copies made through this object.
    ''' </summary>
    Public Class StopsAndDelaysResults
        Implements IDisposable
        Implements IModelObject
        Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays

        ''' <summary>
        ''' Raised only by the relay handler at the end of the class, which passes on the field that
        ''' changed as Item, so listeners learn which value changed rather than just that this
        ''' object did.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Set once by each constructor and cleared by Dispose(True); after that, Parent and the
        ''' hierarchy Parent both return Nothing.
        ''' </summary>
        Dim _Parent As BusResults
        Public ReadOnly Property Parent() As BusResults
            Get
                Parent = _Parent
            End Get
        End Property

        ''' <summary>
        ''' Returns the same parent typed as IModelObject, so code that walks the hierarchy can
        ''' climb from here without knowing about BusResults.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' WriteText passes this element to PermittedTrafficChecker to decide whether the block is
        ''' written at all.
        ''' </summary>
        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get

                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' The first constructor finds this element under the parent's schema by the name
        ''' "StopsAndDelays". The clone constructor takes the source's element instead of looking it
        ''' up under the new parent.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

        ''' <summary>
        ''' Each field is declared WithEvents so that the Handles list on the relay handler can
        ''' subscribe to it; assigning a new object or Nothing to the variable moves or drops that
        ''' subscription automatically.
        ''' </summary>
        Private WithEvents _MeanCruiseTimePerPCU As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property MeanCruiseTimePerPCU() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanCruiseTimePerPCU
            Get
                Return _MeanCruiseTimePerPCU
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other thirteen fields, this one is a MetaString, which is loaded with ReadXml
        ''' and written with GetXmlText instead of LoadFromXml and ToXmlValue.
        ''' </summary>
        Private WithEvents _SignalledLoS As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)>
        Public ReadOnly Property SignalledLoS() As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.SignalledLoS
            Get
                Return _SignalledLoS
            End Get
        End Property

        ''' <summary>
        ''' The only VehicleFlowItem here; it is loaded and written through the same LoadFromXml and
        ''' ToXmlValue calls as the DoubleFields.
        ''' </summary>
        Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
        <CollectionItem(True, False)>
        Public ReadOnly Property MeanDelayPerPCU() As VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanDelayPerPCU
            Get
                Return _MeanDelayPerPCU
            End Get
        End Property

        ''' <summary>
        ''' This field and the next two are NestedMeasureNodes, and they are the only fields the
        ''' defaults block in the constructor leaves out, so they keep whatever state their own
        ''' constructor gives them.
        ''' </summary>
        Private WithEvents _UniformDelay As NestedMeasureNode
        <CollectionItem(True, False)>
        Public ReadOnly Property UniformDelay() As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformDelay
            Get
                Return _UniformDelay
            End Get
        End Property

        Private WithEvents _RandomPlusOversatDelay As NestedMeasureNode
        <CollectionItem(True, False)>
        Public ReadOnly Property RandomPlusOversatDelay() As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomPlusOversatDelay
            Get
                Return _RandomPlusOversatDelay
            End Get
        End Property

        Private WithEvents _TotalDelay As NestedMeasureNode
        <CollectionItem(True, False)>
        Public ReadOnly Property TotalDelay() As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalDelay
            Get
                Return _TotalDelay
            End Get
        End Property

        Private WithEvents _UnweightedCostOfDelay As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property UnweightedCostOfDelay() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfDelay
            Get
                Return _UnweightedCostOfDelay
            End Get
        End Property

        Private WithEvents _WeightedCostOfDelay As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfDelay() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfDelay
            Get
                Return _WeightedCostOfDelay
            End Get
        End Property

        Private WithEvents _MeanStopsPerPCU As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property MeanStopsPerPCU() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanStopsPerPCU
            Get
                Return _MeanStopsPerPCU
            End Get
        End Property

        Private WithEvents _UniformStops As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property UniformStops() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformStops
            Get
                Return _UniformStops
            End Get
        End Property

        Private WithEvents _RandomStops As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property RandomStops() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomStops
            Get
                Return _RandomStops
            End Get
        End Property

        Private WithEvents _TotalStops As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property TotalStops() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalStops
            Get
                Return _TotalStops
            End Get
        End Property

        Private WithEvents _UnweightedCostOfStops As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property UnweightedCostOfStops() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfStops
            Get
                Return _UnweightedCostOfStops
            End Get
        End Property

        Private WithEvents _WeightedCostOfStops As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfStops() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfStops
            Get
                Return _WeightedCostOfStops
            End Get
        End Property


        ''' <summary>
        ''' Always asks for defaults, so eleven of the fourteen fields are initialized.
        ''' </summary>
        Public Sub New(parentIn As BusResults)
            Me.New(parentIn, True)
        End Sub


        ''' <summary>
        ''' parentIn must not be Nothing, and its schema must have a "StopsAndDelays" child. Each
        ''' field gets this instance as owner plus a name, and each name matches the element name
        ''' that WriteXml looks up and WriteText emits.
        ''' </summary>
        Public Sub New(parentIn As BusResults, SetDefaults As Boolean)
            _Parent = parentIn

            ' Resolved from the parent's schema, so the parent's schema must already be set when
            ' this constructor runs.
            _Schema = _Parent.Schema.Children("StopsAndDelays")

            _MeanCruiseTimePerPCU = New DoubleField(Me, "MeanCruiseTimePerPCU")
            _SignalledLoS = New Framework.DataModel.Types.MetaString(Me, "SignalledLoS")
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

            ' With False, no field is initialized here, which suits callers that fill every field
            ' straight afterwards from XML or through AddChild.
            If SetDefaults Then
                ' Initializes eleven fields; UniformDelay, RandomPlusOversatDelay and TotalDelay
                ' are not in this list.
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
        ''' Builds new field objects from the source's per-field schemas but copies no values; Merge
        ''' follows this with AddChild to bring the values across. itemToClone must not be disposed,
        ''' because Dispose sets its fields to Nothing and reading their Schema would then throw a
        ''' NullReferenceException.
        ''' </summary>
        Public Sub New(parentIn As BusResults, itemToClone As StopsAndDelaysResults)
            _Parent = parentIn
            _Schema = itemToClone.Schema
            _MeanCruiseTimePerPCU = New DoubleField(Me, itemToClone._MeanCruiseTimePerPCU.Schema)
            _SignalledLoS = New Framework.DataModel.Types.MetaString(Me, itemToClone._SignalledLoS.Schema)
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
        ''' Set by Dispose and never reset.
        ''' </summary>
        Private _IsDisposed As Boolean
        ''' <summary>
        ''' Part of IModelObject, so other model code can test for a disposed node before using its
        ''' fields.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                IsDisposed = _IsDisposed
            End Get
        End Property


        ''' <summary>
        ''' A second call skips the release block because of the _IsDisposed check. The flag is set
        ''' even when disposing is False, so a later Dispose(True) will not release the fields.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(disposing As Boolean)
            If Not _IsDisposed Then
                If disposing Then
                    _MeanCruiseTimePerPCU.Dispose()
                    ' Setting a WithEvents field to Nothing also unhooks the relay handler, so a
                    ' disposed field can no longer raise this object's DataChangedEvent.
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
                    ' Dropping the parent last breaks the reference up the hierarchy once every
                    ' child field has been released.
                    _Parent = Nothing
                End If
            End If
            _IsDisposed = True

        End Sub


        ''' <summary>
        ''' Public entry that releases the fields. SuppressFinalize tells the runtime that no
        ''' finalizer call is needed for this object.
        ''' </summary>
        Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' parentIn must be a BusResults, or CType throws InvalidCastException. For example,
        ''' merging into parent P returns a new instance whose Parent is P and whose field objects
        ''' are distinct from this one's but hold copied values, and this instance is left
        ''' unchanged.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentResults As BusResults = CType(parentIn, BusResults)
            Dim clone As New StopsAndDelaysResults(parentResults, Me)
            ' The new instance copies values from this one, which reverses the usual role of
            ' AddChild, where a node takes in the item passed to it.
            clone.AddChild(Me)
            Return clone
        End Function

        ''' <summary>
        ''' Overwrites rather than appends: each of the fourteen fields takes the matching field's
        ''' value from item through CopyFrom. item must be a StopsAndDelaysResults or the cast
        ''' throws, and it must not be disposed, since its fields would be Nothing.
        ''' </summary>
        Public Sub AddChild(ByVal item As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim source As StopsAndDelaysResults = CType(item, StopsAndDelaysResults)
            _MeanCruiseTimePerPCU.CopyFrom(source._MeanCruiseTimePerPCU)
            _SignalledLoS.CopyFrom(source._SignalledLoS)
            _MeanDelayPerPCU.CopyFrom(source._MeanDelayPerPCU)
            _UniformDelay.CopyFrom(source._UniformDelay)
            _RandomPlusOversatDelay.CopyFrom(source._RandomPlusOversatDelay)
            _TotalDelay.CopyFrom(source._TotalDelay)
            _UnweightedCostOfDelay.CopyFrom(source._UnweightedCostOfDelay)
            _WeightedCostOfDelay.CopyFrom(source._WeightedCostOfDelay)
            _MeanStopsPerPCU.CopyFrom(source._MeanStopsPerPCU)
            _UniformStops.CopyFrom(source._UniformStops)
            _RandomStops.CopyFrom(source._RandomStops)
            _TotalStops.CopyFrom(source._TotalStops)
            _UnweightedCostOfStops.CopyFrom(source._UnweightedCostOfStops)
            _WeightedCostOfStops.CopyFrom(source._WeightedCostOfStops)
        End Sub

        ''' <summary>
        ''' Loads rather than writes. For each field it uses SelectSingleNode to find a child
        ''' element of the same name relative to the given node, so element order in the XML does
        ''' not matter. A missing element leaves that field unchanged, so a partial document updates
        ''' only the fields it contains.
        ''' </summary>
        Public Sub WriteXml(ByVal XmlNode As XmlNode) Implements IModelObject.WriteXml
            Dim meanCruiseTimeNode As XmlNode = XmlNode.SelectSingleNode("MeanCruiseTimePerPCU")
            If meanCruiseTimeNode IsNot Nothing Then
                _MeanCruiseTimePerPCU.LoadFromXml(meanCruiseTimeNode)
            End If
            Dim signalledLoSNode As XmlNode = XmlNode.SelectSingleNode("SignalledLoS")
            If signalledLoSNode IsNot Nothing Then
                ' SignalledLoS is the only field read through ReadXml; each other field uses
                ' LoadFromXml.
                _SignalledLoS.ReadXml(signalledLoSNode)
            End If
            Dim meanDelayNode As XmlNode = XmlNode.SelectSingleNode("MeanDelayPerPCU")
            If meanDelayNode IsNot Nothing Then
                _MeanDelayPerPCU.LoadFromXml(meanDelayNode)
            End If
            Dim uniformDelayNode As XmlNode = XmlNode.SelectSingleNode("UniformDelay")
            If uniformDelayNode IsNot Nothing Then
                _UniformDelay.LoadFromXml(uniformDelayNode)
            End If
            Dim randomPlusOversatDelayNode As XmlNode = XmlNode.SelectSingleNode("RandomPlusOversatDelay")
            If randomPlusOversatDelayNode IsNot Nothing Then
                _RandomPlusOversatDelay.LoadFromXml(randomPlusOversatDelayNode)
            End If
            Dim totalDelayNode As XmlNode = XmlNode.SelectSingleNode("TotalDelay")
            If totalDelayNode IsNot Nothing Then
                _TotalDelay.LoadFromXml(totalDelayNode)
            End If
            Dim unweightedCostOfDelayNode As XmlNode = XmlNode.SelectSingleNode("UnweightedCostOfDelay")
            If unweightedCostOfDelayNode IsNot Nothing Then
                _UnweightedCostOfDelay.LoadFromXml(unweightedCostOfDelayNode)
            End If
            Dim weightedCostOfDelayNode As XmlNode = XmlNode.SelectSingleNode("WeightedCostOfDelay")
            If weightedCostOfDelayNode IsNot Nothing Then
                _WeightedCostOfDelay.LoadFromXml(weightedCostOfDelayNode)
            End If
            Dim meanStopsNode As XmlNode = XmlNode.SelectSingleNode("MeanStopsPerPCU")
            If meanStopsNode IsNot Nothing Then
                _MeanStopsPerPCU.LoadFromXml(meanStopsNode)
            End If
            Dim uniformStopsNode As XmlNode = XmlNode.SelectSingleNode("UniformStops")
            If uniformStopsNode IsNot Nothing Then
                _UniformStops.LoadFromXml(uniformStopsNode)
            End If
            Dim randomStopsNode As XmlNode = XmlNode.SelectSingleNode("RandomStops")
            If randomStopsNode IsNot Nothing Then
                _RandomStops.LoadFromXml(randomStopsNode)
            End If
            Dim totalStopsNode As XmlNode = XmlNode.SelectSingleNode("TotalStops")
            If totalStopsNode IsNot Nothing Then
                _TotalStops.LoadFromXml(totalStopsNode)
            End If
            Dim unweightedCostOfStopsNode As XmlNode = XmlNode.SelectSingleNode("UnweightedCostOfStops")
            If unweightedCostOfStopsNode IsNot Nothing Then
                _UnweightedCostOfStops.LoadFromXml(unweightedCostOfStopsNode)
            End If
            Dim weightedCostOfStopsNode As XmlNode = XmlNode.SelectSingleNode("WeightedCostOfStops")
            If weightedCostOfStopsNode IsNot Nothing Then
                _WeightedCostOfStops.LoadFromXml(weightedCostOfStopsNode)
            End If
        End Sub

        ''' <summary>
        ''' Writes nothing, not even an empty element, unless IsSchemaPermitted returns True for
        ''' this instance and its schema. The opening tag goes on its own line, all fourteen child
        ''' elements follow on a single line with no separators, and the closing tag ends that line.
        ''' </summary>
        Public Sub WriteText(ByVal file As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                file.WriteLine("<StopsAndDelays>")
                ' Field values are joined into the tags as returned, with no escaping here, so any
                ' needed escaping must already be in the text that ToXmlValue and GetXmlText
                ' return.
                Dim value As String = _MeanCruiseTimePerPCU.ToXmlValue()
                ' An empty value produces a self-closing tag. For example, an empty
                ' MeanCruiseTimePerPCU gives <MeanCruiseTimePerPCU/>, while a TotalStops value of
                ' "3.5" gives <TotalStops>3.5</TotalStops>.
                If value = "" Then
                    file.Write("<MeanCruiseTimePerPCU/>")
                Else
                    file.Write("<MeanCruiseTimePerPCU>" & value & "</MeanCruiseTimePerPCU>")
                End If
                ' SignalledLoS gets its text from GetXmlText, matching the ReadXml call used when
                ' it is loaded.
                value = _SignalledLoS.GetXmlText()
                If value = "" Then
                    file.Write("<SignalledLoS/>")
                Else
                    file.Write("<SignalledLoS>" & value & "</SignalledLoS>")
                End If
                value = _MeanDelayPerPCU.ToXmlValue()
                If value = "" Then
                    file.Write("<MeanDelayPerPCU/>")
                Else
                    file.Write("<MeanDelayPerPCU>" & value & "</MeanDelayPerPCU>")
                End If
                value = _UniformDelay.ToXmlValue()
                If value = "" Then
                    file.Write("<UniformDelay/>")
                Else
                    file.Write("<UniformDelay>" & value & "</UniformDelay>")
                End If
                value = _RandomPlusOversatDelay.ToXmlValue()
                If value = "" Then
                    file.Write("<RandomPlusOversatDelay/>")
                Else
                    file.Write("<RandomPlusOversatDelay>" & value & "</RandomPlusOversatDelay>")
                End If
                value = _TotalDelay.ToXmlValue()
                If value = "" Then
                    file.Write("<TotalDelay/>")
                Else
                    file.Write("<TotalDelay>" & value & "</TotalDelay>")
                End If
                value = _UnweightedCostOfDelay.ToXmlValue()
                If value = "" Then
                    file.Write("<UnweightedCostOfDelay/>")
                Else
                    file.Write("<UnweightedCostOfDelay>" & value & "</UnweightedCostOfDelay>")
                End If
                value = _WeightedCostOfDelay.ToXmlValue()
                If value = "" Then
                    file.Write("<WeightedCostOfDelay/>")
                Else
                    file.Write("<WeightedCostOfDelay>" & value & "</WeightedCostOfDelay>")
                End If
                value = _MeanStopsPerPCU.ToXmlValue()
                If value = "" Then
                    file.Write("<MeanStopsPerPCU/>")
                Else
                    file.Write("<MeanStopsPerPCU>" & value & "</MeanStopsPerPCU>")
                End If
                value = _UniformStops.ToXmlValue()
                If value = "" Then
                    file.Write("<UniformStops/>")
                Else
                    file.Write("<UniformStops>" & value & "</UniformStops>")
                End If
                value = _RandomStops.ToXmlValue()
                If value = "" Then
                    file.Write("<RandomStops/>")
                Else
                    file.Write("<RandomStops>" & value & "</RandomStops>")
                End If
                value = _TotalStops.ToXmlValue()
                If value = "" Then
                    file.Write("<TotalStops/>")
                Else
                    file.Write("<TotalStops>" & value & "</TotalStops>")
                End If
                value = _UnweightedCostOfStops.ToXmlValue()
                If value = "" Then
                    file.Write("<UnweightedCostOfStops/>")
                Else
                    file.Write("<UnweightedCostOfStops>" & value & "</UnweightedCostOfStops>")
                End If
                ' The fields are written in the order they are declared, which is also the order
                ' WriteXml reads them, although reading does not depend on that order.
                value = _WeightedCostOfStops.ToXmlValue()
                If value = "" Then
                    file.Write("<WeightedCostOfStops/>")
                Else
                    file.Write("<WeightedCostOfStops>" & value & "</WeightedCostOfStops>")
                End If
                ' Uses WriteLine so the next block written to the same stream starts on a new
                ' line.
                file.WriteLine("</StopsAndDelays>")
            End If
        End Sub

        ''' <summary>
        ''' One handler serves all fourteen fields through this Handles list. A new field has to be
        ''' declared WithEvents and added here, or its changes will not reach this object's
        ''' listeners.
        ''' </summary>
        Private Sub IHasChangeEvents_DataChangedEventHandler(ByVal Item As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _MeanCruiseTimePerPCU.DataChangedEvent, _
                                                                                                                       _SignalledLoS.DataChangedEvent, _
                                                                                                                       _MeanDelayPerPCU.DataChangedEvent, _
                                                                                                                       _UniformDelay.DataChangedEvent, _
                                                                                                                       _RandomPlusOversatDelay.DataChangedEvent, _
                                                                                                                       _TotalDelay.DataChangedEvent, _
                                                                                                                       _UnweightedCostOfDelay.DataChangedEvent, _
                                                                                                                       _WeightedCostOfDelay.DataChangedEvent, _
                                                                                                                       _MeanStopsPerPCU.DataChangedEvent, _
                                                                                                                       _UniformStops.DataChangedEvent, _
                                                                                                                       _RandomStops.DataChangedEvent, _
                                                                                                                       _TotalStops.DataChangedEvent, _
                                                                                                                       _UnweightedCostOfStops.DataChangedEvent, _
                                                                                                                       _WeightedCostOfStops.DataChangedEvent
            ' Passes on the field that changed and its arguments unchanged instead of substituting
            ' this object as the sender.
            RaiseEvent DataChangedEvent(Item, e)
        End Sub

    End Class


End Namespace
