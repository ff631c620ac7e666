' Holds the stops-and-delays results for one exit link as fourteen child fields, and links them to
' an ExitLinkResults parent and to the parent schema's "StopsAndDelays" element. Values arrive
' through the XML loader, through AddChild copying from a sibling instance, or through Merge,
' which builds an empty clone and then fills it with AddChild. WriteText serialises the same
' fourteen values back as XML text, but only when PermittedTrafficChecker allows this schema. The
' class re-raises change events from every field as its own DataChangedEvent, and Dispose releases
' every field and drops the parent link. Each field's name string is also its XML element name, so
' renames must be made in both places.
Imports System.IO
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes
Imports Utilities
Imports Framework.DataModel.Types

Namespace TransytResults
    ''' <summary>
    ''' Acts as both the data node and the IResultsStopsAndDelays view. Every interface member
    ''' returns the same field instance that this class owns, so callers change values in place
    ''' rather than on copies.
    ''' </summary>
    Public Class ExitLinkStopsAndDelays
        Implements IDisposable
        Implements IModelObject
        Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays

#Region "Private member variables"
        ''' <summary>
        ''' This is not ReadOnly because Dispose sets it to Nothing. Parent and
        ''' IHierarchyNode.Parent both return it.
        ''' </summary>
        Private _Parent As ExitLinkResults
        ''' <summary>
        ''' This is set once per constructor and kept after Dispose. The normal constructor looks it
        ''' up from the parent's schema, and the cloning constructor shares the source object's
        ''' schema.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

        ''' <summary>
        ''' The fields are declared WithEvents so that OnDataChanged can handle their
        ''' DataChangedEvent. When Dispose assigns Nothing to a WithEvents field, Visual Basic also
        ''' detaches that handler.
        ''' </summary>
        Private WithEvents _MeanCruiseTimePerPCU As DoubleField
        Private WithEvents _SignalledLoS As MetaString
        Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
        Private WithEvents _UniformDelay As NestedMeasureNode
        Private WithEvents _RandomPlusOversatDelay As NestedMeasureNode
        Private WithEvents _TotalDelay As NestedMeasureNode
        Private WithEvents _UnweightedCostOfDelay As DoubleField
        Private WithEvents _WeightedCostOfDelay As DoubleField
        Private WithEvents _MeanStopsPerPCU As DoubleField
        Private WithEvents _UniformStops As DoubleField
        Private WithEvents _RandomStops As DoubleField
        Private WithEvents _TotalStops As DoubleField
        Private WithEvents _UnweightedCostOfStops As DoubleField
        Private WithEvents _WeightedCostOfStops As DoubleField
#End Region

#Region "Constructor, destructor and Dispose"
        ''' <summary>
        ''' This overload always applies defaults. It is the same as calling the two-argument
        ''' overload with SetDefaults = True.
        ''' </summary>
        Public Sub New(parentIn As ExitLinkResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' _Parent must already have its Schema set, because this constructor reads the
        ''' "StopsAndDelays" child from it. Pass False for SetDefaults when values will be loaded or
        ''' copied in straight afterwards.
        ''' </summary>
        Public Sub New(parentIn As ExitLinkResults, ByVal SetDefaults As Boolean)

            _Parent = parentIn
            ' The key must match the element name that WriteText writes, "StopsAndDelays", so that
            ' this object and its output describe the same schema node.
            _Schema = _Parent.Schema.Children("StopsAndDelays")

            ' Each field is given this object as its owner and the name of its XML element.
            ' WriteXml and WriteText look up the same names, so a name change here must also be
            ' made in both of those methods.
            _MeanCruiseTimePerPCU = New DoubleField(CType(Me, IModelObject), "MeanCruiseTimePerPCU")
            _SignalledLoS = New MetaString(CType(Me, IModelObject), "SignalledLoS")
            _MeanDelayPerPCU = New VehicleFlowItem(CType(Me, IModelObject), "MeanDelayPerPCU")
            _UniformDelay = New NestedMeasureNode(CType(Me, IModelObject), "UniformDelay")
            _RandomPlusOversatDelay = New NestedMeasureNode(CType(Me, IModelObject), "RandomPlusOversatDelay")
            _TotalDelay = New NestedMeasureNode(CType(Me, IModelObject), "TotalDelay")
            _UnweightedCostOfDelay = New DoubleField(CType(Me, IModelObject), "UnweightedCostOfDelay")
            _WeightedCostOfDelay = New DoubleField(CType(Me, IModelObject), "WeightedCostOfDelay")
            _MeanStopsPerPCU = New DoubleField(CType(Me, IModelObject), "MeanStopsPerPCU")
            _UniformStops = New DoubleField(CType(Me, IModelObject), "UniformStops")
            _RandomStops = New DoubleField(CType(Me, IModelObject), "RandomStops")
            _TotalStops = New DoubleField(CType(Me, IModelObject), "TotalStops")
            _UnweightedCostOfStops = New DoubleField(CType(Me, IModelObject), "UnweightedCostOfStops")
            _WeightedCostOfStops = New DoubleField(CType(Me, IModelObject), "WeightedCostOfStops")

            ' Only eleven of the fourteen fields get defaults here. The three NestedMeasureNode
            ' delay fields are never passed to InitializeFieldValue, so they keep whatever state their
            ' own constructor gives them, even when SetDefaults is True.
            If SetDefaults Then
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanCruiseTimePerPCU)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_SignalledLoS)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_UnweightedCostOfDelay)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanStopsPerPCU)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_UniformStops)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_RandomStops)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalStops)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_UnweightedCostOfStops)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfStops)
            End If
        End Sub

        ''' <summary>
        ''' Builds a structurally identical but unfilled copy. Every field takes the matching
        ''' field's schema from itemToClone, but no values are copied and no defaults are set. Merge
        ''' relies on this and calls AddChild afterwards to copy the values across.
        ''' </summary>
        Public Sub New(parentIn As ExitLinkResults, itemToClone As ExitLinkStopsAndDelays)

            _Parent = parentIn
            ' The schema object is shared with the source, not looked up again from parentIn's
            ' schema. The clone therefore keeps the source's schema even if parentIn's schema
            ' differs.
            _Schema = itemToClone.Schema

            ' The schema is passed here instead of the name string, so each cloned field ends up
            ' with exactly the source field's schema.
            _MeanCruiseTimePerPCU = New DoubleField(CType(Me, IModelObject), itemToClone._MeanCruiseTimePerPCU.Schema)
            _SignalledLoS = New MetaString(CType(Me, IModelObject), itemToClone._SignalledLoS.Schema)
            _MeanDelayPerPCU = New VehicleFlowItem(CType(Me, IModelObject), itemToClone._MeanDelayPerPCU.Schema)
            _UniformDelay = New NestedMeasureNode(CType(Me, IModelObject), itemToClone._UniformDelay.Schema)
            _RandomPlusOversatDelay = New NestedMeasureNode(CType(Me, IModelObject), itemToClone._RandomPlusOversatDelay.Schema)
            _TotalDelay = New NestedMeasureNode(CType(Me, IModelObject), itemToClone._TotalDelay.Schema)
            _UnweightedCostOfDelay = New DoubleField(CType(Me, IModelObject), itemToClone._UnweightedCostOfDelay.Schema)
            _WeightedCostOfDelay = New DoubleField(CType(Me, IModelObject), itemToClone._WeightedCostOfDelay.Schema)
            _MeanStopsPerPCU = New DoubleField(CType(Me, IModelObject), itemToClone._MeanStopsPerPCU.Schema)
            _UniformStops = New DoubleField(CType(Me, IModelObject), itemToClone._UniformStops.Schema)
            _RandomStops = New DoubleField(CType(Me, IModelObject), itemToClone._RandomStops.Schema)
            _TotalStops = New DoubleField(CType(Me, IModelObject), itemToClone._TotalStops.Schema)
            _UnweightedCostOfStops = New DoubleField(CType(Me, IModelObject), itemToClone._UnweightedCostOfStops.Schema)
            _WeightedCostOfStops = New DoubleField(CType(Me, IModelObject), itemToClone._WeightedCostOfStops.Schema)
        End Sub

        ''' <summary>
        ''' This stays False until the first call to Dispose, whichever form is used, and it never
        ''' resets.
        ''' </summary>
        Private _IsDisposed As Boolean
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' The guard makes repeat calls do nothing. When isDisposing is False, only the flag is set
        ''' and the fields and parent are kept. That path is for callers outside managed disposal.
        ''' </summary>
        Protected Overridable Sub Dispose(isDisposing As Boolean)
            If Not Me._IsDisposed Then
                If isDisposing Then

                    ' Disposing each field and then setting it to Nothing stops any further events
                    ' reaching OnDataChanged. After this point, property getters return Nothing,
                    ' and AddChild, WriteXml and WriteText would fail on a null reference.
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

                    ' Dropping the parent reference lets the parent tree be collected
                    ' independently of this object.
                    _Parent = Nothing
                End If
            End If
            ' The flag is set outside the isDisposing check, so it becomes True on both disposal
            ' paths.
            Me._IsDisposed = True
        End Sub

        ''' <summary>
        ''' This is the public entry point. It releases the fields through Dispose(True).
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            ' This stops the runtime from finalising the object again once its resources have been
            ' released here.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "Data"
        ''' <summary>
        ''' This returns the same reference as the interface Parent, but typed as ExitLinkResults.
        ''' It returns Nothing after Dispose.
        ''' </summary>
        Public ReadOnly Property Parent As ExitLinkResults
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' This explicit implementation exposes the parent as an IModelObject for generic tree
        ''' walking, while the public Parent keeps its concrete type.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' This returns the schema chosen by whichever constructor ran. It is passed to
        ''' PermittedTrafficChecker in WriteText and read by the cloning constructor.
        ''' </summary>
        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' All fourteen result properties carry the same CollectionItem(True, False) attribute and
        ''' are read-only getters. The field objects cannot be replaced from outside, although their
        ''' values can be changed through them.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property MeanCruiseTimePerPCU As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanCruiseTimePerPCU
            Get
                Return _MeanCruiseTimePerPCU
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property SignalledLoS As MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.SignalledLoS
            Get
                Return _SignalledLoS
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MeanDelayPerPCU As VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanDelayPerPCU
            Get
                Return _MeanDelayPerPCU
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property UniformDelay As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformDelay
            Get
                Return _UniformDelay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property RandomPlusOversatDelay As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomPlusOversatDelay
            Get
                Return _RandomPlusOversatDelay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property TotalDelay As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalDelay
            Get
                Return _TotalDelay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property UnweightedCostOfDelay As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfDelay
            Get
                Return _UnweightedCostOfDelay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfDelay As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfDelay
            Get
                Return _WeightedCostOfDelay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MeanStopsPerPCU As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanStopsPerPCU
            Get
                Return _MeanStopsPerPCU
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property UniformStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformStops
            Get
                Return _UniformStops
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property RandomStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomStops
            Get
                Return _RandomStops
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property TotalStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalStops
            Get
                Return _TotalStops
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property UnweightedCostOfStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfStops
            Get
                Return _UnweightedCostOfStops
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfStops
            Get
                Return _WeightedCostOfStops
            End Get
        End Property

#End Region

#Region "IModelObject Members"
        ''' <summary>
        ''' The result is a new, separate object under parentIn, and Me is left unchanged. parentIn
        ''' must be a ExitLinkResults, or the CType below throws InvalidCastException.
        ''' </summary>
        Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' The cast comes first, so a wrong parent type fails before any object is created.
            Dim parentResults As ExitLinkResults = CType(parentIn, ExitLinkResults)
            ' The cloning constructor gives the new object the same schema for itself and for each
            ' field, but leaves its values unset.
            Dim retVal As ExitLinkStopsAndDelays = New ExitLinkStopsAndDelays(parentResults, Me)
            ' This fills the new object's fields with copies of Me's values, so the returned
            ' object matches Me but is owned by parentResults.
            retVal.AddChild(Me)

            Return retVal
        End Function

        ''' <summary>
        ''' Despite its name, this copies all fourteen values from itemToCloneFrom into this
        ''' object's existing fields. It adds no child. The argument must be a ExitLinkStopsAndDelays, or
        ''' the cast throws.
        ''' </summary>
        Public Sub AddChild(itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Passing Me is allowed and copies each field onto itself. Passing a disposed instance
            ' fails, because its fields are Nothing.
            Dim item As ExitLinkStopsAndDelays = CType(itemToCloneFrom, ExitLinkStopsAndDelays)

            ' The copies run in declaration order. Each one goes through the field's own CopyFrom,
            ' so any change events raised there pass through OnDataChanged to this object's
            ' listeners.
            _MeanCruiseTimePerPCU.CopyFrom(item._MeanCruiseTimePerPCU)
            _SignalledLoS.CopyFrom(item._SignalledLoS)
            _MeanDelayPerPCU.CopyFrom(item._MeanDelayPerPCU)
            _UniformDelay.CopyFrom(item._UniformDelay)
            _RandomPlusOversatDelay.CopyFrom(item._RandomPlusOversatDelay)
            _TotalDelay.CopyFrom(item._TotalDelay)
            _UnweightedCostOfDelay.CopyFrom(item._UnweightedCostOfDelay)
            _WeightedCostOfDelay.CopyFrom(item._WeightedCostOfDelay)
            _MeanStopsPerPCU.CopyFrom(item._MeanStopsPerPCU)
            _UniformStops.CopyFrom(item._UniformStops)
            _RandomStops.CopyFrom(item._RandomStops)
            _TotalStops.CopyFrom(item._TotalStops)
            _UnweightedCostOfStops.CopyFrom(item._UnweightedCostOfStops)
            _WeightedCostOfStops.CopyFrom(item._WeightedCostOfStops)
        End Sub

        ''' <summary>
        ''' Despite its name, this reads from XML: each value is loaded from the child element of
        ''' xmlNodeIn with the matching name. A child that is missing leaves that field as it was,
        ''' so a partial node only updates the values it contains.
        ''' </summary>
        Public Sub WriteXml(xmlNodeIn As XmlNode) Implements IModelObject.WriteXml
            Dim childNode As XmlNode

            ' A bare name in SelectSingleNode is an XPath child step, so only direct children of
            ' xmlNodeIn are found, and only the first match for each name is used.
            childNode = xmlNodeIn.SelectSingleNode("MeanCruiseTimePerPCU")
            If childNode IsNot Nothing Then
                _MeanCruiseTimePerPCU.LoadFromXml(childNode)
            End If

            ' SignalledLoS is a MetaString, so it loads through ReadXml instead of LoadFromXml.
            ' Its counterpart in WriteText is GetXmlText.
            childNode = xmlNodeIn.SelectSingleNode("SignalledLoS")
            If childNode IsNot Nothing Then
                _SignalledLoS.ReadXml(childNode)
            End If

            childNode = xmlNodeIn.SelectSingleNode("MeanDelayPerPCU")
            If childNode IsNot Nothing Then
                _MeanDelayPerPCU.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("UniformDelay")
            If childNode IsNot Nothing Then
                _UniformDelay.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("RandomPlusOversatDelay")
            If childNode IsNot Nothing Then
                _RandomPlusOversatDelay.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("TotalDelay")
            If childNode IsNot Nothing Then
                _TotalDelay.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("UnweightedCostOfDelay")
            If childNode IsNot Nothing Then
                _UnweightedCostOfDelay.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("WeightedCostOfDelay")
            If childNode IsNot Nothing Then
                _WeightedCostOfDelay.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("MeanStopsPerPCU")
            If childNode IsNot Nothing Then
                _MeanStopsPerPCU.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("UniformStops")
            If childNode IsNot Nothing Then
                _UniformStops.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("RandomStops")
            If childNode IsNot Nothing Then
                _RandomStops.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("TotalStops")
            If childNode IsNot Nothing Then
                _TotalStops.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("UnweightedCostOfStops")
            If childNode IsNot Nothing Then
                _UnweightedCostOfStops.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("WeightedCostOfStops")
            If childNode IsNot Nothing Then
                _WeightedCostOfStops.LoadFromXml(childNode)
            End If
        End Sub

        ''' <summary>
        ''' This writes one StopsAndDelays element holding all fourteen values in a fixed order.
        ''' That order matches the declaration order, not the order WriteXml reads in. If the schema
        ''' is not permitted for this object, nothing at all is written, not even an empty element.
        ''' </summary>
        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            Dim strXML As String

            ' Returning early here means a parent writer must cope with this element being absent
            ' from its output.
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                Exit Sub
            End If

            ' The opening tag ends with a line break, but the fourteen child elements use Write.
            ' All of them, together with the closing tag, therefore end up on one following line.
            writer.WriteLine("<StopsAndDelays>")
            ' An empty value string becomes a self-closing element. For example, "" writes
            ' <MeanCruiseTimePerPCU/>, and "12.5" writes
            ' <MeanCruiseTimePerPCU>12.5</MeanCruiseTimePerPCU>. The value string is inserted
            ' exactly as returned by ToXmlValue.
            strXML = _MeanCruiseTimePerPCU.ToXmlValue()
            If strXML = "" Then
                writer.Write("<MeanCruiseTimePerPCU/>")
            Else
                writer.Write("<MeanCruiseTimePerPCU>" & strXML & "</MeanCruiseTimePerPCU>")
            End If
            ' Like WriteXml, this uses the MetaString's own method, GetXmlText, instead of
            ' ToXmlValue. The empty-string rule is the same as for the other fields.
            strXML = _SignalledLoS.GetXmlText()
            If strXML = "" Then
                writer.Write("<SignalledLoS/>")
            Else
                writer.Write("<SignalledLoS>" & strXML & "</SignalledLoS>")
            End If
            strXML = _MeanDelayPerPCU.ToXmlValue()
            If strXML = "" Then
                writer.Write("<MeanDelayPerPCU/>")
            Else
                writer.Write("<MeanDelayPerPCU>" & strXML & "</MeanDelayPerPCU>")
            End If
            strXML = _UniformDelay.ToXmlValue()
            If strXML = "" Then
                writer.Write("<UniformDelay/>")
            Else
                writer.Write("<UniformDelay>" & strXML & "</UniformDelay>")
            End If
            strXML = _RandomPlusOversatDelay.ToXmlValue()
            If strXML = "" Then
                writer.Write("<RandomPlusOversatDelay/>")
            Else
                writer.Write("<RandomPlusOversatDelay>" & strXML & "</RandomPlusOversatDelay>")
            End If
            strXML = _TotalDelay.ToXmlValue()
            If strXML = "" Then
                writer.Write("<TotalDelay/>")
            Else
                writer.Write("<TotalDelay>" & strXML & "</TotalDelay>")
            End If
            strXML = _UnweightedCostOfDelay.ToXmlValue()
            If strXML = "" Then
                writer.Write("<UnweightedCostOfDelay/>")
            Else
                writer.Write("<UnweightedCostOfDelay>" & strXML & "</UnweightedCostOfDelay>")
            End If
            strXML = _WeightedCostOfDelay.ToXmlValue()
            If strXML = "" Then
                writer.Write("<WeightedCostOfDelay/>")
            Else
                writer.Write("<WeightedCostOfDelay>" & strXML & "</WeightedCostOfDelay>")
            End If
            strXML = _MeanStopsPerPCU.ToXmlValue()
            If strXML = "" Then
                writer.Write("<MeanStopsPerPCU/>")
            Else
                writer.Write("<MeanStopsPerPCU>" & strXML & "</MeanStopsPerPCU>")
            End If
            strXML = _UniformStops.ToXmlValue()
            If strXML = "" Then
                writer.Write("<UniformStops/>")
            Else
                writer.Write("<UniformStops>" & strXML & "</UniformStops>")
            End If
            strXML = _RandomStops.ToXmlValue()
            If strXML = "" Then
                writer.Write("<RandomStops/>")
            Else
                writer.Write("<RandomStops>" & strXML & "</RandomStops>")
            End If
            strXML = _TotalStops.ToXmlValue()
            If strXML = "" Then
                writer.Write("<TotalStops/>")
            Else
                writer.Write("<TotalStops>" & strXML & "</TotalStops>")
            End If
            strXML = _UnweightedCostOfStops.ToXmlValue()
            If strXML = "" Then
                writer.Write("<UnweightedCostOfStops/>")
            Else
                writer.Write("<UnweightedCostOfStops>" & strXML & "</UnweightedCostOfStops>")
            End If
            strXML = _WeightedCostOfStops.ToXmlValue()
            If strXML = "" Then
                writer.Write("<WeightedCostOfStops/>")
            Else
                writer.Write("<WeightedCostOfStops>" & strXML & "</WeightedCostOfStops>")
            End If

            ' WriteLine ends the output with a line break, so the next element the caller writes
            ' starts on a new line.
            writer.WriteLine("</StopsAndDelays>")
        End Sub

#End Region

#Region "Data Changed Event"

        ''' <summary>
        ''' Listeners attached here receive changes from all fourteen fields without having to
        ''' subscribe to each one separately.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' One handler serves every field. It relies on the WithEvents declarations, so a field
        ''' that is replaced or set to Nothing no longer reaches it.
        ''' </summary>
        Private Sub OnDataChanged(sender As IHierarchyNode, args As IDataChangeArgs) Handles _
            _MeanCruiseTimePerPCU.DataChangedEvent, _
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
            ' The original sender is passed on unchanged, so listeners see the individual field as
            ' the source, not this object. They must use args or sender to tell which value
            ' changed.
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

#End Region
    End Class

End Namespace
