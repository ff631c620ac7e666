' Holds the stops-and-delays part of a results collection as fourteen result fields, each owned by
' this object. An instance is built in one of two ways. The first builds it fresh under a
' CollectionResults parent, optionally with default values. The second builds an empty shell that
' reuses another instance's field schemas, and Merge pairs that shell constructor with AddChild to
' produce a value copy under a new parent. WriteXml loads field values from an XML node, and
' WriteText writes them back out as XML text, but only when the permitted-traffic check accepts
' this object. Change events from every field are re-raised as this object's own event, and
' Dispose releases every field and the parent link.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Framework.DataModel.Types

Namespace TRANSYTDataModel.TRANSYTData
    Public Class CollectionResultsStopsAndDelays
        Implements IDisposable, IModelObject, IResultsStopsAndDelays

        ''' <summary>
        ''' Raised only from OnChildDataChanged, whenever one of the fourteen fields raises its own
        ''' DataChangedEvent; the sender passed on is that field, not this object.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Not ReadOnly because Dispose sets it to Nothing; the defaulting constructor reads its
        ''' Schema to locate this block's schema element.
        ''' </summary>
        Private _Parent As CollectionResults
        ''' <summary>
        ''' Set once in whichever constructor runs: either the parent schema's child named
        ''' StopsAndDelays, or the same reference held by the instance being cloned. WriteText
        ''' passes it to the permission check.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement
        ''' <summary>
        ''' Every field is declared WithEvents, so OnChildDataChanged is attached when a constructor
        ''' assigns it and detached when Dispose sets it to Nothing.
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

#Region " Properties "

        Public ReadOnly Property Parent() As CollectionResults
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Explicit IHierarchyNode implementation that returns the same object as Parent, typed as
        ''' IModelObject; it returns Nothing after Dispose.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' A clone made through the cloning constructor holds this same schema reference, so both
        ''' instances report the same schema element.
        ''' </summary>
        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Each field property returns the stored field object itself, because WithEvents fields
        ''' are class or interface types. A caller changing it changes this block's data directly,
        ''' and after Dispose every one of these properties returns Nothing.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property MeanCruiseTimePerPCU() As DoubleField Implements IResultsStopsAndDelays.MeanCruiseTimePerPCU
            Get
                Return _MeanCruiseTimePerPCU
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property SignalledLoS() As MetaString Implements IResultsStopsAndDelays.SignalledLoS
            Get
                Return _SignalledLoS
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MeanDelayPerPCU() As VehicleFlowItem Implements IResultsStopsAndDelays.MeanDelayPerPCU
            Get
                Return _MeanDelayPerPCU
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property UniformDelay() As NestedMeasureNode Implements IResultsStopsAndDelays.UniformDelay
            Get
                Return _UniformDelay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property RandomPlusOversatDelay() As NestedMeasureNode Implements IResultsStopsAndDelays.RandomPlusOversatDelay
            Get
                Return _RandomPlusOversatDelay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property TotalDelay() As NestedMeasureNode Implements IResultsStopsAndDelays.TotalDelay
            Get
                Return _TotalDelay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property UnweightedCostOfDelay() As DoubleField Implements IResultsStopsAndDelays.UnweightedCostOfDelay
            Get
                Return _UnweightedCostOfDelay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfDelay() As DoubleField Implements IResultsStopsAndDelays.WeightedCostOfDelay
            Get
                Return _WeightedCostOfDelay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MeanStopsPerPCU() As DoubleField Implements IResultsStopsAndDelays.MeanStopsPerPCU
            Get
                Return _MeanStopsPerPCU
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property UniformStops() As DoubleField Implements IResultsStopsAndDelays.UniformStops
            Get
                Return _UniformStops
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property RandomStops() As DoubleField Implements IResultsStopsAndDelays.RandomStops
            Get
                Return _RandomStops
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property TotalStops() As DoubleField Implements IResultsStopsAndDelays.TotalStops
            Get
                Return _TotalStops
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property UnweightedCostOfStops() As DoubleField Implements IResultsStopsAndDelays.UnweightedCostOfStops
            Get
                Return _UnweightedCostOfStops
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfStops() As DoubleField Implements IResultsStopsAndDelays.WeightedCostOfStops
            Get
                Return _WeightedCostOfStops
            End Get
        End Property

#End Region 'Properties

#Region " Constructor "

        ''' <summary>
        ''' Overload that always applies default values to the fields.
        ''' </summary>
        Public Sub New(ByVal parentIn As CollectionResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Creates each field with Me as owner and a name string; the same strings are the element
        ''' names that WriteXml looks up and WriteText emits.
        ''' </summary>
        Public Sub New(ByVal parentIn As CollectionResults, ByVal SetDefaults As Boolean)
            MyBase.New()
            _Parent = parentIn
            ' Reads parentIn.Schema, so passing Nothing fails here with a NullReferenceException
            ' before any field exists.
            _Schema = _Parent.Schema.Children("StopsAndDelays")
            ' Fields are assigned before any defaults are applied, so the WithEvents wiring is
            ' already in place and any DataChangedEvent raised during initialisation is forwarded
            ' by OnChildDataChanged.
            Me._MeanCruiseTimePerPCU = New DoubleField(Me, "MeanCruiseTimePerPCU")
            Me._SignalledLoS = New MetaString(Me, "SignalledLoS")
            Me._MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU")
            Me._UniformDelay = New NestedMeasureNode(Me, "UniformDelay")
            Me._RandomPlusOversatDelay = New NestedMeasureNode(Me, "RandomPlusOversatDelay")
            Me._TotalDelay = New NestedMeasureNode(Me, "TotalDelay")
            Me._UnweightedCostOfDelay = New DoubleField(Me, "UnweightedCostOfDelay")
            Me._WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")
            Me._MeanStopsPerPCU = New DoubleField(Me, "MeanStopsPerPCU")
            Me._UniformStops = New DoubleField(Me, "UniformStops")
            Me._RandomStops = New DoubleField(Me, "RandomStops")
            Me._TotalStops = New DoubleField(Me, "TotalStops")
            Me._UnweightedCostOfStops = New DoubleField(Me, "UnweightedCostOfStops")
            Me._WeightedCostOfStops = New DoubleField(Me, "WeightedCostOfStops")
            ' With SetDefaults False the fields stay exactly as their constructors leave them.
            ' With True, eleven fields are passed to InitializeFieldValue; UniformDelay,
            ' RandomPlusOversatDelay and TotalDelay are not among them.
            If SetDefaults Then
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanCruiseTimePerPCU)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SignalledLoS)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UnweightedCostOfDelay)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanStopsPerPCU)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UniformStops)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RandomStops)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalStops)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UnweightedCostOfStops)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfStops)
            End If
        End Sub

        ''' <summary>
        ''' Builds an instance whose fields are bound to the same schema elements as itemToClone's
        ''' fields but copies no values; AddChild must run afterwards to copy data, which is the
        ''' order Merge uses. parentIn is stored but never read here, so a Nothing parent does not
        ''' fail at this point, whereas a Nothing itemToClone throws on its Schema.
        ''' </summary>
        Public Sub New(ByVal parentIn As CollectionResults, ByVal itemToClone As CollectionResultsStopsAndDelays)
            MyBase.New()
            _Parent = parentIn
            _Schema = itemToClone.Schema
            Me._MeanCruiseTimePerPCU = New DoubleField(Me, itemToClone._MeanCruiseTimePerPCU.Schema)
            Me._SignalledLoS = New MetaString(Me, itemToClone._SignalledLoS.Schema)
            Me._MeanDelayPerPCU = New VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
            Me._UniformDelay = New NestedMeasureNode(Me, itemToClone._UniformDelay.Schema)
            Me._RandomPlusOversatDelay = New NestedMeasureNode(Me, itemToClone._RandomPlusOversatDelay.Schema)
            Me._TotalDelay = New NestedMeasureNode(Me, itemToClone._TotalDelay.Schema)
            Me._UnweightedCostOfDelay = New DoubleField(Me, itemToClone._UnweightedCostOfDelay.Schema)
            Me._WeightedCostOfDelay = New DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
            Me._MeanStopsPerPCU = New DoubleField(Me, itemToClone._MeanStopsPerPCU.Schema)
            Me._UniformStops = New DoubleField(Me, itemToClone._UniformStops.Schema)
            Me._RandomStops = New DoubleField(Me, itemToClone._RandomStops.Schema)
            Me._TotalStops = New DoubleField(Me, itemToClone._TotalStops.Schema)
            Me._UnweightedCostOfStops = New DoubleField(Me, itemToClone._UnweightedCostOfStops.Schema)
            Me._WeightedCostOfStops = New DoubleField(Me, itemToClone._WeightedCostOfStops.Schema)
        End Sub

#End Region 'Constructor

#Region " IDisposable Support "

        ''' <summary>
        ''' Set at the end of Dispose(Boolean) on every call, including when disposing is False, and
        ''' never reset.
        ''' </summary>
        Private _Disposed As Boolean

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _Disposed
            End Get
        End Property

        ''' <summary>
        ''' Once _Disposed is True the release block is skipped, so a second Dispose does not
        ''' dispose the fields again or hit their cleared references. When disposing is False
        ''' nothing is released, yet the object is still marked disposed.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me._Disposed Then
                If disposing Then
                    ' Each field is disposed and then cleared; clearing a WithEvents field also
                    ' unhooks OnChildDataChanged, so events from a field still referenced
                    ' elsewhere stop being forwarded.
                    Me._MeanCruiseTimePerPCU.Dispose()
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
                    ' The parent link is dropped last; from here on Parent and
                    ' IHierarchyNode.Parent return Nothing.
                    Me._Parent = Nothing
                End If
            End If
            Me._Disposed = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' The fields have already been released by Dispose(True), so finalization is
            ' suppressed for this object.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Produces a value copy of this block under another results collection. The cloning
        ''' constructor creates fields with the same schemas, then AddChild copies each field's
        ''' value from Me. parent must be a CollectionResults or CType throws InvalidCastException.
        ''' This method only sets the copy's parent link and returns the copy; it does not itself
        ''' add the copy to parent.
        ''' </summary>
        Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentResults As CollectionResults = CType(parent, CollectionResults)
            Dim copy As CollectionResultsStopsAndDelays = New CollectionResultsStopsAndDelays(parentResults, Me)
            copy.AddChild(Me)
            Return copy
        End Function

        ''' <summary>
        ''' Copies rather than adds: each of the fourteen fields is overwritten, through CopyFrom,
        ''' with the matching field of sourceItem. sourceItem must be a
        ''' CollectionResultsStopsAndDelays or CType throws InvalidCastException. Calling this on a
        ''' disposed instance fails, because its fields are Nothing. Any change events that CopyFrom
        ''' raises are forwarded through OnChildDataChanged.
        ''' </summary>
        Public Sub AddChild(ByVal sourceItem As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim ssourceItem As CollectionResultsStopsAndDelays = CType(sourceItem, CollectionResultsStopsAndDelays)
            Me._MeanCruiseTimePerPCU.CopyFrom(ssourceItem._MeanCruiseTimePerPCU)
            Me._SignalledLoS.CopyFrom(ssourceItem._SignalledLoS)
            Me._MeanDelayPerPCU.CopyFrom(ssourceItem._MeanDelayPerPCU)
            Me._UniformDelay.CopyFrom(ssourceItem._UniformDelay)
            Me._RandomPlusOversatDelay.CopyFrom(ssourceItem._RandomPlusOversatDelay)
            Me._TotalDelay.CopyFrom(ssourceItem._TotalDelay)
            Me._UnweightedCostOfDelay.CopyFrom(ssourceItem._UnweightedCostOfDelay)
            Me._WeightedCostOfDelay.CopyFrom(ssourceItem._WeightedCostOfDelay)
            Me._MeanStopsPerPCU.CopyFrom(ssourceItem._MeanStopsPerPCU)
            Me._UniformStops.CopyFrom(ssourceItem._UniformStops)
            Me._RandomStops.CopyFrom(ssourceItem._RandomStops)
            Me._TotalStops.CopyFrom(ssourceItem._TotalStops)
            Me._UnweightedCostOfStops.CopyFrom(ssourceItem._UnweightedCostOfStops)
            Me._WeightedCostOfStops.CopyFrom(ssourceItem._WeightedCostOfStops)
        End Sub

#End Region 'IDisposable Support

#Region " Serialisation "

        ''' <summary>
        ''' Despite the WriteXml name this loads data: for each field, SelectSingleNode finds the
        ''' first child element of xmlNode with that field's name and loads it into the field. A
        ''' missing element is skipped, and the field keeps its current value, whether a default or
        ''' earlier data. For example, a node containing only a TotalStops child changes _TotalStops
        ''' and leaves the other thirteen fields as they were.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            Dim childNode As System.Xml.XmlNode
            childNode = xmlNode.SelectSingleNode("MeanCruiseTimePerPCU")
            If Not childNode Is Nothing Then
                _MeanCruiseTimePerPCU.LoadFromXml(childNode)
            End If
            childNode = xmlNode.SelectSingleNode("SignalledLoS")
            If Not childNode Is Nothing Then
                ' SignalledLoS is the MetaString field and is loaded through ReadXml; every other
                ' field here uses LoadFromXml.
                _SignalledLoS.ReadXml(childNode)
            End If
            childNode = xmlNode.SelectSingleNode("MeanDelayPerPCU")
            If Not childNode Is Nothing Then
                ' MeanDelayPerPCU is a VehicleFlowItem, and the three delay entries that follow
                ' are NestedMeasureNode objects; all four load from their element through
                ' LoadFromXml, the same as the scalar fields.
                _MeanDelayPerPCU.LoadFromXml(childNode)
            End If
            childNode = xmlNode.SelectSingleNode("UniformDelay")
            If Not childNode Is Nothing Then
                _UniformDelay.LoadFromXml(childNode)
            End If
            childNode = xmlNode.SelectSingleNode("RandomPlusOversatDelay")
            If Not childNode Is Nothing Then
                _RandomPlusOversatDelay.LoadFromXml(childNode)
            End If
            childNode = xmlNode.SelectSingleNode("TotalDelay")
            If Not childNode Is Nothing Then
                _TotalDelay.LoadFromXml(childNode)
            End If
            childNode = xmlNode.SelectSingleNode("UnweightedCostOfDelay")
            If Not childNode Is Nothing Then
                _UnweightedCostOfDelay.LoadFromXml(childNode)
            End If
            childNode = xmlNode.SelectSingleNode("WeightedCostOfDelay")
            If Not childNode Is Nothing Then
                _WeightedCostOfDelay.LoadFromXml(childNode)
            End If
            childNode = xmlNode.SelectSingleNode("MeanStopsPerPCU")
            If Not childNode Is Nothing Then
                _MeanStopsPerPCU.LoadFromXml(childNode)
            End If
            childNode = xmlNode.SelectSingleNode("UniformStops")
            If Not childNode Is Nothing Then
                _UniformStops.LoadFromXml(childNode)
            End If
            childNode = xmlNode.SelectSingleNode("RandomStops")
            If Not childNode Is Nothing Then
                _RandomStops.LoadFromXml(childNode)
            End If
            childNode = xmlNode.SelectSingleNode("TotalStops")
            If Not childNode Is Nothing Then
                _TotalStops.LoadFromXml(childNode)
            End If
            childNode = xmlNode.SelectSingleNode("UnweightedCostOfStops")
            If Not childNode Is Nothing Then
                _UnweightedCostOfStops.LoadFromXml(childNode)
            End If
            childNode = xmlNode.SelectSingleNode("WeightedCostOfStops")
            If Not childNode Is Nothing Then
                _WeightedCostOfStops.LoadFromXml(childNode)
            End If
        End Sub

        ''' <summary>
        ''' When IsSchemaPermitted rejects this object and its schema, nothing is written at all, so
        ''' the output then contains no StopsAndDelays element rather than an empty one.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                ' Only the opening and closing tags are written with WriteLine; the fourteen field
                ' elements use Write, so they all appear on one line between them.
                streamWriter.WriteLine("<StopsAndDelays>")
                Dim value As String
                value = _MeanCruiseTimePerPCU.ToXmlValue()
                ' An empty value produces a self-closing element, so each field always appears
                ' once in the output. For example, an empty value gives <MeanCruiseTimePerPCU/>,
                ' while 12.5 gives <MeanCruiseTimePerPCU>12.5</MeanCruiseTimePerPCU>. The value is
                ' concatenated as returned; this method does no escaping of its own.
                If value = "" Then
                    streamWriter.Write("<MeanCruiseTimePerPCU/>")
                Else
                    streamWriter.Write("<MeanCruiseTimePerPCU>" & value & "</MeanCruiseTimePerPCU>")
                End If
                ' SignalledLoS supplies its text through GetXmlText rather than ToXmlValue, in
                ' line with its separate ReadXml path when loading.
                value = _SignalledLoS.GetXmlText()
                If value = "" Then
                    streamWriter.Write("<SignalledLoS/>")
                Else
                    streamWriter.Write("<SignalledLoS>" & value & "</SignalledLoS>")
                End If
                value = _MeanDelayPerPCU.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<MeanDelayPerPCU/>")
                Else
                    streamWriter.Write("<MeanDelayPerPCU>" & value & "</MeanDelayPerPCU>")
                End If
                ' The NestedMeasureNode fields are written like the scalar fields: whatever text
                ' ToXmlValue returns is placed unchanged between the element tags, and an empty
                ' result gives a self-closing element.
                value = _UniformDelay.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<UniformDelay/>")
                Else
                    streamWriter.Write("<UniformDelay>" & value & "</UniformDelay>")
                End If
                value = _RandomPlusOversatDelay.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<RandomPlusOversatDelay/>")
                Else
                    streamWriter.Write("<RandomPlusOversatDelay>" & value & "</RandomPlusOversatDelay>")
                End If
                value = _TotalDelay.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<TotalDelay/>")
                Else
                    streamWriter.Write("<TotalDelay>" & value & "</TotalDelay>")
                End If
                value = _UnweightedCostOfDelay.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<UnweightedCostOfDelay/>")
                Else
                    streamWriter.Write("<UnweightedCostOfDelay>" & value & "</UnweightedCostOfDelay>")
                End If
                value = _WeightedCostOfDelay.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<WeightedCostOfDelay/>")
                Else
                    streamWriter.Write("<WeightedCostOfDelay>" & value & "</WeightedCostOfDelay>")
                End If
                value = _MeanStopsPerPCU.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<MeanStopsPerPCU/>")
                Else
                    streamWriter.Write("<MeanStopsPerPCU>" & value & "</MeanStopsPerPCU>")
                End If
                value = _UniformStops.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<UniformStops/>")
                Else
                    streamWriter.Write("<UniformStops>" & value & "</UniformStops>")
                End If
                value = _RandomStops.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<RandomStops/>")
                Else
                    streamWriter.Write("<RandomStops>" & value & "</RandomStops>")
                End If
                value = _TotalStops.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<TotalStops/>")
                Else
                    streamWriter.Write("<TotalStops>" & value & "</TotalStops>")
                End If
                value = _UnweightedCostOfStops.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<UnweightedCostOfStops/>")
                Else
                    streamWriter.Write("<UnweightedCostOfStops>" & value & "</UnweightedCostOfStops>")
                End If
                value = _WeightedCostOfStops.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<WeightedCostOfStops/>")
                Else
                    streamWriter.Write("<WeightedCostOfStops>" & value & "</WeightedCostOfStops>")
                End If
                ' The closing tag is written only inside the permitted branch, so the opening and
                ' closing tags are always emitted together or not at all.
                streamWriter.WriteLine("</StopsAndDelays>")
            End If
        End Sub

#End Region 'Serialisation

        ''' <summary>
        ''' One handler serves all fourteen fields. It re-raises with the original sender and
        ''' arguments, so a listener on this block can identify the changed field by comparing
        ''' sender with the field properties.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _MeanCruiseTimePerPCU.DataChangedEvent, _SignalledLoS.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _UniformDelay.DataChangedEvent, _RandomPlusOversatDelay.DataChangedEvent, _TotalDelay.DataChangedEvent, _UnweightedCostOfDelay.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _MeanStopsPerPCU.DataChangedEvent, _UniformStops.DataChangedEvent, _RandomStops.DataChangedEvent, _TotalStops.DataChangedEvent, _UnweightedCostOfStops.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class
End Namespace
