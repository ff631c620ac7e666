' Holds the flow values, journey times and journey distances of one flow element in one time
' segment, together with a list of NormalFlows child items, as a node in a schema-driven data
' tree. The constructors create each value item against a schema reached through the parent or
' copied from another instance, optionally set default values, and then hook the change events so
' that changes surface through DataChangedEvent. Leaves and LeafNames are parallel arrays matched
' by index, and AddChild, WriteXml and WriteText all walk them together, so the two arrays must
' keep the same length and order. Merge builds an empty structural copy under a new parent and
' then lets AddChild copy the values and merge each list item into it. WriteText writes nothing
' when PermittedTrafficChecker rejects the schema, and it writes the "@"-prefixed leaf as an
' attribute rather than as an element.
Namespace TransytResults
''' <summary>
''' The flows and journey results of one assignment matrix element in one time segment.
''' </summary>
Public Class AssignmentFlowResult
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.ITimeSegmentItem, IFlowMatrixFlowAndResult

    ''' <summary>
    ''' Raised only by OnChildDataChanged, for a change in any value item or in the NormalFlows
    ''' collection; the sender is the child that changed, not this object.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set by the constructors and cleared in Dispose, so a disposed instance no longer refers to
    ''' its FlowElement.
    ''' </summary>
    Private _Parent As FlowElement
    Public ReadOnly Property Parent As FlowElement
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Gives IHierarchyNode consumers the same parent, typed as IModelObject; it is private, so
    ''' code using the class directly goes through the typed Parent.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Backed by _Schema and assigned only in the constructors; WriteText passes it to the
    ''' permission check.
    ''' </summary>
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    ''' <summary>
    ''' Backed by _IsDisposed, which Dispose(Boolean) sets on every call.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    ''' <summary>
    ''' The only leaf whose LeafNames entry starts with "@", so WriteXml selects it as an XML
    ''' attribute and WriteText writes it as the TimeSegment attribute instead of a child element.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AttTimesegment As DataTypes.ReportedIntField Implements Core.ITimeSegmentItem.AttTimesegment
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NewNormalStorage As DataTypes.BoolDataItem Implements IFlowMatrixFlowAndResult.NewNormalStorage
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NormalFlow As DataTypes.PcuFlowItem Implements IFlowMatrixFlowAndResult.NormalFlow
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NormalFlowPCU As DataTypes.FlowPcuNode Implements IFlowMatrixFlowAndResult.NormalFlowPCU
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NormalFlowVeh As DataTypes.FlowNode Implements IFlowMatrixFlowAndResult.NormalFlowVeh
    ''' <summary>
    ''' Not part of IFlowMatrixFlowAndResult, so interface consumers can't reach it, but it is in
    ''' Leaves and is therefore copied, loaded and written like the other values.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ExcelRef As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BusFlow As DataTypes.PcuFlowItem Implements IFlowMatrixFlowAndResult.BusFlow
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BusFlowPCU As DataTypes.FlowPcuNode Implements IFlowMatrixFlowAndResult.BusFlowPCU
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BusFlowVeh As DataTypes.FlowNode Implements IFlowMatrixFlowAndResult.BusFlowVeh
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TramFlow As DataTypes.PcuFlowItem Implements IFlowMatrixFlowAndResult.TramFlow
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TramFlowPCU As DataTypes.FlowPcuNode Implements IFlowMatrixFlowAndResult.TramFlowPCU
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TramFlowVeh As DataTypes.FlowNode Implements IFlowMatrixFlowAndResult.TramFlowVeh
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianFlow As DataTypes.FlowPcuNode Implements IFlowMatrixFlowAndResult.PedestrianFlow
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AvgJourneyTime As DataTypes.SecondMetricItemB Implements IFlowMatrixFlowAndResult.AvgJourneyTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NormalJourneyTime As DataTypes.SecondMetricItemB Implements IFlowMatrixFlowAndResult.NormalJourneyTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BusJourneyTime As DataTypes.SecondMetricItemB Implements IFlowMatrixFlowAndResult.BusJourneyTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TramJourneyTime As DataTypes.SecondMetricItemB Implements IFlowMatrixFlowAndResult.TramJourneyTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianJourneyTime As DataTypes.SecondMetricItemB Implements IFlowMatrixFlowAndResult.PedestrianJourneyTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AvgJourneyDist As DataTypes.DistanceNode Implements IFlowMatrixFlowAndResult.AvgJourneyDist
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NormalJourneyDist As DataTypes.DistanceNode Implements IFlowMatrixFlowAndResult.NormalJourneyDist
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BusJourneyDist As DataTypes.DistanceNode Implements IFlowMatrixFlowAndResult.BusJourneyDist
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TramJourneyDist As DataTypes.DistanceNode Implements IFlowMatrixFlowAndResult.TramJourneyDist
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianJourneyDist As DataTypes.DistanceNode Implements IFlowMatrixFlowAndResult.PedestrianJourneyDist
    ''' <summary>
    ''' Last entry in Leaves, so WriteText writes it as the final value element, just before the
    ''' NormalFlows items.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ResultSetDataGroup As DataTypes.ResultSetField
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on OnChildDataChanged picks up the collection's
    ''' DataChangedEvent; the value items are wired separately in HookChildren.
    ''' </summary>
    Private WithEvents _NormalFlowss As Core.CollectionNode(Of TRANSYTDataModel.TRANSYTData.AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property NormalFlowss As Core.ISchemaList(Of TRANSYTDataModel.TRANSYTData.AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows)
        Get
            Return _NormalFlowss
        End Get
    End Property
    ''' <summary>
    ''' Exposes the same collection to IFlowMatrixFlowAndResult callers as a read-only enumerable of
    ''' INormalFlowType.
    ''' </summary>
    Private ReadOnly Property NormalFlowsInterface As Core.ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.INormalFlowType) Implements TransytResults.IFlowMatrixFlowAndResult.NormalFlows
        Get
            Return _NormalFlowss
        End Get
    End Property

    ''' <summary>
    ''' Delegates with SetDefaults True, so a newly created item starts with initialised values.
    ''' </summary>
    Public Sub New(ByVal parentIn As FlowElement)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "FlowsAndResults" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As FlowElement, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("FlowsAndResults")
        ' Value items are created with Me as owner and a schema name; the "TimeSegment" given here
        ' has no "@", unlike its LeafNames entry, which is an XPath used for selection.
        _AttTimesegment = New DataTypes.ReportedIntField(Me, "TimeSegment")
        _NewNormalStorage = New DataTypes.BoolDataItem(Me, "NewNormalStorage")
        _NormalFlow = New DataTypes.PcuFlowItem(Me, "NormalFlow")
        _NormalFlowPCU = New DataTypes.FlowPcuNode(Me, "NormalFlowPCU")
        _NormalFlowVeh = New DataTypes.FlowNode(Me, "NormalFlowVeh")
        _ExcelRef = New Framework.DataModel.Types.MetaString(Me, "ExcelRef")
        _BusFlow = New DataTypes.PcuFlowItem(Me, "BusFlow")
        _BusFlowPCU = New DataTypes.FlowPcuNode(Me, "BusFlowPCU")
        _BusFlowVeh = New DataTypes.FlowNode(Me, "BusFlowVeh")
        _TramFlow = New DataTypes.PcuFlowItem(Me, "TramFlow")
        _TramFlowPCU = New DataTypes.FlowPcuNode(Me, "TramFlowPCU")
        _TramFlowVeh = New DataTypes.FlowNode(Me, "TramFlowVeh")
        _PedestrianFlow = New DataTypes.FlowPcuNode(Me, "PedestrianFlow")
        _AvgJourneyTime = New DataTypes.SecondMetricItemB(Me, "AvgJourneyTime")
        _NormalJourneyTime = New DataTypes.SecondMetricItemB(Me, "NormalJourneyTime")
        _BusJourneyTime = New DataTypes.SecondMetricItemB(Me, "BusJourneyTime")
        _TramJourneyTime = New DataTypes.SecondMetricItemB(Me, "TramJourneyTime")
        _PedestrianJourneyTime = New DataTypes.SecondMetricItemB(Me, "PedestrianJourneyTime")
        _AvgJourneyDist = New DataTypes.DistanceNode(Me, "AvgJourneyDist")
        _NormalJourneyDist = New DataTypes.DistanceNode(Me, "NormalJourneyDist")
        _BusJourneyDist = New DataTypes.DistanceNode(Me, "BusJourneyDist")
        _TramJourneyDist = New DataTypes.DistanceNode(Me, "TramJourneyDist")
        _PedestrianJourneyDist = New DataTypes.DistanceNode(Me, "PedestrianJourneyDist")
        _ResultSetDataGroup = New DataTypes.ResultSetField(Me, "ResultSetDataGroup")
        _NormalFlowss = New Core.CollectionNode(Of TRANSYTDataModel.TRANSYTData.AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows)(Me, "NormalFlows")
        ' Only the value items from TimeSegment to PedestrianJourneyDist are initialised here;
        ' WriteXml creates child items with False because their values are loaded straight after.
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimesegment)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NewNormalStorage)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalFlow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalFlowPCU)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalFlowVeh)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcelRef)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusFlow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusFlowPCU)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusFlowVeh)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramFlow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramFlowPCU)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramFlowVeh)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianFlow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AvgJourneyTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalJourneyTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusJourneyTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramJourneyTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianJourneyTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AvgJourneyDist)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalJourneyDist)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusJourneyDist)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramJourneyDist)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianJourneyDist)
        End If
        ' Must run after every leaf field has been assigned, because Leaves reads the fields and
        ' AddHandler on a Nothing entry would fail.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As FlowElement, ByVal itemToClone As AssignmentFlowResult)
        ' parentIn can be a different FlowElement from itemToClone's parent; the schema is copied
        ' from the source, so no lookup through parentIn takes place.
        _Parent = parentIn
        _Schema = itemToClone.Schema
        ' Each value item reuses the source item's schema object but starts with no copied value;
        ' AddChild copies the values later.
        _AttTimesegment = New DataTypes.ReportedIntField(Me, itemToClone._AttTimesegment.Schema)
        _NewNormalStorage = New DataTypes.BoolDataItem(Me, itemToClone._NewNormalStorage.Schema)
        _NormalFlow = New DataTypes.PcuFlowItem(Me, itemToClone._NormalFlow.Schema)
        _NormalFlowPCU = New DataTypes.FlowPcuNode(Me, itemToClone._NormalFlowPCU.Schema)
        _NormalFlowVeh = New DataTypes.FlowNode(Me, itemToClone._NormalFlowVeh.Schema)
        _ExcelRef = New Framework.DataModel.Types.MetaString(Me, itemToClone._ExcelRef.Schema)
        _BusFlow = New DataTypes.PcuFlowItem(Me, itemToClone._BusFlow.Schema)
        _BusFlowPCU = New DataTypes.FlowPcuNode(Me, itemToClone._BusFlowPCU.Schema)
        _BusFlowVeh = New DataTypes.FlowNode(Me, itemToClone._BusFlowVeh.Schema)
        _TramFlow = New DataTypes.PcuFlowItem(Me, itemToClone._TramFlow.Schema)
        _TramFlowPCU = New DataTypes.FlowPcuNode(Me, itemToClone._TramFlowPCU.Schema)
        _TramFlowVeh = New DataTypes.FlowNode(Me, itemToClone._TramFlowVeh.Schema)
        _PedestrianFlow = New DataTypes.FlowPcuNode(Me, itemToClone._PedestrianFlow.Schema)
        _AvgJourneyTime = New DataTypes.SecondMetricItemB(Me, itemToClone._AvgJourneyTime.Schema)
        _NormalJourneyTime = New DataTypes.SecondMetricItemB(Me, itemToClone._NormalJourneyTime.Schema)
        _BusJourneyTime = New DataTypes.SecondMetricItemB(Me, itemToClone._BusJourneyTime.Schema)
        _TramJourneyTime = New DataTypes.SecondMetricItemB(Me, itemToClone._TramJourneyTime.Schema)
        _PedestrianJourneyTime = New DataTypes.SecondMetricItemB(Me, itemToClone._PedestrianJourneyTime.Schema)
        _AvgJourneyDist = New DataTypes.DistanceNode(Me, itemToClone._AvgJourneyDist.Schema)
        _NormalJourneyDist = New DataTypes.DistanceNode(Me, itemToClone._NormalJourneyDist.Schema)
        _BusJourneyDist = New DataTypes.DistanceNode(Me, itemToClone._BusJourneyDist.Schema)
        _TramJourneyDist = New DataTypes.DistanceNode(Me, itemToClone._TramJourneyDist.Schema)
        _PedestrianJourneyDist = New DataTypes.DistanceNode(Me, itemToClone._PedestrianJourneyDist.Schema)
        _ResultSetDataGroup = New DataTypes.ResultSetField(Me, itemToClone._ResultSetDataGroup.Schema)
        ' The new collection starts empty and is filled by AddChild with merged copies of the
        ' source items.
        _NormalFlowss = New Core.CollectionNode(Of TRANSYTDataModel.TRANSYTData.AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows)(Me, itemToClone._NormalFlowss.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' Builds a new array on every call, with the order matching LeafNames index for index; a
        ' new value item has to be added to both arrays at the same position.
        Return New Core.IXmlTextSerializable() {_AttTimesegment, _NewNormalStorage, _NormalFlow, _NormalFlowPCU, _NormalFlowVeh, _ExcelRef, _BusFlow, _BusFlowPCU, _BusFlowVeh, _TramFlow, _TramFlowPCU, _TramFlowVeh, _PedestrianFlow, _AvgJourneyTime, _NormalJourneyTime, _BusJourneyTime, _TramJourneyTime, _PedestrianJourneyTime, _AvgJourneyDist, _NormalJourneyDist, _BusJourneyDist, _TramJourneyDist, _PedestrianJourneyDist, _ResultSetDataGroup}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"@TimeSegment", "NewNormalStorage", "NormalFlow", "NormalFlowPCU", "NormalFlowVeh", "ExcelRef", "BusFlow", "BusFlowPCU", "BusFlowVeh", "TramFlow", "TramFlowPCU", "TramFlowVeh", "PedestrianFlow", "AvgJourneyTime", "NormalJourneyTime", "BusJourneyTime", "TramJourneyTime", "PedestrianJourneyTime", "AvgJourneyDist", "NormalJourneyDist", "BusJourneyDist", "TramJourneyDist", "PedestrianJourneyDist", "ResultSetDataGroup"}
    Private Sub HookChildren()
        ' Each leaf forwards its DataChangedEvent to OnChildDataChanged, which re-raises it on
        ' this object.
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False, or when the object is already disposed, nothing is released;
        ' only the flag is set.
        If Not _IsDisposed AndAlso disposing Then
            ' Unhooks before disposing so that a disposed leaf no longer reaches this object; the
            ' DirectCast throws InvalidCastException for any leaf that does not implement
            ' IDisposable.
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                DirectCast(child, IDisposable).Dispose()
            Next
            ' List items are disposed before the collection is cleared, so no item is left
            ' undisposed when its reference is dropped.
            For Each childItem As TRANSYTDataModel.TRANSYTData.AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows In _NormalFlowss
                childItem.Dispose()
            Next
            NormalFlowss.Clear()
            ' Setting a WithEvents field to Nothing also detaches the handler bound by the Handles
            ' clause.
            _NormalFlowss = Nothing
            _Parent = Nothing
        End If
        ' Set on every call, so a second call does nothing.
        _IsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Nothing remains for a finalizer to do after the explicit dispose, so finalization is
        ' suppressed.
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' Throws InvalidCastException if parentNode is not a FlowElement; the clone takes Me's
        ' schemas but gets parentNode as its parent.
        Dim cloneObject As New AssignmentFlowResult(DirectCast(parentNode, FlowElement), Me)
        ' Copies from the original (Me) into the clone, which becomes the owner of the copied
        ' values.
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a AssignmentFlowResult, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Throws InvalidCastException if dataNode is any other node type.
        Dim dataToClone As AssignmentFlowResult = DirectCast(dataNode, AssignmentFlowResult)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Pairs leaves by index, which depends on both instances returning Leaves in the same
        ' order; each leaf's own AddChild carries out the copy.
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        NormalFlowss.Clear()
        ' Each source item is merged with Me as its new parent, so this instance holds new items
        ' instead of sharing the source's items; an empty source list leaves this list empty.
        For Each childItem As TRANSYTDataModel.TRANSYTData.AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows In dataToClone._NormalFlowss
            _NormalFlowss.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim xmlNode As System.Xml.XmlNode
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Takes the first match only: an attribute for "@TimeSegment" and a child element for
            ' every other name.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            ' A missing element leaves the current value as it is; for example, with no BusFlow
            ' element BusFlow keeps its constructor or previous value, and with SetDefaults False
            ' that means an uninitialised value.
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        ' Unlike the values, the list is replaced: with no NormalFlows elements in sourceNode it
        ' ends up empty.
        NormalFlowss.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("NormalFlows")
            ' Created with SetDefaults False because WriteXml fills in its values on the next
            ' line.
            Dim childItem As New TRANSYTDataModel.TRANSYTData.AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows(Me, False)
            childItem.WriteXml(childNode)
            _NormalFlowss.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the FlowsAndResults element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' A rejected schema produces no output at all, and none of the child items are written
        ' either.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.Write("<FlowsAndResults")
        ' The attribute value is written exactly as GetXmlText returns it, with no escaping added
        ' here.
        writer.Write(" TimeSegment=""" & DirectCast(_AttTimesegment, Core.IXmlTextSerializable).GetXmlText() & """")
        writer.WriteLine(">")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Attribute leaves have already been written on the opening tag.
            If LeafNames(index).StartsWith("@") Then Continue For
            Dim dataString As String = myLeaves(index).GetXmlText()
            ' For example, an ExcelRef whose text is empty is written as <ExcelRef/>.
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' List items follow all the value elements, and each writes its own element and applies
        ' its own permission check.
        For Each childItem As TRANSYTDataModel.TRANSYTData.AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows In _NormalFlowss
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</FlowsAndResults>")
    End Sub

    ''' <summary>
    ''' The flow item of one vehicle type: buses, trams or pedestrians. General traffic (Kind0) has
    ''' no single item here and throws, as on OdMatrixFlowResult.
    ''' </summary>
    Public Function GetFlow(ByVal vehicleType As TRANSYTDataModel.Utilities.VehicleType) As DataTypes.DoubleField
        ' Buses and trams return their PcuFlowItem and pedestrians return their FlowPcuNode, each
        ' as the shared DoubleField type.
        Select Case vehicleType
            Case TRANSYTDataModel.Utilities.VehicleType.Kind1
                Return Me.BusFlow
            Case TRANSYTDataModel.Utilities.VehicleType.Kind2
                Return Me.TramFlow
            Case TRANSYTDataModel.Utilities.VehicleType.Kind3
                Return Me.PedestrianFlow
            Case Else
                ' Reached for any value other than Kind1, Kind2 and Kind3, including Kind0.
                Throw New NotImplementedException("Unsupported vehicle type.")
        End Select
    End Function

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _NormalFlowss.DataChangedEvent
        ' Serves both paths: the leaves are wired through AddHandler in HookChildren and the
        ' collection through the Handles clause.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
