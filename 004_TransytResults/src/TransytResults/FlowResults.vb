' Holds one time segment's flow figures under an ODMatrixLocationsLocation. These are a
' TimeSegment attribute, paired PCU and vehicle flows in and out for the total, normal, bus and
' tram categories, single pedestrian in and out values, and a DemandSetDataGroup child node.
' Construction binds every child field to this object and can apply defaults. Merge builds a shell
' sharing the source's schema objects, then fills it through AddChild. WriteXml loads values from
' an XML element, WriteText serialises them as a FlowsAndResults element, and change events from
' all twenty children are re-raised as this object's DataChangedEvent.
Imports System.Xml

Namespace TransytResults
''' <summary>
''' Owns its child field objects and releases them on Dispose. Each child receives Me as its owner
''' when built, so every child belongs to exactly one FlowResults instance.
''' </summary>
Public Class FlowResults
	Implements IDisposable
	Implements Core.IModelObject, Core.IMembershipItem, Core.ITimeSegmentItem

#Region "Virtual properties"

	'Each property of the class is either a class with properties or a
	' subcollection of classes or a property of built-in datatype
	Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

	''' <summary>
	''' The owning location. It is set once by a constructor and cleared to Nothing by Dispose, so
	''' Parent returns Nothing after disposal.
	''' </summary>
	Private _parent As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation
	Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation
		Get
			Return _parent
		End Get
	End Property
	''' <summary>
	''' Explicit interface implementation that exposes the same _parent through
	''' IHierarchyNode.Parent, typed as the general IModelObject, so hierarchy walkers see the
	''' location without knowing its concrete type.
	''' </summary>
	Private ReadOnly Property HierarchyParent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
		Get
			Return _parent
		End Get
	End Property

	''' <summary>
	''' Schema element for this node. The default constructor looks it up under the parent's schema,
	''' while the cloning constructor reuses the source's instance, so clones share one schema
	''' object.
	''' </summary>
	Private ReadOnly _schema As SchemaModel.SchemaElement
	Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
		Get
			Return _schema
		End Get
	End Property

	''' <summary>
	''' Starts False, and neither constructor nor Merge copies it, so a merged copy reports False
	''' until its container sets it.
	''' </summary>
	Private _isInCollection As Boolean = False
	Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
		Get
			Return _isInCollection
		End Get
		Set(value As Boolean)
			_isInCollection = value
		End Set
	End Property

	Private WithEvents _AttTimeSegment As DataTypes.ReportedIntField
	' AttTimesegment	SimpleAttribute -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property AttTimesegment() As DataTypes.ReportedIntField Implements Core.ITimeSegmentItem.AttTimesegment
		Get
			Return _AttTimeSegment
		End Get
	End Property

	''' <summary>
	''' Each category keeps a FlowPcuNode for PCU and a FlowNode for vehicles; SetFlowIn and
	''' SetFlowOut never write the Total pair, so within this class totals change only through
	''' defaults, XML loading or AddChild copying.
	''' </summary>
	Private WithEvents _TotalFlowInPCU As DataTypes.FlowPcuNode
	' TotalFlowInPCU	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TotalFlowInPCU() As DataTypes.FlowPcuNode
		Get
			Return _TotalFlowInPCU
		End Get
	End Property

	Private WithEvents _TotalFlowInVeh As DataTypes.FlowNode
	' TotalFlowInVeh	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TotalFlowInVeh() As DataTypes.FlowNode
		Get
			Return _TotalFlowInVeh
		End Get
	End Property

	Private WithEvents _NormalFlowInPCU As DataTypes.FlowPcuNode
	' NormalFlowInPCU	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property NormalFlowInPCU() As DataTypes.FlowPcuNode
		Get
			Return _NormalFlowInPCU
		End Get
	End Property

	Private WithEvents _NormalFlowInVeh As DataTypes.FlowNode
	' NormalFlowInVeh	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property NormalFlowInVeh() As DataTypes.FlowNode
		Get
			Return _NormalFlowInVeh
		End Get
	End Property

	Private WithEvents _BusFlowInPCU As DataTypes.FlowPcuNode
	' BusFlowInPCU	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property BusFlowInPCU() As DataTypes.FlowPcuNode
		Get
			Return _BusFlowInPCU
		End Get
	End Property

	Private WithEvents _BusFlowInVeh As DataTypes.FlowNode
	' BusFlowInVeh	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property BusFlowInVeh() As DataTypes.FlowNode
		Get
			Return _BusFlowInVeh
		End Get
	End Property

	Private WithEvents _TramFlowInPCU As DataTypes.FlowPcuNode
	' TramFlowInPCU	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TramFlowInPCU() As DataTypes.FlowPcuNode
		Get
			Return _TramFlowInPCU
		End Get
	End Property

	Private WithEvents _TramFlowInVeh As DataTypes.FlowNode
	' TramFlowInVeh	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TramFlowInVeh() As DataTypes.FlowNode
		Get
			Return _TramFlowInVeh
		End Get
	End Property

	''' <summary>
	''' Pedestrians have only this one FlowPcuNode and no vehicle counterpart; GetFlowIn pairs its
	''' value with a fixed 1.0 for the vehicle part.
	''' </summary>
	Private WithEvents _PedestrianFlowIn As DataTypes.FlowPcuNode
	' PedestrianFlowIn	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property PedestrianFlowIn() As DataTypes.FlowPcuNode
		Get
			Return _PedestrianFlowIn
		End Get
	End Property

	Private WithEvents _TotalFlowOutPCU As DataTypes.FlowPcuNode
	' TotalFlowOutPCU	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TotalFlowOutPCU() As DataTypes.FlowPcuNode
		Get
			Return _TotalFlowOutPCU
		End Get
	End Property

	Private WithEvents _TotalFlowOutVeh As DataTypes.FlowNode
	' TotalFlowOutVeh	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TotalFlowOutVeh() As DataTypes.FlowNode
		Get
			Return _TotalFlowOutVeh
		End Get
	End Property

	Private WithEvents _NormalFlowOutPCU As DataTypes.FlowPcuNode
	' NormalFlowOutPCU	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property NormalFlowOutPCU() As DataTypes.FlowPcuNode
		Get
			Return _NormalFlowOutPCU
		End Get
	End Property

	Private WithEvents _NormalFlowOutVeh As DataTypes.FlowNode
	' NormalFlowOutVeh	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property NormalFlowOutVeh() As DataTypes.FlowNode
		Get
			Return _NormalFlowOutVeh
		End Get
	End Property

	Private WithEvents _BusFlowOutPCU As DataTypes.FlowPcuNode
	' BusFlowOutPCU	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property BusFlowOutPCU() As DataTypes.FlowPcuNode
		Get
			Return _BusFlowOutPCU
		End Get
	End Property

	Private WithEvents _BusFlowOutVeh As DataTypes.FlowNode
	' BusFlowOutVeh	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property BusFlowOutVeh() As DataTypes.FlowNode
		Get
			Return _BusFlowOutVeh
		End Get
	End Property

	Private WithEvents _TramFlowOutPCU As DataTypes.FlowPcuNode
	' TramFlowOutPCU	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TramFlowOutPCU() As DataTypes.FlowPcuNode
		Get
			Return _TramFlowOutPCU
		End Get
	End Property

	Private WithEvents _TramFlowOutVeh As DataTypes.FlowNode
	' TramFlowOutVeh	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TramFlowOutVeh() As DataTypes.FlowNode
		Get
			Return _TramFlowOutVeh
		End Get
	End Property

	Private WithEvents _PedestrianFlowOut As DataTypes.FlowPcuNode
	' PedestrianFlowOut	SimpleNumeric -1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property PedestrianFlowOut() As DataTypes.FlowPcuNode
		Get
			Return _PedestrianFlowOut
		End Get
	End Property

	''' <summary>
	''' Unlike the numeric fields, this child is an aggregate node: it is loaded with ReadXml,
	''' copied with AddChild, serialised with GetXmlText, and is not passed to InitializeFieldValue
	''' when defaults are set.
	''' </summary>
	Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
	' DemandSetDataGroup	NodeType 2 Cardinality 1
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
		Get
			Return _DemandSetDataGroup
		End Get
	End Property

	''' <summary>
	''' Guards Dispose so repeated calls do nothing beyond setting it True again.
	''' </summary>
	Private _isDisposed As Boolean

#End Region

#Region "Constructors to initialise the collections and any owned objects"

	' Constructor.
	Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation)
		' Delegates with SetDefaults True, so a plainly constructed instance always has its
		' numeric fields and the time segment initialised.
		Me.New(parentIn, True)
	End Sub


	''' <summary>
	''' Builds every child field before any defaults are applied. Each InitializeFieldValue call below
	''' needs its field to already exist.
	''' </summary>
	Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation, SetDefaults As Boolean)

		_parent = parentIn

		' Requires the parent's schema to have a child named "FlowsAndResults", the same name
		' WriteText uses for the element it writes; a missing entry fails here before any field is
		' built.
		Dim mySchema As SchemaModel.SchemaElement = _parent.Schema.Children("FlowsAndResults")
		_schema = mySchema

		' The field is registered under "TimeSegment", matching the XML attribute name, even
		' though the property is called AttTimesegment.
		_AttTimeSegment = New DataTypes.ReportedIntField(Me, "TimeSegment")
		' TotalFlowInPCU	SimpleNumeric -1
		_TotalFlowInPCU = New DataTypes.FlowPcuNode(Me, "TotalFlowInPCU")
		' TotalFlowInVeh	SimpleNumeric -1
		_TotalFlowInVeh = New DataTypes.FlowNode(Me, "TotalFlowInVeh")
		' NormalFlowInPCU	SimpleNumeric -1
		_NormalFlowInPCU = New DataTypes.FlowPcuNode(Me, "NormalFlowInPCU")
		' NormalFlowInVeh	SimpleNumeric -1
		_NormalFlowInVeh = New DataTypes.FlowNode(Me, "NormalFlowInVeh")
		' BusFlowInPCU	SimpleNumeric -1
		_BusFlowInPCU = New DataTypes.FlowPcuNode(Me, "BusFlowInPCU")
		' BusFlowInVeh	SimpleNumeric -1
		_BusFlowInVeh = New DataTypes.FlowNode(Me, "BusFlowInVeh")
		' TramFlowInPCU	SimpleNumeric -1
		_TramFlowInPCU = New DataTypes.FlowPcuNode(Me, "TramFlowInPCU")
		' TramFlowInVeh	SimpleNumeric -1
		_TramFlowInVeh = New DataTypes.FlowNode(Me, "TramFlowInVeh")
		' PedestrianFlowIn	SimpleNumeric -1
		_PedestrianFlowIn = New DataTypes.FlowPcuNode(Me, "PedestrianFlowIn")
		' TotalFlowOutPCU	SimpleNumeric -1
		_TotalFlowOutPCU = New DataTypes.FlowPcuNode(Me, "TotalFlowOutPCU")
		' TotalFlowOutVeh	SimpleNumeric -1
		_TotalFlowOutVeh = New DataTypes.FlowNode(Me, "TotalFlowOutVeh")
		' NormalFlowOutPCU	SimpleNumeric -1
		_NormalFlowOutPCU = New DataTypes.FlowPcuNode(Me, "NormalFlowOutPCU")
		' NormalFlowOutVeh	SimpleNumeric -1
		_NormalFlowOutVeh = New DataTypes.FlowNode(Me, "NormalFlowOutVeh")
		' BusFlowOutPCU	SimpleNumeric -1
		_BusFlowOutPCU = New DataTypes.FlowPcuNode(Me, "BusFlowOutPCU")
		' BusFlowOutVeh	SimpleNumeric -1
		_BusFlowOutVeh = New DataTypes.FlowNode(Me, "BusFlowOutVeh")
		' TramFlowOutPCU	SimpleNumeric -1
		_TramFlowOutPCU = New DataTypes.FlowPcuNode(Me, "TramFlowOutPCU")
		' TramFlowOutVeh	SimpleNumeric -1
		_TramFlowOutVeh = New DataTypes.FlowNode(Me, "TramFlowOutVeh")
		' PedestrianFlowOut	SimpleNumeric -1
		_PedestrianFlowOut = New DataTypes.FlowPcuNode(Me, "PedestrianFlowOut")
		' DemandSetDataGroup	NodeType 2 Cardinality 1
		_DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

		' Callers pass False when values will be supplied straight away, for example by a
		' following XML load, so defaulting would be wasted work. DemandSetDataGroup is never
		' defaulted here in either case.
		If SetDefaults Then
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowInPCU)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowInVeh)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalFlowInPCU)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalFlowInVeh)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusFlowInPCU)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusFlowInVeh)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramFlowInPCU)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramFlowInVeh)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianFlowIn)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowOutPCU)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowOutVeh)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalFlowOutPCU)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalFlowOutVeh)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusFlowOutPCU)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusFlowOutVeh)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramFlowOutPCU)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramFlowOutVeh)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianFlowOut)
		End If
	End Sub


	' Constructor.
	Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation, itemToClone As FlowResults)

		' Builds empty children that reuse each source child's schema but copies no values and
		' applies no defaults; the values only arrive when AddChild is called afterwards, as Merge
		' does. Using this constructor alone leaves every field unset.
		_parent = parentIn

		' Takes the schema from the source rather than looking it up under parentIn, so the copy
		' keeps the source's schema even if the new parent's schema differs.
		_schema = itemToClone.Schema

		' Each child is rebound to Me as owner, so events from the copy's fields reach the copy's
		' ChildDataChanged and not the source's.
		_AttTimeSegment = New DataTypes.ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
		' TotalFlowInPCU	SimpleNumeric -1
		_TotalFlowInPCU = New DataTypes.FlowPcuNode(Me, itemToClone._TotalFlowInPCU.Schema)
		' TotalFlowInVeh	SimpleNumeric -1
		_TotalFlowInVeh = New DataTypes.FlowNode(Me, itemToClone._TotalFlowInVeh.Schema)
		' NormalFlowInPCU	SimpleNumeric -1
		_NormalFlowInPCU = New DataTypes.FlowPcuNode(Me, itemToClone._NormalFlowInPCU.Schema)
		' NormalFlowInVeh	SimpleNumeric -1
		_NormalFlowInVeh = New DataTypes.FlowNode(Me, itemToClone._NormalFlowInVeh.Schema)
		' BusFlowInPCU	SimpleNumeric -1
		_BusFlowInPCU = New DataTypes.FlowPcuNode(Me, itemToClone._BusFlowInPCU.Schema)
		' BusFlowInVeh	SimpleNumeric -1
		_BusFlowInVeh = New DataTypes.FlowNode(Me, itemToClone._BusFlowInVeh.Schema)
		' TramFlowInPCU	SimpleNumeric -1
		_TramFlowInPCU = New DataTypes.FlowPcuNode(Me, itemToClone._TramFlowInPCU.Schema)
		' TramFlowInVeh	SimpleNumeric -1
		_TramFlowInVeh = New DataTypes.FlowNode(Me, itemToClone._TramFlowInVeh.Schema)
		' PedestrianFlowIn	SimpleNumeric -1
		_PedestrianFlowIn = New DataTypes.FlowPcuNode(Me, itemToClone._PedestrianFlowIn.Schema)
		' TotalFlowOutPCU	SimpleNumeric -1
		_TotalFlowOutPCU = New DataTypes.FlowPcuNode(Me, itemToClone._TotalFlowOutPCU.Schema)
		' TotalFlowOutVeh	SimpleNumeric -1
		_TotalFlowOutVeh = New DataTypes.FlowNode(Me, itemToClone._TotalFlowOutVeh.Schema)
		' NormalFlowOutPCU	SimpleNumeric -1
		_NormalFlowOutPCU = New DataTypes.FlowPcuNode(Me, itemToClone._NormalFlowOutPCU.Schema)
		' NormalFlowOutVeh	SimpleNumeric -1
		_NormalFlowOutVeh = New DataTypes.FlowNode(Me, itemToClone._NormalFlowOutVeh.Schema)
		' BusFlowOutPCU	SimpleNumeric -1
		_BusFlowOutPCU = New DataTypes.FlowPcuNode(Me, itemToClone._BusFlowOutPCU.Schema)
		' BusFlowOutVeh	SimpleNumeric -1
		_BusFlowOutVeh = New DataTypes.FlowNode(Me, itemToClone._BusFlowOutVeh.Schema)
		' TramFlowOutPCU	SimpleNumeric -1
		_TramFlowOutPCU = New DataTypes.FlowPcuNode(Me, itemToClone._TramFlowOutPCU.Schema)
		' TramFlowOutVeh	SimpleNumeric -1
		_TramFlowOutVeh = New DataTypes.FlowNode(Me, itemToClone._TramFlowOutVeh.Schema)
		' PedestrianFlowOut	SimpleNumeric -1
		_PedestrianFlowOut = New DataTypes.FlowPcuNode(Me, itemToClone._PedestrianFlowOut.Schema)
		' DemandSetDataGroup	NodeType 2 Cardinality 1
		_DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
	End Sub


#End Region

#Region "Child collections and disposals"

	''' <summary>
	''' After Dispose this is True and every child property returns Nothing, so SetFlowIn,
	''' GetFlowIn, WriteText and similar members would raise NullReferenceException if called.
	''' </summary>
	Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
		Get
			Return _isDisposed
		End Get
	End Property

	''' <summary>
	''' Standard dispose pattern: disposing True releases owned children. A False call skips them
	''' but still marks the object disposed.
	''' </summary>
	Protected Overridable Sub Dispose(disposing As Boolean)
		' A second call finds _isDisposed True and skips the child releases, so children are never
		' disposed twice through this object.
		If Not _isDisposed Then
			If disposing Then
				' Dispose of managed resources.
				_AttTimeSegment.Dispose()
				_AttTimeSegment = Nothing
				_TotalFlowInPCU.Dispose()
				_TotalFlowInPCU = Nothing
				_TotalFlowInVeh.Dispose()
				_TotalFlowInVeh = Nothing
				_NormalFlowInPCU.Dispose()
				_NormalFlowInPCU = Nothing
				_NormalFlowInVeh.Dispose()
				_NormalFlowInVeh = Nothing
				_BusFlowInPCU.Dispose()
				_BusFlowInPCU = Nothing
				_BusFlowInVeh.Dispose()
				_BusFlowInVeh = Nothing
				_TramFlowInPCU.Dispose()
				_TramFlowInPCU = Nothing
				_TramFlowInVeh.Dispose()
				_TramFlowInVeh = Nothing
				_PedestrianFlowIn.Dispose()
				_PedestrianFlowIn = Nothing
				_TotalFlowOutPCU.Dispose()
				_TotalFlowOutPCU = Nothing
				_TotalFlowOutVeh.Dispose()
				_TotalFlowOutVeh = Nothing
				_NormalFlowOutPCU.Dispose()
				_NormalFlowOutPCU = Nothing
				_NormalFlowOutVeh.Dispose()
				_NormalFlowOutVeh = Nothing
				_BusFlowOutPCU.Dispose()
				_BusFlowOutPCU = Nothing
				_BusFlowOutVeh.Dispose()
				_BusFlowOutVeh = Nothing
				_TramFlowOutPCU.Dispose()
				_TramFlowOutPCU = Nothing
				_TramFlowOutVeh.Dispose()
				_TramFlowOutVeh = Nothing
				_PedestrianFlowOut.Dispose()
				_PedestrianFlowOut = Nothing
				_DemandSetDataGroup.Dispose()
				_DemandSetDataGroup = Nothing
				' Dropping the parent reference lets the location be collected independently of
				' this node. Setting the WithEvents fields to Nothing above also detaches
				' ChildDataChanged from each child.
				_parent = Nothing
			End If
		End If
		' Set outside both If blocks, so the flag becomes True even on a disposing False call.
		_isDisposed = True
	End Sub

	''' <summary>
	''' Public entry point. It disposes the children and then tells the runtime that finalisation is
	''' not needed for this instance.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

#End Region

#Region "Clone this collection or node to a new collection or node"

	''' <summary>
	''' Produces a copy attached to parentIn. The two steps must run in this order, because the
	''' cloning constructor only creates the child objects that AddChild then fills.
	''' </summary>
	Public Function Merge(parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
		' DirectCast raises InvalidCastException unless parentIn is an ODMatrixLocationsLocation;
		' passing Nothing yields Nothing and then fails inside the constructor when it is stored
		' and used.
		Dim typedParent As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation = DirectCast(parentIn, TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation)
		Dim newFlowResults As New FlowResults(typedParent, Me)

		' Copies this instance's values into the new one, so the returned object holds the same
		' figures as Me under the new parent.
		newFlowResults.AddChild(Me)

		Return newFlowResults
	End Function

	''' <summary>
	''' Despite its name, this does not attach a new child. It overwrites this node's field values
	''' with those of source, child by child, and hands the demand-set group on to that node's own
	''' AddChild.
	''' </summary>
	Public Sub AddChild(source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
		' source must be a FlowResults, otherwise DirectCast throws InvalidCastException. Its
		' children must not be disposed, because their fields are read directly.
		Dim itemFromClone As FlowResults = DirectCast(source, FlowResults)

		' Values copied here raise each child's own change notification if CopyFrom signals
		' changes, which ChildDataChanged then re-raises upward.
		_AttTimeSegment.CopyFrom(itemFromClone._AttTimeSegment)
		' TotalFlowInPCU	SimpleNumeric -1
		_TotalFlowInPCU.CopyFrom(itemFromClone._TotalFlowInPCU)
		' TotalFlowInVeh	SimpleNumeric -1
		_TotalFlowInVeh.CopyFrom(itemFromClone._TotalFlowInVeh)
		' NormalFlowInPCU	SimpleNumeric -1
		_NormalFlowInPCU.CopyFrom(itemFromClone._NormalFlowInPCU)
		' NormalFlowInVeh	SimpleNumeric -1
		_NormalFlowInVeh.CopyFrom(itemFromClone._NormalFlowInVeh)
		' BusFlowInPCU	SimpleNumeric -1
		_BusFlowInPCU.CopyFrom(itemFromClone._BusFlowInPCU)
		' BusFlowInVeh	SimpleNumeric -1
		_BusFlowInVeh.CopyFrom(itemFromClone._BusFlowInVeh)
		' TramFlowInPCU	SimpleNumeric -1
		_TramFlowInPCU.CopyFrom(itemFromClone._TramFlowInPCU)
		' TramFlowInVeh	SimpleNumeric -1
		_TramFlowInVeh.CopyFrom(itemFromClone._TramFlowInVeh)
		' PedestrianFlowIn	SimpleNumeric -1
		_PedestrianFlowIn.CopyFrom(itemFromClone._PedestrianFlowIn)
		' TotalFlowOutPCU	SimpleNumeric -1
		_TotalFlowOutPCU.CopyFrom(itemFromClone._TotalFlowOutPCU)
		' TotalFlowOutVeh	SimpleNumeric -1
		_TotalFlowOutVeh.CopyFrom(itemFromClone._TotalFlowOutVeh)
		' NormalFlowOutPCU	SimpleNumeric -1
		_NormalFlowOutPCU.CopyFrom(itemFromClone._NormalFlowOutPCU)
		' NormalFlowOutVeh	SimpleNumeric -1
		_NormalFlowOutVeh.CopyFrom(itemFromClone._NormalFlowOutVeh)
		' BusFlowOutPCU	SimpleNumeric -1
		_BusFlowOutPCU.CopyFrom(itemFromClone._BusFlowOutPCU)
		' BusFlowOutVeh	SimpleNumeric -1
		_BusFlowOutVeh.CopyFrom(itemFromClone._BusFlowOutVeh)
		' TramFlowOutPCU	SimpleNumeric -1
		_TramFlowOutPCU.CopyFrom(itemFromClone._TramFlowOutPCU)
		' TramFlowOutVeh	SimpleNumeric -1
		_TramFlowOutVeh.CopyFrom(itemFromClone._TramFlowOutVeh)
		' PedestrianFlowOut	SimpleNumeric -1
		_PedestrianFlowOut.CopyFrom(itemFromClone._PedestrianFlowOut)
		' DemandSetDataGroup	NodeType 2 Cardinality 1
		_DemandSetDataGroup.AddChild(itemFromClone._DemandSetDataGroup)
	End Sub

#End Region

#Region "Extract data from the XML node to initialise this node"

	''' <summary>
	''' Despite its name, this reads: it fills the fields from an existing FlowsAndResults element.
	''' A child element or attribute that is absent leaves the current value in place, such as a
	''' default from construction, rather than clearing it.
	''' </summary>
	Public Sub WriteXml(node As XmlNode) Implements Core.IModelObject.WriteXml
		Dim childNode As XmlNode = Nothing

		' TimeSegment	SimpleAttribute -1
		childNode = node.SelectSingleNode("@TimeSegment")
		' SelectSingleNode with a bare name matches only direct children of node, and only the
		' first match is used if an element repeats.
		If childNode IsNot Nothing Then _AttTimeSegment.LoadFromXml(childNode)

		' TotalFlowInPCU	SimpleNumeric -1
		childNode = node.SelectSingleNode("TotalFlowInPCU")
		If childNode IsNot Nothing Then _TotalFlowInPCU.LoadFromXml(childNode)

		' TotalFlowInVeh	SimpleNumeric -1
		childNode = node.SelectSingleNode("TotalFlowInVeh")
		If childNode IsNot Nothing Then _TotalFlowInVeh.LoadFromXml(childNode)

		' NormalFlowInPCU	SimpleNumeric -1
		childNode = node.SelectSingleNode("NormalFlowInPCU")
		If childNode IsNot Nothing Then _NormalFlowInPCU.LoadFromXml(childNode)

		' NormalFlowInVeh	SimpleNumeric -1
		childNode = node.SelectSingleNode("NormalFlowInVeh")
		If childNode IsNot Nothing Then _NormalFlowInVeh.LoadFromXml(childNode)

		' BusFlowInPCU	SimpleNumeric -1
		childNode = node.SelectSingleNode("BusFlowInPCU")
		If childNode IsNot Nothing Then _BusFlowInPCU.LoadFromXml(childNode)

		' BusFlowInVeh	SimpleNumeric -1
		childNode = node.SelectSingleNode("BusFlowInVeh")
		If childNode IsNot Nothing Then _BusFlowInVeh.LoadFromXml(childNode)

		' TramFlowInPCU	SimpleNumeric -1
		childNode = node.SelectSingleNode("TramFlowInPCU")
		If childNode IsNot Nothing Then _TramFlowInPCU.LoadFromXml(childNode)

		' TramFlowInVeh	SimpleNumeric -1
		childNode = node.SelectSingleNode("TramFlowInVeh")
		If childNode IsNot Nothing Then _TramFlowInVeh.LoadFromXml(childNode)

		' PedestrianFlowIn	SimpleNumeric -1
		childNode = node.SelectSingleNode("PedestrianFlowIn")
		If childNode IsNot Nothing Then _PedestrianFlowIn.LoadFromXml(childNode)

		' TotalFlowOutPCU	SimpleNumeric -1
		childNode = node.SelectSingleNode("TotalFlowOutPCU")
		If childNode IsNot Nothing Then _TotalFlowOutPCU.LoadFromXml(childNode)

		' TotalFlowOutVeh	SimpleNumeric -1
		childNode = node.SelectSingleNode("TotalFlowOutVeh")
		If childNode IsNot Nothing Then _TotalFlowOutVeh.LoadFromXml(childNode)

		' NormalFlowOutPCU	SimpleNumeric -1
		childNode = node.SelectSingleNode("NormalFlowOutPCU")
		If childNode IsNot Nothing Then _NormalFlowOutPCU.LoadFromXml(childNode)

		' NormalFlowOutVeh	SimpleNumeric -1
		childNode = node.SelectSingleNode("NormalFlowOutVeh")
		If childNode IsNot Nothing Then _NormalFlowOutVeh.LoadFromXml(childNode)

		' BusFlowOutPCU	SimpleNumeric -1
		childNode = node.SelectSingleNode("BusFlowOutPCU")
		If childNode IsNot Nothing Then _BusFlowOutPCU.LoadFromXml(childNode)

		' BusFlowOutVeh	SimpleNumeric -1
		childNode = node.SelectSingleNode("BusFlowOutVeh")
		If childNode IsNot Nothing Then _BusFlowOutVeh.LoadFromXml(childNode)

		' TramFlowOutPCU	SimpleNumeric -1
		childNode = node.SelectSingleNode("TramFlowOutPCU")
		If childNode IsNot Nothing Then _TramFlowOutPCU.LoadFromXml(childNode)

		' TramFlowOutVeh	SimpleNumeric -1
		childNode = node.SelectSingleNode("TramFlowOutVeh")
		If childNode IsNot Nothing Then _TramFlowOutVeh.LoadFromXml(childNode)

		' PedestrianFlowOut	SimpleNumeric -1
		childNode = node.SelectSingleNode("PedestrianFlowOut")
		If childNode IsNot Nothing Then _PedestrianFlowOut.LoadFromXml(childNode)

		' DemandSetDataGroup	NodeType 2 Cardinality 1
		childNode = node.SelectSingleNode("DemandSetDataGroup")
		' The aggregate group parses its own subtree with ReadXml rather than LoadFromXml, since
		' it contains nested elements instead of a single value.
		If childNode IsNot Nothing Then _DemandSetDataGroup.ReadXml(childNode)
	End Sub

#End Region

#Region "Save data to XML"

	''' <summary>
	''' Writes one FlowsAndResults element: the opening tag with TimeSegment on its own line, then
	''' all child elements concatenated without separators, then the closing tag and a line break.
	''' </summary>
	Public Sub WriteText(writer As IO.StreamWriter) Implements Core.IModelObject.WriteText
		' When the checker rejects this node's schema, nothing at all is written, not even an
		' empty element, so the enclosing document simply omits this node.
		If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then Return

		writer.Write("<FlowsAndResults")
		' TimeSegment	SimpleAttribute -1
		writer.Write(" TimeSegment=""")
		' The attribute is always written, even when the time segment value is empty, giving
		' TimeSegment="" in that case.
		writer.Write(_AttTimeSegment.ToXmlValue())
		writer.Write("""")
		writer.WriteLine(">")

		Dim xmlValue As String
		' TotalFlowInPCU	SimpleNumeric -1
		xmlValue = _TotalFlowInPCU.ToXmlValue()
		' An empty value produces a self-closing element, so every field always appears in the
		' output. On reading, WriteXml then finds the element and passes it to LoadFromXml rather
		' than skipping it.
		If xmlValue = "" Then
			writer.Write("<TotalFlowInPCU/>")
		Else
			writer.Write("<TotalFlowInPCU>" & xmlValue & "</TotalFlowInPCU>")
		End If
		' TotalFlowInVeh	SimpleNumeric -1
		xmlValue = _TotalFlowInVeh.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<TotalFlowInVeh/>")
		Else
			writer.Write("<TotalFlowInVeh>" & xmlValue & "</TotalFlowInVeh>")
		End If
		' NormalFlowInPCU	SimpleNumeric -1
		xmlValue = _NormalFlowInPCU.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<NormalFlowInPCU/>")
		Else
			writer.Write("<NormalFlowInPCU>" & xmlValue & "</NormalFlowInPCU>")
		End If
		' NormalFlowInVeh	SimpleNumeric -1
		xmlValue = _NormalFlowInVeh.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<NormalFlowInVeh/>")
		Else
			writer.Write("<NormalFlowInVeh>" & xmlValue & "</NormalFlowInVeh>")
		End If
		' BusFlowInPCU	SimpleNumeric -1
		xmlValue = _BusFlowInPCU.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<BusFlowInPCU/>")
		Else
			writer.Write("<BusFlowInPCU>" & xmlValue & "</BusFlowInPCU>")
		End If
		' BusFlowInVeh	SimpleNumeric -1
		xmlValue = _BusFlowInVeh.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<BusFlowInVeh/>")
		Else
			writer.Write("<BusFlowInVeh>" & xmlValue & "</BusFlowInVeh>")
		End If
		' TramFlowInPCU	SimpleNumeric -1
		xmlValue = _TramFlowInPCU.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<TramFlowInPCU/>")
		Else
			writer.Write("<TramFlowInPCU>" & xmlValue & "</TramFlowInPCU>")
		End If
		' TramFlowInVeh	SimpleNumeric -1
		xmlValue = _TramFlowInVeh.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<TramFlowInVeh/>")
		Else
			writer.Write("<TramFlowInVeh>" & xmlValue & "</TramFlowInVeh>")
		End If
		' PedestrianFlowIn	SimpleNumeric -1
		xmlValue = _PedestrianFlowIn.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<PedestrianFlowIn/>")
		Else
			writer.Write("<PedestrianFlowIn>" & xmlValue & "</PedestrianFlowIn>")
		End If
		' TotalFlowOutPCU	SimpleNumeric -1
		xmlValue = _TotalFlowOutPCU.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<TotalFlowOutPCU/>")
		Else
			writer.Write("<TotalFlowOutPCU>" & xmlValue & "</TotalFlowOutPCU>")
		End If
		' TotalFlowOutVeh	SimpleNumeric -1
		xmlValue = _TotalFlowOutVeh.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<TotalFlowOutVeh/>")
		Else
			writer.Write("<TotalFlowOutVeh>" & xmlValue & "</TotalFlowOutVeh>")
		End If
		' NormalFlowOutPCU	SimpleNumeric -1
		xmlValue = _NormalFlowOutPCU.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<NormalFlowOutPCU/>")
		Else
			writer.Write("<NormalFlowOutPCU>" & xmlValue & "</NormalFlowOutPCU>")
		End If
		' NormalFlowOutVeh	SimpleNumeric -1
		xmlValue = _NormalFlowOutVeh.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<NormalFlowOutVeh/>")
		Else
			writer.Write("<NormalFlowOutVeh>" & xmlValue & "</NormalFlowOutVeh>")
		End If
		' BusFlowOutPCU	SimpleNumeric -1
		xmlValue = _BusFlowOutPCU.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<BusFlowOutPCU/>")
		Else
			writer.Write("<BusFlowOutPCU>" & xmlValue & "</BusFlowOutPCU>")
		End If
		' BusFlowOutVeh	SimpleNumeric -1
		xmlValue = _BusFlowOutVeh.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<BusFlowOutVeh/>")
		Else
			writer.Write("<BusFlowOutVeh>" & xmlValue & "</BusFlowOutVeh>")
		End If
		' TramFlowOutPCU	SimpleNumeric -1
		xmlValue = _TramFlowOutPCU.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<TramFlowOutPCU/>")
		Else
			writer.Write("<TramFlowOutPCU>" & xmlValue & "</TramFlowOutPCU>")
		End If
		' TramFlowOutVeh	SimpleNumeric -1
		xmlValue = _TramFlowOutVeh.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<TramFlowOutVeh/>")
		Else
			writer.Write("<TramFlowOutVeh>" & xmlValue & "</TramFlowOutVeh>")
		End If
		' PedestrianFlowOut	SimpleNumeric -1
		xmlValue = _PedestrianFlowOut.ToXmlValue()
		If xmlValue = "" Then
			writer.Write("<PedestrianFlowOut/>")
		Else
			writer.Write("<PedestrianFlowOut>" & xmlValue & "</PedestrianFlowOut>")
		End If
		' DemandSetDataGroup	NodeType 2 Cardinality 1
		xmlValue = _DemandSetDataGroup.GetXmlText()
		' The group's text is already XML markup from GetXmlText and is placed between the tags as
		' returned.
		If xmlValue = "" Then
			writer.Write("<DemandSetDataGroup/>")
		Else
			writer.Write("<DemandSetDataGroup>" & xmlValue & "</DemandSetDataGroup>")
		End If
		' Closes the element opened before the loop of fields; any early exit between the two
		' would leave the output unbalanced, which is why the permission check happens before
		' anything is written.
		writer.WriteLine("</FlowsAndResults>")
	End Sub

#End Region

	''' <summary>
	''' Single handler bound to all twenty WithEvents children. It bubbles each change upward
	''' unchanged, so listeners receive the child that changed as sender, not this FlowResults.
	''' </summary>
	Private Sub ChildDataChanged(sender As Core.IHierarchyNode, data As Core.IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _TotalFlowInPCU.DataChangedEvent, _TotalFlowInVeh.DataChangedEvent, _NormalFlowInPCU.DataChangedEvent, _NormalFlowInVeh.DataChangedEvent, _BusFlowInPCU.DataChangedEvent, _BusFlowInVeh.DataChangedEvent, _TramFlowInPCU.DataChangedEvent, _TramFlowInVeh.DataChangedEvent, _PedestrianFlowIn.DataChangedEvent, _TotalFlowOutPCU.DataChangedEvent, _TotalFlowOutVeh.DataChangedEvent, _NormalFlowOutPCU.DataChangedEvent, _NormalFlowOutVeh.DataChangedEvent, _BusFlowOutPCU.DataChangedEvent, _BusFlowOutVeh.DataChangedEvent, _TramFlowOutPCU.DataChangedEvent, _TramFlowOutVeh.DataChangedEvent, _PedestrianFlowOut.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
		RaiseEvent DataChangedEvent(sender, data)
	End Sub


	''' <summary>
	''' Writes one incoming flow for a vehicle type. Kind0 writes the Normal pair, Kind1 the Bus
	''' pair, Kind2 the Tram pair and Kind3 PedestrianFlowIn; the Total pair is never touched, so
	''' callers wanting consistent totals must set them separately.
	''' </summary>
	Public Sub SetFlowIn(vehicleType As TRANSYTDataModel.Utilities.VehicleType, flow As Cpdm.Units.FlowRate)
		' Each assignment goes through the field's Value setter, so a category update may raise
		' two DataChangedEvents, one for the PCU field and one for the vehicle field.
		Select Case vehicleType
			Case TRANSYTDataModel.Utilities.VehicleType.Kind0
				NormalFlowInPCU.Value = flow.pcu
				NormalFlowInVeh.Value = flow.veh
			Case TRANSYTDataModel.Utilities.VehicleType.Kind1
				BusFlowInPCU.Value = flow.pcu
				BusFlowInVeh.Value = flow.veh
			Case TRANSYTDataModel.Utilities.VehicleType.Kind2
				TramFlowInPCU.Value = flow.pcu
				TramFlowInVeh.Value = flow.veh
			Case TRANSYTDataModel.Utilities.VehicleType.Kind3
				' Only flow.pcu is kept for Kind3; flow.veh is discarded, so a SetFlowIn followed
				' by GetFlowIn does not round-trip the vehicle part.
				PedestrianFlowIn.Value = flow.pcu
			Case Else
				' Any other VehicleType value, including one added to the enumeration later,
				' raises NotImplementedException, so new types need a case here and in the other
				' three flow methods.
				Throw New NotImplementedException("Unsupported vehicle type.")
		End Select
	End Sub


	''' <summary>
	''' Builds a FlowRate with the PCU field first and the vehicle field second, mirroring the pairs
	''' SetFlowIn writes. For example, after SetFlowIn(Kind1, a flow of 40 pcu and 20 veh), this
	''' returns a FlowRate built from (40, 20).
	''' </summary>
	Public Function GetFlowIn(vehicleType As TRANSYTDataModel.Utilities.VehicleType) As Cpdm.Units.FlowRate
		Select Case vehicleType
			Case TRANSYTDataModel.Utilities.VehicleType.Kind0
				Return New Cpdm.Units.FlowRate(NormalFlowInPCU.Value, NormalFlowInVeh.Value)
			Case TRANSYTDataModel.Utilities.VehicleType.Kind1
				Return New Cpdm.Units.FlowRate(BusFlowInPCU.Value, BusFlowInVeh.Value)
			Case TRANSYTDataModel.Utilities.VehicleType.Kind2
				Return New Cpdm.Units.FlowRate(TramFlowInPCU.Value, TramFlowInVeh.Value)
			Case TRANSYTDataModel.Utilities.VehicleType.Kind3
				' The vehicle part is the constant 1.0 rather than a stored value. For example,
				' after SetFlowIn(Kind3, a flow of 120 pcu and 80 veh), this returns a FlowRate
				' built from (120, 1.0).
				Return New Cpdm.Units.FlowRate(PedestrianFlowIn.Value, 1.0)
			Case Else
				Throw New NotImplementedException("Unsupported vehicle type.")
		End Select
	End Function


	''' <summary>
	''' Outgoing counterpart of SetFlowIn with the same Kind-to-field mapping, writing the Out
	''' fields. It likewise leaves TotalFlowOutPCU and TotalFlowOutVeh unchanged.
	''' </summary>
	Public Sub SetFlowOut(vehicleType As TRANSYTDataModel.Utilities.VehicleType, flow As Cpdm.Units.FlowRate)
		Select Case vehicleType
			Case TRANSYTDataModel.Utilities.VehicleType.Kind0
				NormalFlowOutPCU.Value = flow.pcu
				NormalFlowOutVeh.Value = flow.veh
			Case TRANSYTDataModel.Utilities.VehicleType.Kind1
				BusFlowOutPCU.Value = flow.pcu
				BusFlowOutVeh.Value = flow.veh
			Case TRANSYTDataModel.Utilities.VehicleType.Kind2
				TramFlowOutPCU.Value = flow.pcu
				TramFlowOutVeh.Value = flow.veh
			Case TRANSYTDataModel.Utilities.VehicleType.Kind3
				' As with inflow, only the PCU component is stored for Kind3, so the vehicle part
				' of flow is lost.
				PedestrianFlowOut.Value = flow.pcu
			Case Else
				Throw New NotImplementedException("Unsupported vehicle type.")
		End Select
	End Sub


	''' <summary>
	''' Reads the Out pairs with the same mapping as GetFlowIn and throws NotImplementedException
	''' for unlisted vehicle types.
	''' </summary>
	Public Function GetFlowOut(vehicleType As TRANSYTDataModel.Utilities.VehicleType) As Cpdm.Units.FlowRate
		Select Case vehicleType
			Case TRANSYTDataModel.Utilities.VehicleType.Kind0
				Return New Cpdm.Units.FlowRate(NormalFlowOutPCU.Value, NormalFlowOutVeh.Value)
			Case TRANSYTDataModel.Utilities.VehicleType.Kind1
				Return New Cpdm.Units.FlowRate(BusFlowOutPCU.Value, BusFlowOutVeh.Value)
			Case TRANSYTDataModel.Utilities.VehicleType.Kind2
				Return New Cpdm.Units.FlowRate(TramFlowOutPCU.Value, TramFlowOutVeh.Value)
			Case TRANSYTDataModel.Utilities.VehicleType.Kind3
				' Pairs the stored pedestrian value with a fixed vehicle part of 1.0, matching
				' GetFlowIn's treatment of Kind3.
				Return New Cpdm.Units.FlowRate(PedestrianFlowOut.Value, 1.0)
			Case Else
				Throw New NotImplementedException("Unsupported vehicle type.")
		End Select
	End Function

End Class
End Namespace
