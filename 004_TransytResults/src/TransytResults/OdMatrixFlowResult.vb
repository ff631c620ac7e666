' Holds the flow and journey results for one time segment of an OD matrix flow element, as a node
' in a schema-driven data hierarchy whose schema is the parent's "FlowsAndResults" child. The
' constructors create every typed field against that schema, and changes in any field are
' re-raised through one DataChangedEvent. WriteXml loads values from an XmlNode, WriteText emits
' the element as raw text, and Merge plus AddChild produce a value copy under another parent. The
' Direction Methods map the vehicle kinds Kind0 to Kind3 onto the Normal, Bus, Tram and Pedestrian
' fields. Dispose releases every field and the parent, after which the accessors return Nothing.
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Namespace TransytResults
''' <summary>
''' Most public properties exist to satisfy IFlowMatrixFlowAndResult, so callers holding only that
''' interface reach the same field objects that this class reads, writes and serializes.
''' </summary>
Public Class OdMatrixFlowResult
	Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.ITimeSegmentItem, IFlowMatrixFlowAndResult

	''' <summary>
	''' Raised only from OnDataChanged, which passes the original child as sender, so listeners can
	''' tell which field changed rather than seeing this object as the source.
	''' </summary>
	Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

	''' <summary>
	''' Set by both constructors and cleared by Dispose; SetFlowPair walks six Parent levels up from
	''' here, so it needs this reference to be attached to a full hierarchy.
	''' </summary>
	Private _Parent As ODMatrixFlowMatrixFlowelement
	''' <summary>
	''' In the default constructor this is looked up from the parent's schema; in the clone
	''' constructor it is the very schema object of the source instance, so clones share it.
	''' </summary>
	Private ReadOnly _Schema As SchemaModel.SchemaElement
	''' <summary>
	''' Written through IMembershipItem by whatever collection holds this object; nothing else in
	''' this class reads it.
	''' </summary>
	Private _isInCollection As Boolean = False

	Public ReadOnly Property Parent() As ODMatrixFlowMatrixFlowelement
		Get
			Return _Parent
		End Get
	End Property

	''' <summary>
	''' Exposes the typed parent to the hierarchy interface, which sees it only as an IModelObject.
	''' </summary>
	Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
		Get
			Return _Parent
		End Get
	End Property

	Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
		Get
			Return _Schema
		End Get
	End Property

	Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
		Get
			Return _isInCollection
		End Get
		Set(ByVal value As Boolean)
			_isInCollection = value
		End Set
	End Property

	Private WithEvents _AttTimeSegment As DataTypes.ReportedIntField
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property AttTimesegment() As DataTypes.ReportedIntField Implements Core.ITimeSegmentItem.AttTimesegment
		Get
			Return _AttTimeSegment
		End Get
	End Property

	''' <summary>
	''' With SetDefaults True the collection starts with exactly one item, and SetFlowPair for Kind0
	''' writes into the first item, so that call needs at least one item or First() throws
	''' InvalidOperationException.
	''' </summary>
	Private WithEvents _NormalFlowss As Core.CollectionNode(Of ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows)
	''' <summary>
	''' This is the same collection instance as NormalFlowss, exposed as an enumerable of the
	''' interface type to satisfy IFlowMatrixFlowAndResult.
	''' </summary>
	Private ReadOnly Property IFlowAndResult2_NormalFlows() As Core.ISchemaEnumerable(Of INormalFlowType) Implements IFlowMatrixFlowAndResult.NormalFlows
		Get
			Return _NormalFlowss
		End Get
	End Property
	''' <summary>
	''' Typed view of the same collection instance, marked with a second attribute argument of True
	''' where every other field here uses False.
	''' </summary>
	<Core.CollectionItem(True, True)>
	Public ReadOnly Property NormalFlowss() As Core.ISchemaList(Of ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows)
		Get
			Return _NormalFlowss
		End Get
	End Property

	Private WithEvents _NewNormalStorage As DataTypes.BoolDataItem
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property NewNormalStorage() As DataTypes.BoolDataItem Implements IFlowMatrixFlowAndResult.NewNormalStorage
		Get
			Return _NewNormalStorage
		End Get
	End Property

	''' <summary>
	''' SetFlowPair does not write this field for Kind0; it writes NormalFlow on the first
	''' NormalFlowss item and only updates NormalFlowPCU and NormalFlowVeh here.
	''' </summary>
	Private WithEvents _NormalFlow As DataTypes.PcuFlowItem
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property NormalFlow() As DataTypes.PcuFlowItem Implements IFlowMatrixFlowAndResult.NormalFlow
		Get
			Return _NormalFlow
		End Get
	End Property

	Private WithEvents _NormalFlowPCU As DataTypes.FlowPcuNode
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property NormalFlowPCU() As DataTypes.FlowPcuNode Implements IFlowMatrixFlowAndResult.NormalFlowPCU
		Get
			Return _NormalFlowPCU
		End Get
	End Property

	Private WithEvents _NormalFlowVeh As DataTypes.FlowNode
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property NormalFlowVeh() As DataTypes.FlowNode Implements IFlowMatrixFlowAndResult.NormalFlowVeh
		Get
			Return _NormalFlowVeh
		End Get
	End Property

	''' <summary>
	''' Read with ReadXml and written with GetXmlText, unlike the flow fields that use LoadFromXml
	''' and ToXmlValue; the Direction Methods never touch it.
	''' </summary>
	Private WithEvents _ExcelRef As MetaString
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property ExcelRef() As MetaString
		Get
			Return _ExcelRef
		End Get
	End Property

	Private WithEvents _BusFlow As DataTypes.PcuFlowItem
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property BusFlow() As DataTypes.PcuFlowItem Implements IFlowMatrixFlowAndResult.BusFlow
		Get
			Return _BusFlow
		End Get
	End Property

	Private WithEvents _BusFlowPCU As DataTypes.FlowPcuNode
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property BusFlowPCU() As DataTypes.FlowPcuNode Implements IFlowMatrixFlowAndResult.BusFlowPCU
		Get
			Return _BusFlowPCU
		End Get
	End Property

	Private WithEvents _BusFlowVeh As DataTypes.FlowNode
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property BusFlowVeh() As DataTypes.FlowNode Implements IFlowMatrixFlowAndResult.BusFlowVeh
		Get
			Return _BusFlowVeh
		End Get
	End Property

	Private WithEvents _TramFlow As DataTypes.PcuFlowItem
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TramFlow() As DataTypes.PcuFlowItem Implements IFlowMatrixFlowAndResult.TramFlow
		Get
			Return _TramFlow
		End Get
	End Property

	Private WithEvents _TramFlowPCU As DataTypes.FlowPcuNode
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TramFlowPCU() As DataTypes.FlowPcuNode Implements IFlowMatrixFlowAndResult.TramFlowPCU
		Get
			Return _TramFlowPCU
		End Get
	End Property

	Private WithEvents _TramFlowVeh As DataTypes.FlowNode
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TramFlowVeh() As DataTypes.FlowNode Implements IFlowMatrixFlowAndResult.TramFlowVeh
		Get
			Return _TramFlowVeh
		End Get
	End Property

	''' <summary>
	''' A single node with no vehicle counterpart; GetFlowPair pairs it with a fixed 1.0, and
	''' SetFlowPair stores only the pcu part of the incoming flow in it.
	''' </summary>
	Private WithEvents _PedestrianFlow As DataTypes.FlowPcuNode
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property PedestrianFlow() As DataTypes.FlowPcuNode Implements IFlowMatrixFlowAndResult.PedestrianFlow
		Get
			Return _PedestrianFlow
		End Get
	End Property

	''' <summary>
	''' Not returned by GetJourneyTime for any vehicle kind, so it is reached only through this
	''' property, XML loading and copying.
	''' </summary>
	Private WithEvents _AvgJourneyTime As DataTypes.SecondMetricItemB
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property AvgJourneyTime() As DataTypes.SecondMetricItemB Implements IFlowMatrixFlowAndResult.AvgJourneyTime
		Get
			Return _AvgJourneyTime
		End Get
	End Property

	Private WithEvents _NormalJourneyTime As DataTypes.SecondMetricItemB
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property NormalJourneyTime() As DataTypes.SecondMetricItemB Implements IFlowMatrixFlowAndResult.NormalJourneyTime
		Get
			Return _NormalJourneyTime
		End Get
	End Property

	Private WithEvents _BusJourneyTime As DataTypes.SecondMetricItemB
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property BusJourneyTime() As DataTypes.SecondMetricItemB Implements IFlowMatrixFlowAndResult.BusJourneyTime
		Get
			Return _BusJourneyTime
		End Get
	End Property

	Private WithEvents _TramJourneyTime As DataTypes.SecondMetricItemB
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TramJourneyTime() As DataTypes.SecondMetricItemB Implements IFlowMatrixFlowAndResult.TramJourneyTime
		Get
			Return _TramJourneyTime
		End Get
	End Property

	Private WithEvents _PedestrianJourneyTime As DataTypes.SecondMetricItemB
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property PedestrianJourneyTime() As DataTypes.SecondMetricItemB Implements IFlowMatrixFlowAndResult.PedestrianJourneyTime
		Get
			Return _PedestrianJourneyTime
		End Get
	End Property

	''' <summary>
	''' Like AvgJourneyTime, not returned by GetJourneyDist for any vehicle kind.
	''' </summary>
	Private WithEvents _AvgJourneyDist As DataTypes.DistanceNode
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property AvgJourneyDist() As DataTypes.DistanceNode Implements IFlowMatrixFlowAndResult.AvgJourneyDist
		Get
			Return _AvgJourneyDist
		End Get
	End Property

	Private WithEvents _NormalJourneyDist As DataTypes.DistanceNode
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property NormalJourneyDist() As DataTypes.DistanceNode Implements IFlowMatrixFlowAndResult.NormalJourneyDist
		Get
			Return _NormalJourneyDist
		End Get
	End Property

	Private WithEvents _BusJourneyDist As DataTypes.DistanceNode
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property BusJourneyDist() As DataTypes.DistanceNode Implements IFlowMatrixFlowAndResult.BusJourneyDist
		Get
			Return _BusJourneyDist
		End Get
	End Property

	Private WithEvents _TramJourneyDist As DataTypes.DistanceNode
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TramJourneyDist() As DataTypes.DistanceNode Implements IFlowMatrixFlowAndResult.TramJourneyDist
		Get
			Return _TramJourneyDist
		End Get
	End Property

	Private WithEvents _PedestrianJourneyDist As DataTypes.DistanceNode
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property PedestrianJourneyDist() As DataTypes.DistanceNode Implements IFlowMatrixFlowAndResult.PedestrianJourneyDist
		Get
			Return _PedestrianJourneyDist
		End Get
	End Property

	''' <summary>
	''' Serialized with ReadXml and GetXmlText, and merged in AddChild through its own AddChild
	''' rather than CopyFrom, so how its values combine is decided by that type.
	''' </summary>
	Private WithEvents _ResultSetDataGroup As DataTypes.ResultSetField
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property ResultSetDataGroup() As DataTypes.ResultSetField
		Get
			Return _ResultSetDataGroup
		End Get
	End Property

	''' <summary>
	''' Convenience form that always applies defaults, giving a field set ready for editing with one
	''' NormalFlows item.
	''' </summary>
	Public Sub New(ByVal parentIn As ODMatrixFlowMatrixFlowelement)
		Me.New(parentIn, True)
	End Sub
	''' <summary>
	''' _Parent must be set first because the schema comes from it, and every field must exist
	''' before the SetDefaults block uses it. Each name string matches the element name used in
	''' WriteXml and WriteText, so renaming a field means changing all three places.
	''' </summary>
	Public Sub New(ByVal parentIn As ODMatrixFlowMatrixFlowelement, ByVal SetDefaults As Boolean)
		_Parent = parentIn
		' The same "FlowsAndResults" name is the tag WriteText writes, so schema and output stay
		' in step.
		_Schema = _Parent.Schema.Children("FlowsAndResults")
		_AttTimeSegment = New DataTypes.ReportedIntField(Me, "TimeSegment")
		_NormalFlowss = New Core.CollectionNode(Of ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows)(Me, "NormalFlows")
		_NewNormalStorage = New DataTypes.BoolDataItem(Me, "NewNormalStorage")
		_NormalFlow = New DataTypes.PcuFlowItem(Me, "NormalFlow")
		_NormalFlowPCU = New DataTypes.FlowPcuNode(Me, "NormalFlowPCU")
		_NormalFlowVeh = New DataTypes.FlowNode(Me, "NormalFlowVeh")
		_ExcelRef = New MetaString(Me, "ExcelRef")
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
		' False is used when values are about to be loaded, as WriteXml does for its NormalFlows
		' items, so the fields stay as constructed and the collection stays empty.
		If SetDefaults Then
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
			' Passing SetDefaults on means the seeded item also initializes its own fields.
			_NormalFlowss.Add(New ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows(Me, SetDefaults))
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NewNormalStorage)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalFlow)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalFlowPCU)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalFlowVeh)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcelRef)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusFlow)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusFlowPCU)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusFlowVeh)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramFlow)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramFlowPCU)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramFlowVeh)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianFlow)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AvgJourneyTime)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalJourneyTime)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusJourneyTime)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramJourneyTime)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianJourneyTime)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AvgJourneyDist)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalJourneyDist)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusJourneyDist)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramJourneyDist)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianJourneyDist)

		End If

	End Sub
	''' <summary>
	''' Builds empty fields from the source's schemas but copies no values and leaves NormalFlowss
	''' empty; the values arrive from a later AddChild, which is the order Merge uses.
	''' </summary>
	Public Sub New(ByVal parentIn As ODMatrixFlowMatrixFlowelement, ByVal itemToClone As OdMatrixFlowResult)
		_Parent = parentIn
		_Schema = itemToClone.Schema
		_AttTimeSegment = New DataTypes.ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
		_NormalFlowss = New Core.CollectionNode(Of ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows)(Me, itemToClone._NormalFlowss.Schema)
		_NewNormalStorage = New DataTypes.BoolDataItem(Me, itemToClone._NewNormalStorage.Schema)
		_NormalFlow = New DataTypes.PcuFlowItem(Me, itemToClone._NormalFlow.Schema)
		_NormalFlowPCU = New DataTypes.FlowPcuNode(Me, itemToClone._NormalFlowPCU.Schema)
		_NormalFlowVeh = New DataTypes.FlowNode(Me, itemToClone._NormalFlowVeh.Schema)
		_ExcelRef = New MetaString(Me, itemToClone._ExcelRef.Schema)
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
	End Sub

	'Code for dispose pattern
	Private _isDisposed As Boolean
	Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
		Get
			Return Me._isDisposed
		End Get
	End Property
	''' <summary>
	''' The _isDisposed guard makes a second call do nothing. Each owned field is disposed and then
	''' set to Nothing; because they are WithEvents, setting Nothing also detaches OnDataChanged, so
	''' late events from a disposed child no longer reach this object's listeners.
	''' </summary>
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		If Not Me._isDisposed Then
			If disposing Then
				Me._AttTimeSegment.Dispose()
				Me._AttTimeSegment = Nothing
				' Items are disposed while the collection still holds them, then the collection is
				' emptied, so no item is left attached to a disposed owner.
				For Each _DataItem As ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows In Me._NormalFlowss
					_DataItem.Dispose()
				Next
				Me._NormalFlowss.Clear()
				Me._NormalFlowss = Nothing
				Me._NewNormalStorage.Dispose()
				Me._NewNormalStorage = Nothing
				Me._NormalFlow.Dispose()
				Me._NormalFlow = Nothing
				Me._NormalFlowPCU.Dispose()
				Me._NormalFlowPCU = Nothing
				Me._NormalFlowVeh.Dispose()
				Me._NormalFlowVeh = Nothing
				Me._ExcelRef.Dispose()
				Me._ExcelRef = Nothing
				Me._BusFlow.Dispose()
				Me._BusFlow = Nothing
				Me._BusFlowPCU.Dispose()
				Me._BusFlowPCU = Nothing
				Me._BusFlowVeh.Dispose()
				Me._BusFlowVeh = Nothing
				Me._TramFlow.Dispose()
				Me._TramFlow = Nothing
				Me._TramFlowPCU.Dispose()
				Me._TramFlowPCU = Nothing
				Me._TramFlowVeh.Dispose()
				Me._TramFlowVeh = Nothing
				Me._PedestrianFlow.Dispose()
				Me._PedestrianFlow = Nothing
				Me._AvgJourneyTime.Dispose()
				Me._AvgJourneyTime = Nothing
				Me._NormalJourneyTime.Dispose()
				Me._NormalJourneyTime = Nothing
				Me._BusJourneyTime.Dispose()
				Me._BusJourneyTime = Nothing
				Me._TramJourneyTime.Dispose()
				Me._TramJourneyTime = Nothing
				Me._PedestrianJourneyTime.Dispose()
				Me._PedestrianJourneyTime = Nothing
				Me._AvgJourneyDist.Dispose()
				Me._AvgJourneyDist = Nothing
				Me._NormalJourneyDist.Dispose()
				Me._NormalJourneyDist = Nothing
				Me._BusJourneyDist.Dispose()
				Me._BusJourneyDist = Nothing
				Me._TramJourneyDist.Dispose()
				Me._TramJourneyDist = Nothing
				Me._PedestrianJourneyDist.Dispose()
				Me._PedestrianJourneyDist = Nothing
				Me._ResultSetDataGroup.Dispose()
				Me._ResultSetDataGroup = Nothing

				' After this, Parent returns Nothing, so SetFlowPair on a disposed instance throws
				' NullReferenceException.
				Me._Parent = Nothing
			End If
		End If
		' Set outside the disposing branch, so even a call with disposing False marks the object
		' disposed.
		Me._isDisposed = True
	End Sub

	''' <remarks>
	''' This code added by Visual Basic to correctly implement the disposable pattern.
	''' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
	''' </remarks>
	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
	''' <summary>
	''' Returns a new instance under parentIn carrying this object's values; parentIn must be an
	''' ODMatrixFlowMatrixFlowelement or DirectCast throws InvalidCastException. The clone
	''' constructor supplies empty fields and AddChild(Me) fills them, leaving this instance
	''' unchanged.
	''' </summary>
	Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
		Dim cloneItem = New OdMatrixFlowResult(DirectCast(parentIn, ODMatrixFlowMatrixFlowelement), Me)
		cloneItem.AddChild(Me)
		Return cloneItem
	End Function

	''' <summary>
	''' Overwrites this object's values from item rather than appending to them. Item has to be a
	''' OdMatrixFlowResult, or DirectCast throws InvalidCastException.
	''' </summary>
	Public Sub AddChild(ByVal item As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
		Dim itemToClone As OdMatrixFlowResult = DirectCast(item, OdMatrixFlowResult)
		Me._AttTimeSegment.CopyFrom(itemToClone._AttTimeSegment)
		' Clearing first means the result mirrors the source's item count exactly: a target with
		' one item copying a source with two ends up with two copies, and a source with none
		' leaves the target empty.
		Me._NormalFlowss.Clear()
		For Each _DataItem In itemToClone._NormalFlowss
			' Each item's Merge(Me) produces a copy parented to this instance, so source and
			' target never share NormalFlows item objects.
			Me._NormalFlowss.Add(DirectCast(_DataItem.Merge(Me), ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows))
		Next
		' The scalar fields are copied in declaration order; each CopyFrom takes the matching
		' field of the source, so the two instances stay independent afterwards.
		Me._NewNormalStorage.CopyFrom(itemToClone._NewNormalStorage)
		Me._NormalFlow.CopyFrom(itemToClone._NormalFlow)
		Me._NormalFlowPCU.CopyFrom(itemToClone._NormalFlowPCU)
		Me._NormalFlowVeh.CopyFrom(itemToClone._NormalFlowVeh)
		Me._ExcelRef.CopyFrom(itemToClone._ExcelRef)
		Me._BusFlow.CopyFrom(itemToClone._BusFlow)
		Me._BusFlowPCU.CopyFrom(itemToClone._BusFlowPCU)
		Me._BusFlowVeh.CopyFrom(itemToClone._BusFlowVeh)
		Me._TramFlow.CopyFrom(itemToClone._TramFlow)
		Me._TramFlowPCU.CopyFrom(itemToClone._TramFlowPCU)
		Me._TramFlowVeh.CopyFrom(itemToClone._TramFlowVeh)
		Me._PedestrianFlow.CopyFrom(itemToClone._PedestrianFlow)
		Me._AvgJourneyTime.CopyFrom(itemToClone._AvgJourneyTime)
		Me._NormalJourneyTime.CopyFrom(itemToClone._NormalJourneyTime)
		Me._BusJourneyTime.CopyFrom(itemToClone._BusJourneyTime)
		Me._TramJourneyTime.CopyFrom(itemToClone._TramJourneyTime)
		Me._PedestrianJourneyTime.CopyFrom(itemToClone._PedestrianJourneyTime)
		Me._AvgJourneyDist.CopyFrom(itemToClone._AvgJourneyDist)
		Me._NormalJourneyDist.CopyFrom(itemToClone._NormalJourneyDist)
		Me._BusJourneyDist.CopyFrom(itemToClone._BusJourneyDist)
		Me._TramJourneyDist.CopyFrom(itemToClone._TramJourneyDist)
		Me._PedestrianJourneyDist.CopyFrom(itemToClone._PedestrianJourneyDist)
		' The result-set group combines through its own AddChild rather than CopyFrom, so it may
		' keep existing content instead of being overwritten.
		Me._ResultSetDataGroup.AddChild(itemToClone._ResultSetDataGroup)
	End Sub
	''' <summary>
	''' Loads this object from node: each scalar field whose element is missing keeps its current
	''' value, while the NormalFlows collection is always cleared and rebuilt from every NormalFlows
	''' child element, so a node with none leaves the collection empty.
	''' </summary>
	Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml
		Dim _XmlNode_ As XmlNode
		' XPath "@" selects the attribute, matching how WriteText writes TimeSegment on the
		' opening tag.
		_XmlNode_ = node.SelectSingleNode("@TimeSegment")
		If _XmlNode_ IsNot Nothing Then
			Me._AttTimeSegment.LoadFromXml(_XmlNode_)
		End If
		Me._NormalFlowss.Clear()
		For Each _XmlNode_ In node.SelectNodes("NormalFlows")
			' Items are built without defaults so only the loaded values are present, and each
			' reads its own node before being added to the collection.
			Dim _DataItem As New ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows(Me, False)
			_DataItem.WriteXml(_XmlNode_)
			Me._NormalFlowss.Add(_DataItem)
		Next
		' The boolean and MetaString fields use ReadXml while the numeric fields use LoadFromXml;
		' keep the matching method when adding a field of either kind.
		_XmlNode_ = node.SelectSingleNode("NewNormalStorage")
		If _XmlNode_ IsNot Nothing Then
			Me._NewNormalStorage.ReadXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("NormalFlow")
		If _XmlNode_ IsNot Nothing Then
			Me._NormalFlow.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("NormalFlowPCU")
		If _XmlNode_ IsNot Nothing Then
			Me._NormalFlowPCU.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("NormalFlowVeh")
		If _XmlNode_ IsNot Nothing Then
			Me._NormalFlowVeh.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("ExcelRef")
		If _XmlNode_ IsNot Nothing Then
			Me._ExcelRef.ReadXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("BusFlow")
		If _XmlNode_ IsNot Nothing Then
			Me._BusFlow.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("BusFlowPCU")
		If _XmlNode_ IsNot Nothing Then
			Me._BusFlowPCU.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("BusFlowVeh")
		If _XmlNode_ IsNot Nothing Then
			Me._BusFlowVeh.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("TramFlow")
		If _XmlNode_ IsNot Nothing Then
			Me._TramFlow.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("TramFlowPCU")
		If _XmlNode_ IsNot Nothing Then
			Me._TramFlowPCU.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("TramFlowVeh")
		If _XmlNode_ IsNot Nothing Then
			Me._TramFlowVeh.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("PedestrianFlow")
		If _XmlNode_ IsNot Nothing Then
			Me._PedestrianFlow.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("AvgJourneyTime")
		If _XmlNode_ IsNot Nothing Then
			Me._AvgJourneyTime.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("NormalJourneyTime")
		If _XmlNode_ IsNot Nothing Then
			Me._NormalJourneyTime.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("BusJourneyTime")
		If _XmlNode_ IsNot Nothing Then
			Me._BusJourneyTime.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("TramJourneyTime")
		If _XmlNode_ IsNot Nothing Then
			Me._TramJourneyTime.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("PedestrianJourneyTime")
		If _XmlNode_ IsNot Nothing Then
			Me._PedestrianJourneyTime.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("AvgJourneyDist")
		If _XmlNode_ IsNot Nothing Then
			Me._AvgJourneyDist.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("NormalJourneyDist")
		If _XmlNode_ IsNot Nothing Then
			Me._NormalJourneyDist.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("BusJourneyDist")
		If _XmlNode_ IsNot Nothing Then
			Me._BusJourneyDist.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("TramJourneyDist")
		If _XmlNode_ IsNot Nothing Then
			Me._TramJourneyDist.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("PedestrianJourneyDist")
		If _XmlNode_ IsNot Nothing Then
			Me._PedestrianJourneyDist.LoadFromXml(_XmlNode_)
		End If
		_XmlNode_ = node.SelectSingleNode("ResultSetDataGroup")
		If _XmlNode_ IsNot Nothing Then
			Me._ResultSetDataGroup.ReadXml(_XmlNode_)
		End If
	End Sub
	''' <summary>
	''' Emits the FlowsAndResults element as raw text, but only when PermittedTrafficChecker allows
	''' this schema; otherwise nothing at all is written, including the NormalFlows items. Each
	''' field writes a self-closing tag when its text is empty, so an empty NormalFlow gives
	''' "&lt;NormalFlow/&gt;" and a value of 120 gives "&lt;NormalFlow&gt;120&lt;/NormalFlow&gt;".
	''' </summary>
	Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements Core.IModelObject.WriteText
		Dim _Value_ As String
		If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
			' Only the opening and closing tags end with WriteLine; the field elements between
			' them use Write, so they all run together on one line after the NormalFlows items.
			writer.Write("<FlowsAndResults")
			writer.Write(" TimeSegment=""")
			writer.Write(_AttTimeSegment.ToXmlValue())
			writer.Write("""")
			writer.WriteLine(">")

			' Each item writes its own element text, placing the NormalFlows items before the
			' scalar fields, the same order WriteXml expects them in no particular sequence since
			' it selects by name.
			For Each _DataItem As ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows In Me._NormalFlowss
				_DataItem.WriteText(writer)
			Next


			' This is the parameterless WriteXml of the boolean field, which returns its text; it
			' differs from the node-reading methods used when loading.
			_Value_ = _NewNormalStorage.WriteXml()
			If _Value_ = "" Then
				writer.Write("<NewNormalStorage/>")
			Else
				writer.Write("<NewNormalStorage>" & _Value_ & "</NewNormalStorage>")
			End If

			_Value_ = _NormalFlow.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<NormalFlow/>")
			Else
				writer.Write("<NormalFlow>" & _Value_ & "</NormalFlow>")
			End If

			_Value_ = _NormalFlowPCU.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<NormalFlowPCU/>")
			Else
				writer.Write("<NormalFlowPCU>" & _Value_ & "</NormalFlowPCU>")
			End If

			_Value_ = _NormalFlowVeh.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<NormalFlowVeh/>")
			Else
				writer.Write("<NormalFlowVeh>" & _Value_ & "</NormalFlowVeh>")
			End If

			' ExcelRef and ResultSetDataGroup take their text from GetXmlText rather than
			' ToXmlValue.
			_Value_ = _ExcelRef.GetXmlText()
			If _Value_ = "" Then
				writer.Write("<ExcelRef/>")
			Else
				writer.Write("<ExcelRef>" & _Value_ & "</ExcelRef>")
			End If

			_Value_ = _BusFlow.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<BusFlow/>")
			Else
				writer.Write("<BusFlow>" & _Value_ & "</BusFlow>")
			End If

			_Value_ = _BusFlowPCU.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<BusFlowPCU/>")
			Else
				writer.Write("<BusFlowPCU>" & _Value_ & "</BusFlowPCU>")
			End If

			_Value_ = _BusFlowVeh.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<BusFlowVeh/>")
			Else
				writer.Write("<BusFlowVeh>" & _Value_ & "</BusFlowVeh>")
			End If

			_Value_ = _TramFlow.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<TramFlow/>")
			Else
				writer.Write("<TramFlow>" & _Value_ & "</TramFlow>")
			End If

			_Value_ = _TramFlowPCU.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<TramFlowPCU/>")
			Else
				writer.Write("<TramFlowPCU>" & _Value_ & "</TramFlowPCU>")
			End If

			_Value_ = _TramFlowVeh.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<TramFlowVeh/>")
			Else
				writer.Write("<TramFlowVeh>" & _Value_ & "</TramFlowVeh>")
			End If

			_Value_ = _PedestrianFlow.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<PedestrianFlow/>")
			Else
				writer.Write("<PedestrianFlow>" & _Value_ & "</PedestrianFlow>")
			End If

			_Value_ = _AvgJourneyTime.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<AvgJourneyTime/>")
			Else
				writer.Write("<AvgJourneyTime>" & _Value_ & "</AvgJourneyTime>")
			End If

			_Value_ = _NormalJourneyTime.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<NormalJourneyTime/>")
			Else
				writer.Write("<NormalJourneyTime>" & _Value_ & "</NormalJourneyTime>")
			End If

			_Value_ = _BusJourneyTime.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<BusJourneyTime/>")
			Else
				writer.Write("<BusJourneyTime>" & _Value_ & "</BusJourneyTime>")
			End If

			_Value_ = _TramJourneyTime.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<TramJourneyTime/>")
			Else
				writer.Write("<TramJourneyTime>" & _Value_ & "</TramJourneyTime>")
			End If

			_Value_ = _PedestrianJourneyTime.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<PedestrianJourneyTime/>")
			Else
				writer.Write("<PedestrianJourneyTime>" & _Value_ & "</PedestrianJourneyTime>")
			End If

			_Value_ = _AvgJourneyDist.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<AvgJourneyDist/>")
			Else
				writer.Write("<AvgJourneyDist>" & _Value_ & "</AvgJourneyDist>")
			End If

			_Value_ = _NormalJourneyDist.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<NormalJourneyDist/>")
			Else
				writer.Write("<NormalJourneyDist>" & _Value_ & "</NormalJourneyDist>")
			End If

			_Value_ = _BusJourneyDist.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<BusJourneyDist/>")
			Else
				writer.Write("<BusJourneyDist>" & _Value_ & "</BusJourneyDist>")
			End If

			_Value_ = _TramJourneyDist.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<TramJourneyDist/>")
			Else
				writer.Write("<TramJourneyDist>" & _Value_ & "</TramJourneyDist>")
			End If

			_Value_ = _PedestrianJourneyDist.ToXmlValue()
			If _Value_ = "" Then
				writer.Write("<PedestrianJourneyDist/>")
			Else
				writer.Write("<PedestrianJourneyDist>" & _Value_ & "</PedestrianJourneyDist>")
			End If

			_Value_ = _ResultSetDataGroup.GetXmlText()
			If _Value_ = "" Then
				writer.Write("<ResultSetDataGroup/>")
			Else
				writer.Write("<ResultSetDataGroup>" & _Value_ & "</ResultSetDataGroup>")
			End If

			' Written only inside the permitted branch, so the opening and closing tags always
			' appear together.
			writer.WriteLine("</FlowsAndResults>")
		End If
	End Sub

#Region " FlowsAndResults Interface Overload "

	''' <summary>
	''' One handler for every child field listed in Handles; a newly added WithEvents field must
	''' also be added to this list, or its changes will not reach listeners of DataChangedEvent.
	''' </summary>
	Private Sub OnDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _NormalFlowss.DataChangedEvent, _NewNormalStorage.DataChangedEvent, _NormalFlow.DataChangedEvent, _NormalFlowPCU.DataChangedEvent, _NormalFlowVeh.DataChangedEvent, _ExcelRef.DataChangedEvent, _BusFlow.DataChangedEvent, _BusFlowPCU.DataChangedEvent, _BusFlowVeh.DataChangedEvent, _TramFlow.DataChangedEvent, _TramFlowPCU.DataChangedEvent, _TramFlowVeh.DataChangedEvent, _PedestrianFlow.DataChangedEvent, _AvgJourneyTime.DataChangedEvent, _NormalJourneyTime.DataChangedEvent, _BusJourneyTime.DataChangedEvent, _TramJourneyTime.DataChangedEvent, _PedestrianJourneyTime.DataChangedEvent, _AvgJourneyDist.DataChangedEvent, _NormalJourneyDist.DataChangedEvent, _BusJourneyDist.DataChangedEvent, _TramJourneyDist.DataChangedEvent, _PedestrianJourneyDist.DataChangedEvent, _ResultSetDataGroup.DataChangedEvent
		RaiseEvent DataChangedEvent(sender, e)
	End Sub
#End Region

#Region "Direction Methods "
	''' <summary>
	''' Builds a FlowRate from the pcu and vehicle nodes of the chosen kind: Kind0 uses the Normal
	''' pair, Kind1 Bus, Kind2 Tram, and Kind3 pairs PedestrianFlow with a fixed 1.0. Any other kind
	''' throws NotImplementedException.
	''' </summary>
	Public Function GetFlowPair(ByVal vehicleType As TRANSYTDataModel.Utilities.VehicleType) As Cpdm.Units.FlowRate
		Select Case vehicleType
			Case TRANSYTDataModel.Utilities.VehicleType.Kind0
				Return New Cpdm.Units.FlowRate(Me.NormalFlowPCU.Value, Me.NormalFlowVeh.Value)
			Case TRANSYTDataModel.Utilities.VehicleType.Kind1
				Return New Cpdm.Units.FlowRate(Me.BusFlowPCU.Value, Me.BusFlowVeh.Value)
			Case TRANSYTDataModel.Utilities.VehicleType.Kind2
				Return New Cpdm.Units.FlowRate(Me.TramFlowPCU.Value, Me.TramFlowVeh.Value)
			Case TRANSYTDataModel.Utilities.VehicleType.Kind3
				Return New Cpdm.Units.FlowRate(Me.PedestrianFlow.Value, 1.0)
			Case Else
				Throw New NotImplementedException("Unsupported vehicle type.")
		End Select
	End Function

	''' <summary>
	''' Stores one flow in three places for the chosen kind: the flow field gets the pcu or the
	''' vehicle rate depending on the input traffic units, and the PCU and Veh nodes get both parts.
	''' For example, with pcu 1200 and veh 1000 per hour and PassengerCarUnits input, BusFlow
	''' becomes 1200 in Hours while BusFlowPCU and BusFlowVeh hold both values.
	''' </summary>
	Public Sub SetFlowPair(ByVal vehicleType As TRANSYTDataModel.Utilities.VehicleType, ByVal Flow As Cpdm.Units.FlowRate)
		' Reaches the options by walking six Parent levels, so the call needs the instance
		' attached to a complete hierarchy; a Nothing at any level throws NullReferenceException.
		' ui is True only when the input setting is exactly PassengerCarUnits.
		Dim ui As Boolean = (Me.Parent.Parent.Parent.Parent.Parent.Parent.Options.Units.TrafficUnitsInput.Value = TrafficUnitsSetting.TrafficUnit.PassengerCarUnits)
		Select Case vehicleType
			Case TRANSYTDataModel.Utilities.VehicleType.Kind0
				If ui Then
					' For Kind0 the flow field written is the first NormalFlowss item's
					' NormalFlow, which needs the collection to be non-empty.
					Me.NormalFlowss.First().NormalFlow.Value = New Cpdm.Units.FlowValue(Flow.pcu.hour, Cpdm.Units.Kind.Hours)
				Else
					Me.NormalFlowss.First().NormalFlow.Value = New Cpdm.Units.FlowValue(Flow.veh.hour, Cpdm.Units.Kind.Hours)
				End If
				Me.NormalFlowPCU.Value = Flow.pcu
				Me.NormalFlowVeh.Value = Flow.veh
			Case TRANSYTDataModel.Utilities.VehicleType.Kind1
				If ui Then
					Me.BusFlow.Value = New Cpdm.Units.FlowValue(Flow.pcu.hour, Cpdm.Units.Kind.Hours)
				Else
					Me.BusFlow.Value = New Cpdm.Units.FlowValue(Flow.veh.hour, Cpdm.Units.Kind.Hours)
				End If
				Me.BusFlowPCU.Value = Flow.pcu
				Me.BusFlowVeh.Value = Flow.veh
			Case TRANSYTDataModel.Utilities.VehicleType.Kind2
				If ui Then
					Me.TramFlow.Value = New Cpdm.Units.FlowValue(Flow.pcu.hour, Cpdm.Units.Kind.Hours)
				Else
					Me.TramFlow.Value = New Cpdm.Units.FlowValue(Flow.veh.hour, Cpdm.Units.Kind.Hours)
				End If
				Me.TramFlowPCU.Value = Flow.pcu
				Me.TramFlowVeh.Value = Flow.veh
			Case TRANSYTDataModel.Utilities.VehicleType.Kind3
				' Pedestrian flow keeps only the pcu part and ignores both the vehicle part and
				' the units setting.
				Me.PedestrianFlow.Value = Flow.pcu
			Case Else
				Throw New NotImplementedException("Unsupported vehicle type.")
		End Select
	End Sub

	''' <summary>
	''' Returns the live field object for the chosen kind, so a caller can read or assign the
	''' journey time through it; an unsupported kind throws NotImplementedException.
	''' </summary>
	Public Function GetJourneyTime(ByVal vehicleType As TRANSYTDataModel.Utilities.VehicleType) As DataTypes.SecondMetricItemB
		Select Case vehicleType
			Case TRANSYTDataModel.Utilities.VehicleType.Kind0
				Return Me.NormalJourneyTime
			Case TRANSYTDataModel.Utilities.VehicleType.Kind1
				Return Me.BusJourneyTime
			Case TRANSYTDataModel.Utilities.VehicleType.Kind2
				Return Me.TramJourneyTime
			Case TRANSYTDataModel.Utilities.VehicleType.Kind3
				Return Me.PedestrianJourneyTime
			Case Else
				Throw New NotImplementedException("Unsupported vehicle type.")
		End Select
	End Function

	''' <summary>
	''' Same kind-to-field mapping as GetJourneyTime, returning the distance node itself for reading
	''' or writing.
	''' </summary>
	Public Function GetJourneyDist(ByVal vehicleType As TRANSYTDataModel.Utilities.VehicleType) As DataTypes.DistanceNode
		Select Case vehicleType
			Case TRANSYTDataModel.Utilities.VehicleType.Kind0
				Return Me.NormalJourneyDist
			Case TRANSYTDataModel.Utilities.VehicleType.Kind1
				Return Me.BusJourneyDist
			Case TRANSYTDataModel.Utilities.VehicleType.Kind2
				Return Me.TramJourneyDist
			Case TRANSYTDataModel.Utilities.VehicleType.Kind3
				Return Me.PedestrianJourneyDist
			Case Else
				Throw New NotImplementedException("Unsupported vehicle type.")
		End Select
	End Function


	''' <summary>
	''' Only Kind1, Kind2 and Kind3 return a field, typed as DoubleField; Kind0 throws
	''' NotImplementedException with the message "Not Supported", which differs from the message
	''' given for unknown kinds.
	''' </summary>
	Public Function GetFlow(ByVal vehicleType As TRANSYTDataModel.Utilities.VehicleType) As DataTypes.DoubleField
		Select Case vehicleType
			Case TRANSYTDataModel.Utilities.VehicleType.Kind0
				Throw New NotImplementedException("Not Supported")
			Case TRANSYTDataModel.Utilities.VehicleType.Kind1
				Return Me.BusFlow
			Case TRANSYTDataModel.Utilities.VehicleType.Kind2
				Return Me.TramFlow
			Case TRANSYTDataModel.Utilities.VehicleType.Kind3
				Return Me.PedestrianFlow
			Case Else
				Throw New NotImplementedException("Unsupported vehicle type.")
		End Select
	End Function

#End Region
End Class
End Namespace
