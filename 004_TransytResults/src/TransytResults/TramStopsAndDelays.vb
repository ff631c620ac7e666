' Holds the stops-and-delays results of one tram results node as fourteen typed field objects tied
' to the parent's "StopsAndDelays" schema child, and passes each field's change notification
' upward through one event. The parent-only constructor builds fresh fields and may seed eleven of
' them with defaults. The cloning constructor builds fields that share another instance's schemas
' but not its values, and Merge then fills them through AddChild. WriteXml loads field values from
' matching child elements of an XML node. WriteText emits the fields as an XML fragment to a
' stream, but only when a permission check on the schema passes. Dispose releases every field and
' the parent link, after which the field properties return Nothing.
Imports System.IO
Imports System.Xml
Imports Framework.DataModel.Types
Imports Contracts
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
    ''' <summary>
    ''' Each of the fourteen fields is declared WithEvents so that the Handles clause on the single
    ''' handler at the end of the class can subscribe to it. Adding a field means adding it to both
    ''' constructors, Dispose, AddChild, WriteXml, WriteText and that Handles list.
    ''' </summary>
    Public Class TramStopsAndDelays
        Implements IDisposable, IModelObject, IResultsStopsAndDelays

#Region " Members "

        ''' <summary>
        ''' Raised with the originating field and its arguments whenever any of the fourteen fields
        ''' raises its own DataChangedEvent. This class adds nothing of its own to the arguments.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Not ReadOnly because Dispose clears it. Whichever constructor runs assigns it once.
        ''' </summary>
        Private _parent As TramResults
        ''' <summary>
        ''' Assigned only in the constructors. Dispose leaves it in place, so Schema stays readable
        ''' after disposal.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

#End Region ' Members

#Region " Properties "

        ''' <summary>
        ''' Typed view of the owner. It returns Nothing once Dispose(True) has run.
        ''' </summary>
        Public ReadOnly Property Parent() As TramResults
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Returns the same reference as Parent, but only through IHierarchyNode, so hierarchy code
        ''' sees it as a generic IModelObject.
        ''' </summary>
        Private ReadOnly Property HierarchyParent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' For instances built by the parent-only constructor this is the parent's "StopsAndDelays"
        ''' child. Clones hold the very same schema object as their source.
        ''' </summary>
        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Because this field is WithEvents, DataChangedEventHandler subscribes to whatever object
        ''' is assigned here. Assigning Nothing in Dispose also detaches that handler from the old
        ''' object.
        ''' </summary>
        Private WithEvents _MeanCruiseTimePerPCU As DoubleField
        <CollectionItem(True, False)> Public ReadOnly Property MeanCruiseTimePerPCU() As DoubleField Implements IResultsStopsAndDelays.MeanCruiseTimePerPCU
            Get
                Return _MeanCruiseTimePerPCU
            End Get
        End Property

        ''' <summary>
        ''' This MetaString is the one field read with ReadXml and written with GetXmlText; every
        ''' other field uses LoadFromXml and ToXmlValue.
        ''' </summary>
        Private WithEvents _SignalledLoS As MetaString
        <CollectionItem(True, False)> Public ReadOnly Property SignalledLoS() As MetaString Implements IResultsStopsAndDelays.SignalledLoS
            Get
                Return _SignalledLoS
            End Get
        End Property

        ''' <summary>
        ''' The only VehicleFlowItem field. It is loaded with LoadFromXml and written with
        ''' ToXmlValue, like the DoubleField ones.
        ''' </summary>
        Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
        <CollectionItem(True, False)> Public ReadOnly Property MeanDelayPerPCU() As VehicleFlowItem Implements IResultsStopsAndDelays.MeanDelayPerPCU
            Get
                Return _MeanDelayPerPCU
            End Get
        End Property

        ''' <summary>
        ''' One of three NestedMeasureNode fields, along with RandomPlusOversatDelay and TotalDelay.
        ''' Each is copied whole by CopyFrom in AddChild and written as a single text value.
        ''' </summary>
        Private WithEvents _UniformDelay As NestedMeasureNode
        <CollectionItem(True, False)> Public ReadOnly Property UniformDelay() As NestedMeasureNode Implements IResultsStopsAndDelays.UniformDelay
            Get
                Return _UniformDelay
            End Get
        End Property

        Private WithEvents _RandomPlusOversatDelay As NestedMeasureNode
        <CollectionItem(True, False)> Public ReadOnly Property RandomPlusOversatDelay() As NestedMeasureNode Implements IResultsStopsAndDelays.RandomPlusOversatDelay
            Get
                Return _RandomPlusOversatDelay
            End Get
        End Property

        ''' <summary>
        ''' Stored, not derived. Nothing in this class sums UniformDelay and RandomPlusOversatDelay
        ''' into it, so each of the three is loaded, copied and written on its own.
        ''' </summary>
        Private WithEvents _TotalDelay As NestedMeasureNode
        <CollectionItem(True, False)> Public ReadOnly Property TotalDelay() As NestedMeasureNode Implements IResultsStopsAndDelays.TotalDelay
            Get
                Return _TotalDelay
            End Get
        End Property

        ''' <summary>
        ''' The unweighted and weighted cost fields are independent values, and this class applies
        ''' no weighting between them.
        ''' </summary>
        Private WithEvents _UnweightedCostOfDelay As DoubleField
        <CollectionItem(True, False)> Public ReadOnly Property UnweightedCostOfDelay() As DoubleField Implements IResultsStopsAndDelays.UnweightedCostOfDelay
            Get
                Return _UnweightedCostOfDelay
            End Get
        End Property

        Private WithEvents _WeightedCostOfDelay As DoubleField
        <CollectionItem(True, False)> Public ReadOnly Property WeightedCostOfDelay() As DoubleField Implements IResultsStopsAndDelays.WeightedCostOfDelay
            Get
                Return _WeightedCostOfDelay
            End Get
        End Property

        ''' <summary>
        ''' MeanStopsPerPCU, UniformStops, RandomStops and TotalStops are plain DoubleFields.
        ''' Nothing here computes one from the others, and TotalStops is not checked against the
        ''' other two.
        ''' </summary>
        Private WithEvents _MeanStopsPerPCU As DoubleField
        <CollectionItem(True, False)> Public ReadOnly Property MeanStopsPerPCU() As DoubleField Implements IResultsStopsAndDelays.MeanStopsPerPCU
            Get
                Return _MeanStopsPerPCU
            End Get
        End Property

        Private WithEvents _UniformStops As DoubleField
        <CollectionItem(True, False)> Public ReadOnly Property UniformStops() As DoubleField Implements IResultsStopsAndDelays.UniformStops
            Get
                Return _UniformStops
            End Get
        End Property

        Private WithEvents _RandomStops As DoubleField
        <CollectionItem(True, False)> Public ReadOnly Property RandomStops() As DoubleField Implements IResultsStopsAndDelays.RandomStops
            Get
                Return _RandomStops
            End Get
        End Property

        Private WithEvents _TotalStops As DoubleField
        <CollectionItem(True, False)> Public ReadOnly Property TotalStops() As DoubleField Implements IResultsStopsAndDelays.TotalStops
            Get
                Return _TotalStops
            End Get
        End Property

        Private WithEvents _UnweightedCostOfStops As DoubleField
        <CollectionItem(True, False)> Public ReadOnly Property UnweightedCostOfStops() As DoubleField Implements IResultsStopsAndDelays.UnweightedCostOfStops
            Get
                Return _UnweightedCostOfStops
            End Get
        End Property

        Private WithEvents _WeightedCostOfStops As DoubleField
        <CollectionItem(True, False)> Public ReadOnly Property WeightedCostOfStops() As DoubleField Implements IResultsStopsAndDelays.WeightedCostOfStops
            Get
                Return _WeightedCostOfStops
            End Get
        End Property

#End Region ' Properties

#Region " Constructors "

        ''' <summary>
        ''' Overload that always applies defaults, the same as passing SetDefaults = True.
        ''' </summary>
        Public Sub New(ByVal parentIn As TramResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Looks the schema up by the key "StopsAndDelays" on the parent's schema, so parentIn must
        ''' not be Nothing and its schema must have that child. Each field is then created with Me
        ''' as its owner and its element name.
        ''' </summary>
        Public Sub New(ByVal parentIn As TramResults, ByVal SetDefaults As Boolean)
            _parent = parentIn
            _Schema = _parent.Schema.Children("StopsAndDelays")
            ' Each name passed here matches the element name that WriteXml selects and WriteText
            ' writes for the same field.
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
            ' InitializeFieldValue is only called for the DoubleField, MetaString and VehicleFlowItem
            ' fields. UniformDelay, RandomPlusOversatDelay and TotalDelay are not passed to it
            ' here.
            If SetDefaults Then
                ' When SetDefaults is False, these eleven fields keep whatever state their own
                ' constructors give them.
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
        ''' Builds an instance under parentIn whose fields reuse the schema objects of itemToClone's
        ''' fields; values are neither copied nor defaulted. Merge fills them afterward through
        ''' AddChild. itemToClone must not be disposed, because its field references would be
        ''' Nothing and the first .Schema access would throw.
        ''' </summary>
        Public Sub New(ByVal parentIn As TramResults, ByVal itemToClone As TramStopsAndDelays)
            _parent = parentIn
            ' parentIn.Schema is never read in this constructor, so the clone keeps the source's
            ' schema whatever the new parent holds.
            _Schema = itemToClone.Schema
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

#End Region ' Constructors

#Region " Disposal "

        ''' <summary>
        ''' Set at the end of every Dispose(Boolean) call, including a call with disposing False.
        ''' </summary>
        Private _IsDisposed As Boolean
        ''' <summary>
        ''' Reports the flag only. No other member checks it, so calls after disposal reach fields
        ''' that are Nothing and throw NullReferenceException.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean Implements IResultsStopsAndDelays.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' The outer guard makes every call after the first a no-op. When disposing is False, only
        ''' the flag is set; the fields and the parent link stay as they are.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not _IsDisposed Then
                '...if it is disposing then clean up all references to other objects...
                If disposing Then

                    '...dispose of stuff...
                    Me._MeanCruiseTimePerPCU.Dispose()
                    ' Setting a WithEvents field to Nothing removes the Handles subscription to
                    ' the old object, so a disposed field can no longer reach
                    ' DataChangedEventHandler.
                    Me._MeanCruiseTimePerPCU = Nothing
                    Me._SignalledLoS.Dispose()
                    Me._SignalledLoS = Nothing
                    Me._MeanDelayPerPCU.Dispose()
                    Me._MeanDelayPerPCU = Nothing
                    Me._UniformDelay.Dispose()
                    Me._UniformDelay = Nothing
                    Me._RandomPlusOversatDelay.Dispose()
                    Me._RandomPlusOversatDelay = Nothing
                    Me._TotalDelay.Dispose()
                    Me._TotalDelay = Nothing
                    Me._UnweightedCostOfDelay.Dispose()
                    Me._UnweightedCostOfDelay = Nothing
                    Me._WeightedCostOfDelay.Dispose()
                    Me._WeightedCostOfDelay = Nothing
                    Me._MeanStopsPerPCU.Dispose()
                    Me._MeanStopsPerPCU = Nothing
                    Me._UniformStops.Dispose()
                    Me._UniformStops = Nothing
                    Me._RandomStops.Dispose()
                    Me._RandomStops = Nothing
                    Me._TotalStops.Dispose()
                    Me._TotalStops = Nothing
                    Me._UnweightedCostOfStops.Dispose()
                    Me._UnweightedCostOfStops = Nothing
                    Me._WeightedCostOfStops.Dispose()
                    Me._WeightedCostOfStops = Nothing

                    ' remove references...
                    _parent = Nothing

                End If
            End If
            ' Set outside the disposing branch. A first call with disposing False therefore still
            ' marks the instance disposed, and a later Dispose(True) then skips the release of
            ' fields and parent.
            _IsDisposed = True
        End Sub


        ''' <summary>
        ''' Public entry point. It passes True so the fields and parent link are released, then
        ''' tells the runtime not to finalize this instance.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region ' Disposal

#Region " Merge and AddChild "

        ''' <summary>
        ''' Returns a new node attached to newParent. The cloning constructor builds fields with
        ''' this node's schemas, then AddChild(Me) gives them this node's values. newParent must be
        ''' a TramResults, or CType throws InvalidCastException. The result is a separate object
        ''' from this one.
        ''' </summary>
        Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newParentAsResults As TramResults = CType(newParent, TramResults)
            Dim cv As New TramStopsAndDelays(newParentAsResults, Me)
            ' This call is needed because the cloning constructor copies only schemas. Without it,
            ' the merged node would carry none of this node's results.
            cv.AddChild(Me)

            Return cv
        End Function

        ''' <summary>
        ''' Replaces every field's value with the matching field of itemIn; nothing is accumulated.
        ''' itemIn must be a TramStopsAndDelays, or CType throws. If it is Nothing, the first
        ''' CopyFrom line throws NullReferenceException.
        ''' </summary>
        Public Sub AddChild(ByVal itemIn As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim source As TramStopsAndDelays = CType(itemIn, TramStopsAndDelays)
            ' Each field copies from the source field of the same name. A disposed source has
            ' Nothing fields and throws on this first line.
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

#End Region ' Merge and AddChild

#Region " ReadXml and WriteXml "

        ''' <summary>
        ''' Despite its name, this method reads. For each of the fourteen fields it selects the
        ''' child element of xmlNodeIn with that field's name and loads the field from it. xmlNodeIn
        ''' must be the StopsAndDelays element itself, because the lookups are relative to it. A
        ''' missing element leaves that field's current value untouched, so a freshly defaulted
        ''' instance keeps its defaults for absent elements.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNodeIn As System.Xml.XmlNode) Implements IModelObject.WriteXml

            '...get node for 'MeanCruiseTimePerPCU' ...
            Dim thisXmlNode As XmlNode = xmlNodeIn.SelectSingleNode("MeanCruiseTimePerPCU")

            '...if node exists read value from it...
            If Not (thisXmlNode Is Nothing) Then _MeanCruiseTimePerPCU.LoadFromXml(thisXmlNode)

            '...get node for 'SignalledLoS' ...
            thisXmlNode = xmlNodeIn.SelectSingleNode("SignalledLoS")

            '...if node exists read value from it...
            If Not (thisXmlNode Is Nothing) Then _SignalledLoS.ReadXml(thisXmlNode)

            '...get node for 'MeanDelayPerPCU' ...
            thisXmlNode = xmlNodeIn.SelectSingleNode("MeanDelayPerPCU")

            '...if node exists read value from it...
            If Not (thisXmlNode Is Nothing) Then _MeanDelayPerPCU.LoadFromXml(thisXmlNode)

            '...get node for 'UniformDelay' ...
            thisXmlNode = xmlNodeIn.SelectSingleNode("UniformDelay")

            '...if node exists read value from it...
            If Not (thisXmlNode Is Nothing) Then _UniformDelay.LoadFromXml(thisXmlNode)

            '...get node for 'RandomPlusOversatDelay' ...
            thisXmlNode = xmlNodeIn.SelectSingleNode("RandomPlusOversatDelay")

            '...if node exists read value from it...
            If Not (thisXmlNode Is Nothing) Then _RandomPlusOversatDelay.LoadFromXml(thisXmlNode)

            '...get node for 'TotalDelay' ...
            thisXmlNode = xmlNodeIn.SelectSingleNode("TotalDelay")

            '...if node exists read value from it...
            If Not (thisXmlNode Is Nothing) Then _TotalDelay.LoadFromXml(thisXmlNode)

            '...get node for 'UnweightedCostOfDelay' ...
            thisXmlNode = xmlNodeIn.SelectSingleNode("UnweightedCostOfDelay")

            '...if node exists read value from it...
            If Not (thisXmlNode Is Nothing) Then _UnweightedCostOfDelay.LoadFromXml(thisXmlNode)

            '...get node for 'WeightedCostOfDelay' ...
            thisXmlNode = xmlNodeIn.SelectSingleNode("WeightedCostOfDelay")

            '...if node exists read value from it...
            If Not (thisXmlNode Is Nothing) Then _WeightedCostOfDelay.LoadFromXml(thisXmlNode)

            '...get node for 'MeanStopsPerPCU' ...
            thisXmlNode = xmlNodeIn.SelectSingleNode("MeanStopsPerPCU")

            '...if node exists read value from it...
            If Not (thisXmlNode Is Nothing) Then _MeanStopsPerPCU.LoadFromXml(thisXmlNode)

            '...get node for 'UniformStops' ...
            thisXmlNode = xmlNodeIn.SelectSingleNode("UniformStops")

            '...if node exists read value from it...
            If Not (thisXmlNode Is Nothing) Then _UniformStops.LoadFromXml(thisXmlNode)

            '...get node for 'RandomStops' ...
            thisXmlNode = xmlNodeIn.SelectSingleNode("RandomStops")

            '...if node exists read value from it...
            If Not (thisXmlNode Is Nothing) Then _RandomStops.LoadFromXml(thisXmlNode)

            '...get node for 'TotalStops' ...
            thisXmlNode = xmlNodeIn.SelectSingleNode("TotalStops")

            '...if node exists read value from it...
            If Not (thisXmlNode Is Nothing) Then _TotalStops.LoadFromXml(thisXmlNode)

            '...get node for 'UnweightedCostOfStops' ...
            thisXmlNode = xmlNodeIn.SelectSingleNode("UnweightedCostOfStops")

            '...if node exists read value from it...
            If Not (thisXmlNode Is Nothing) Then _UnweightedCostOfStops.LoadFromXml(thisXmlNode)

            '...get node for 'WeightedCostOfStops' ...
            thisXmlNode = xmlNodeIn.SelectSingleNode("WeightedCostOfStops")

            '...if node exists read value from it...
            If Not (thisXmlNode Is Nothing) Then _WeightedCostOfStops.LoadFromXml(thisXmlNode)

        End Sub

        ''' <summary>
        ''' Writes nothing at all unless PermittedTrafficChecker.IsSchemaPermitted accepts this
        ''' instance and its schema. Otherwise it writes the opening &lt;StopsAndDelays&gt; tag on
        ''' its own line, then all fourteen field elements in a fixed order on one line, followed by
        ''' the closing tag and a newline.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriterIn As StreamWriter) Implements IModelObject.WriteText

            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then

                streamWriterIn.WriteLine("<StopsAndDelays>")
                Dim thisData As String = _MeanCruiseTimePerPCU.ToXmlValue()
                ' An empty string becomes a self-closing element instead of an open/close pair.
                ' For example, an empty value gives <MeanCruiseTimePerPCU/>, while "12.5" gives
                ' <MeanCruiseTimePerPCU>12.5</MeanCruiseTimePerPCU>.
                If thisData = "" Then
                    streamWriterIn.Write("<MeanCruiseTimePerPCU/>")
                Else
                    streamWriterIn.Write("<MeanCruiseTimePerPCU>" + thisData + "</MeanCruiseTimePerPCU>")
                End If

                ' GetXmlText is the MetaString counterpart of the ToXmlValue call used for every
                ' other field, and the same empty-string rule applies.
                thisData = _SignalledLoS.GetXmlText()
                If thisData = "" Then
                    streamWriterIn.Write("<SignalledLoS/>")
                Else
                    streamWriterIn.Write("<SignalledLoS>" + thisData + "</SignalledLoS>")
                End If

                thisData = _MeanDelayPerPCU.ToXmlValue()
                If thisData = "" Then
                    streamWriterIn.Write("<MeanDelayPerPCU/>")
                Else
                    streamWriterIn.Write("<MeanDelayPerPCU>" + thisData + "</MeanDelayPerPCU>")
                End If

                ' Each nested node is written as one text value inside its element, with the same
                ' self-closing rule when that value is empty.
                thisData = _UniformDelay.ToXmlValue()
                If thisData = "" Then
                    streamWriterIn.Write("<UniformDelay/>")
                Else
                    streamWriterIn.Write("<UniformDelay>" + thisData + "</UniformDelay>")
                End If

                thisData = _RandomPlusOversatDelay.ToXmlValue()
                If thisData = "" Then
                    streamWriterIn.Write("<RandomPlusOversatDelay/>")
                Else
                    streamWriterIn.Write("<RandomPlusOversatDelay>" + thisData + "</RandomPlusOversatDelay>")
                End If

                thisData = _TotalDelay.ToXmlValue()
                If thisData = "" Then
                    streamWriterIn.Write("<TotalDelay/>")
                Else
                    streamWriterIn.Write("<TotalDelay>" + thisData + "</TotalDelay>")
                End If

                thisData = _UnweightedCostOfDelay.ToXmlValue()
                If thisData = "" Then
                    streamWriterIn.Write("<UnweightedCostOfDelay/>")
                Else
                    streamWriterIn.Write("<UnweightedCostOfDelay>" + thisData + "</UnweightedCostOfDelay>")
                End If

                thisData = _WeightedCostOfDelay.ToXmlValue()
                If thisData = "" Then
                    streamWriterIn.Write("<WeightedCostOfDelay/>")
                Else
                    streamWriterIn.Write("<WeightedCostOfDelay>" + thisData + "</WeightedCostOfDelay>")
                End If

                thisData = _MeanStopsPerPCU.ToXmlValue()
                If thisData = "" Then
                    streamWriterIn.Write("<MeanStopsPerPCU/>")
                Else
                    streamWriterIn.Write("<MeanStopsPerPCU>" + thisData + "</MeanStopsPerPCU>")
                End If

                thisData = _UniformStops.ToXmlValue()
                If thisData = "" Then
                    streamWriterIn.Write("<UniformStops/>")
                Else
                    streamWriterIn.Write("<UniformStops>" + thisData + "</UniformStops>")
                End If

                thisData = _RandomStops.ToXmlValue()
                If thisData = "" Then
                    streamWriterIn.Write("<RandomStops/>")
                Else
                    streamWriterIn.Write("<RandomStops>" + thisData + "</RandomStops>")
                End If

                thisData = _TotalStops.ToXmlValue()
                If thisData = "" Then
                    streamWriterIn.Write("<TotalStops/>")
                Else
                    streamWriterIn.Write("<TotalStops>" + thisData + "</TotalStops>")
                End If

                thisData = _UnweightedCostOfStops.ToXmlValue()
                If thisData = "" Then
                    streamWriterIn.Write("<UnweightedCostOfStops/>")
                Else
                    streamWriterIn.Write("<UnweightedCostOfStops>" + thisData + "</UnweightedCostOfStops>")
                End If

                thisData = _WeightedCostOfStops.ToXmlValue()
                If thisData = "" Then
                    streamWriterIn.Write("<WeightedCostOfStops/>")
                Else
                    streamWriterIn.Write("<WeightedCostOfStops>" + thisData + "</WeightedCostOfStops>")
                End If

                ' WriteLine here ends the line that the field writes started, so one instance's
                ' output spans exactly two lines.
                streamWriterIn.WriteLine("</StopsAndDelays>")

            End If

        End Sub

#End Region ' ReadXml and WriteXml

#Region " EventHandlers "

        ''' <summary>
        ''' Forwards the event unchanged, so listeners receive the originating field as dataItemIn,
        ''' not this container. Any object later assigned to one of the listed WithEvents fields is
        ''' subscribed here automatically.
        ''' </summary>
        Private Sub DataChangedEventHandler(ByVal dataItemIn As IHierarchyNode, ByVal eventArgsIn As IDataChangeArgs) _
        Handles _MeanCruiseTimePerPCU.DataChangedEvent, _SignalledLoS.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _UniformDelay.DataChangedEvent, _RandomPlusOversatDelay.DataChangedEvent, _TotalDelay.DataChangedEvent, _UnweightedCostOfDelay.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _MeanStopsPerPCU.DataChangedEvent, _UniformStops.DataChangedEvent, _RandomStops.DataChangedEvent, _TotalStops.DataChangedEvent, _UnweightedCostOfStops.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent
            RaiseEvent DataChangedEvent(dataItemIn, eventArgsIn)
        End Sub

#End Region ' EventHandlers

    End Class

End Namespace
