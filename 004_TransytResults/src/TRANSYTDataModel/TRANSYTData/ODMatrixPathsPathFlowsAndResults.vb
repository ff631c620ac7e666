' Holds the per-time-segment flow, journey time, distance and cost results for one path of an
' origin-destination matrix, as a node of the model hierarchy under its ODMatrixPathsPath parent.
' Each result is its own typed child field, built against a schema entry and hooked through
' WithEvents, so that any change in a child is passed up as this object's DataChangedEvent. Values
' enter in three ways: schema defaults when constructed, child nodes read from an XML node, or
' copying from another instance through Merge and AddChild. Output goes to a stream as a
' FlowsAndResults element, and the helpers near the end choose the field group for a VehicleType
' value.
Option Explicit On
Option Strict On

Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData

	''' <summary>
	''' Every public member either reads a child field or walks all of them in the same fixed order,
	''' so a new result field must be added to each constructor, Dispose, AddChild, both XML methods
	''' and the Handles list in step.
	''' </summary>
	Public Class ODMatrixPathsPathFlowsAndResults
		Implements IDisposable
		Implements IModelObject
		Implements IMembershipItem
		Implements ITimeSegmentItem
		Implements IFlowAndResult

		''' --------------------------------------------------------------------------------
		''' <summary>
		'''   This event is raised when data is changed in this object.
		''' </summary>
		''' --------------------------------------------------------------------------------
		Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

		''' <summary>
		''' Set once by the constructor, then cleared to Nothing by Dispose; the schema lookup in
		''' the first full constructor reads through it, so it must not be Nothing at construction.
		''' </summary>
		Private _parent As ODMatrixPathsPath ' PARENT
		Public ReadOnly Property Parent As ODMatrixPathsPath
			Get
				Return Me._parent
			End Get
		End Property
		''' <summary>
		''' Explicit interface form of Parent returning the same reference, so generic hierarchy
		''' code sees the owning path as an IModelObject without needing the concrete type.
		''' </summary>
		Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
			Get
				Return Me._parent
			End Get
		End Property

		''' <summary>
		''' ReadOnly, so it is fixed at construction: looked up by name from the parent's schema, or
		''' shared with the object being cloned.
		''' </summary>
		Private ReadOnly _schema As SchemaElement
		Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
			Get
				Return Me._schema
			End Get
		End Property

		''' <summary>
		''' A plain flag with no side effects; nothing in this class reads or sets it apart from the
		''' accessor, so its meaning comes entirely from whoever sets it.
		''' </summary>
		Private _isInCollection As Boolean = False
		Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
			Get
				Return _isInCollection
			End Get
			Set(Value As Boolean)
				_isInCollection = Value
			End Set
		End Property
		''' <summary>
		''' The time segment these results belong to; it is written as an attribute of the
		''' FlowsAndResults element rather than as a child element.
		''' </summary>
		Private WithEvents _AttTimeSegment As ReportedIntField
		<CollectionItem(True, False)> _
		Public ReadOnly Property AttTimesegment() As ReportedIntField Implements ITimeSegmentItem.AttTimesegment
			Get
				Return _AttTimeSegment
			End Get
		End Property
		''' <summary>
		''' Flows are kept as pairs for the Normal, Bus and Tram groups, one FlowPcuNode and one
		''' FlowNode each, which SetCalculatedFlow and GetCalculatedFlow fill from and rebuild into
		''' the pcu and veh parts of a FlowRate.
		''' </summary>
		Private WithEvents _NormalCalculatedFlowPCU As FlowPcuNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property NormalCalculatedFlowPCU() As FlowPcuNode Implements IFlowAndResult.NormalCalculatedFlowPCU
			Get
				Return _NormalCalculatedFlowPCU
			End Get
		End Property
		Private WithEvents _NormalCalculatedFlowVeh As FlowNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property NormalCalculatedFlowVeh() As FlowNode Implements IFlowAndResult.NormalCalculatedFlowVeh
			Get
				Return _NormalCalculatedFlowVeh
			End Get
		End Property
		Private WithEvents _BusCalculatedFlowPCU As FlowPcuNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property BusCalculatedFlowPCU() As FlowPcuNode Implements IFlowAndResult.BusCalculatedFlowPCU
			Get
				Return _BusCalculatedFlowPCU
			End Get
		End Property
		Private WithEvents _BusCalculatedFlowVeh As FlowNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property BusCalculatedFlowVeh() As FlowNode Implements IFlowAndResult.BusCalculatedFlowVeh
			Get
				Return _BusCalculatedFlowVeh
			End Get
		End Property
		Private WithEvents _TramCalculatedFlowPCU As FlowPcuNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property TramCalculatedFlowPCU() As FlowPcuNode Implements IFlowAndResult.TramCalculatedFlowPCU
			Get
				Return _TramCalculatedFlowPCU
			End Get
		End Property
		Private WithEvents _TramCalculatedFlowVeh As FlowNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property TramCalculatedFlowVeh() As FlowNode Implements IFlowAndResult.TramCalculatedFlowVeh
			Get
				Return _TramCalculatedFlowVeh
			End Get
		End Property
		''' <summary>
		''' Pedestrians have only this one flow node and no vehicle counterpart, and unlike the
		''' paired flows it is not part of IFlowAndResult, so it is reachable only through this
		''' class.
		''' </summary>
		Private WithEvents _PedestrianCalculatedFlow As FlowPcuNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property PedestrianCalculatedFlow() As FlowPcuNode
			Get
				Return _PedestrianCalculatedFlow
			End Get
		End Property
		''' <summary>
		''' The four journey time fields are chosen by vehicle type in JourneyTimeFor; none of them
		''' is exposed through IFlowAndResult.
		''' </summary>
		Private WithEvents _NormalJourneyTime As SecondMetricItemB
		<CollectionItem(True, False)> _
		Public ReadOnly Property NormalJourneyTime() As SecondMetricItemB
			Get
				Return _NormalJourneyTime
			End Get
		End Property
		Private WithEvents _BusJourneyTime As SecondMetricItemB
		<CollectionItem(True, False)> _
		Public ReadOnly Property BusJourneyTime() As SecondMetricItemB
			Get
				Return _BusJourneyTime
			End Get
		End Property
		Private WithEvents _TramJourneyTime As SecondMetricItemB
		<CollectionItem(True, False)> _
		Public ReadOnly Property TramJourneyTime() As SecondMetricItemB
			Get
				Return _TramJourneyTime
			End Get
		End Property
		Private WithEvents _PedestrianJourneyTime As SecondMetricItemB
		<CollectionItem(True, False)> _
		Public ReadOnly Property PedestrianJourneyTime() As SecondMetricItemB
			Get
				Return _PedestrianJourneyTime
			End Get
		End Property
		''' <summary>
		''' The four journey distance fields are chosen by vehicle type in JourneyDistFor; none of
		''' them is exposed through IFlowAndResult.
		''' </summary>
		Private WithEvents _NormalJourneyDist As DistanceNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property NormalJourneyDist() As DistanceNode
			Get
				Return _NormalJourneyDist
			End Get
		End Property
		Private WithEvents _BusJourneydist As DistanceNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property BusJourneydist() As DistanceNode
			Get
				Return _BusJourneydist
			End Get
		End Property
		Private WithEvents _TramJourneyDist As DistanceNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property TramJourneyDist() As DistanceNode
			Get
				Return _TramJourneyDist
			End Get
		End Property
		Private WithEvents _PedestrianJourneyDist As DistanceNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property PedestrianJourneyDist() As DistanceNode
			Get
				Return _PedestrianJourneyDist
			End Get
		End Property
		''' <summary>
		''' Costs exist only for the Normal, Bus and Tram groups; there is no pedestrian cost field.
		''' </summary>
		Private WithEvents _NormalCalculatedCost As DoubleField
		<CollectionItem(True, False)> _
		Public ReadOnly Property NormalCalculatedCost() As DoubleField Implements IFlowAndResult.NormalCalculatedCost
			Get
				Return _NormalCalculatedCost
			End Get
		End Property
		Private WithEvents _BusCalculatedCost As DoubleField
		<CollectionItem(True, False)> _
		Public ReadOnly Property BusCalculatedCost() As DoubleField Implements IFlowAndResult.BusCalculatedCost
			Get
				Return _BusCalculatedCost
			End Get
		End Property
		Private WithEvents _TramCalculatedCost As DoubleField
		<CollectionItem(True, False)> _
		Public ReadOnly Property TramCalculatedCost() As DoubleField Implements IFlowAndResult.TramCalculatedCost
			Get
				Return _TramCalculatedCost
			End Get
		End Property
		''' <summary>
		''' Total flow fields are plain stored values; nothing in this class computes them from the
		''' per-group flows, so keeping them consistent is up to whoever sets them.
		''' </summary>
		Private WithEvents _CalculatedTotalFlowPCU As FlowPcuNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property CalculatedTotalFlowPCU() As FlowPcuNode Implements IFlowAndResult.CalculatedTotalFlowPCU
			Get
				Return _CalculatedTotalFlowPCU
			End Get
		End Property
		Private WithEvents _CalculatedTotalFlowVeh As FlowNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property CalculatedTotalFlowVeh() As FlowNode Implements IFlowAndResult.CalculatedTotalFlowVeh
			Get
				Return _CalculatedTotalFlowVeh
			End Get
		End Property
		''' <summary>
		''' Average journey time and distance are likewise stored, not derived here from the
		''' per-group values.
		''' </summary>
		Private WithEvents _AvgJourneyTime As SecondMetricItemB
		<CollectionItem(True, False)> _
		Public ReadOnly Property AvgJourneyTime() As SecondMetricItemB
			Get
				Return _AvgJourneyTime
			End Get
		End Property
		Private WithEvents _AvgJourneyDist As DistanceNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property AvgJourneyDist() As DistanceNode
			Get
				Return _AvgJourneyDist
			End Get
		End Property
		Private WithEvents _CalculatedTotalCost As DoubleField
		<CollectionItem(True, False)> _
		Public ReadOnly Property CalculatedTotalCost() As DoubleField Implements IFlowAndResult.CalculatedTotalCost
			Get
				Return _CalculatedTotalCost
			End Get
		End Property

		''' <summary>
		''' Convenience form that always applies schema defaults to every field.
		''' </summary>
		Public Sub New(ByVal parentIn As ODMatrixPathsPath)
			MyClass.New(parentIn, True)
		End Sub

		''' <summary>
		''' Builds a fresh node whose fields get their schema from their names; pass SetDefaults
		''' False when the values will be loaded or copied straight after, so the defaults are not
		''' written and then overwritten.
		''' </summary>
		Public Sub New(ByVal parentIn As ODMatrixPathsPath, ByVal SetDefaults As Boolean)
			MyClass._parent = parentIn
			' Looks up the child schema named "FlowsAndResults" on the parent's schema, so the
			' parent must already have its schema set and that schema must contain this child.
			Me._schema = MyClass._parent.Schema.Children.Item("FlowsAndResults")

			' Each assignment to a WithEvents field also attaches OnChildDataChanged to that
			' field's DataChangedEvent, which is how child changes reach this object's listeners.
			Me._AttTimeSegment = New ReportedIntField(CType(Me, IModelObject), "TimeSegment")
			Me._NormalCalculatedFlowPCU = New FlowPcuNode(CType(Me, IModelObject), "NormalCalculatedFlowPCU")
			Me._NormalCalculatedFlowVeh = New FlowNode(CType(Me, IModelObject), "NormalCalculatedFlowVeh")
			Me._BusCalculatedFlowPCU = New FlowPcuNode(CType(Me, IModelObject), "BusCalculatedFlowPCU")
			Me._BusCalculatedFlowVeh = New FlowNode(CType(Me, IModelObject), "BusCalculatedFlowVeh")
			Me._TramCalculatedFlowPCU = New FlowPcuNode(CType(Me, IModelObject), "TramCalculatedFlowPCU")
			Me._TramCalculatedFlowVeh = New FlowNode(CType(Me, IModelObject), "TramCalculatedFlowVeh")
			Me._PedestrianCalculatedFlow = New FlowPcuNode(CType(Me, IModelObject), "PedestrianCalculatedFlow")
			Me._NormalJourneyTime = New SecondMetricItemB(CType(Me, IModelObject), "NormalJourneyTime")
			Me._BusJourneyTime = New SecondMetricItemB(CType(Me, IModelObject), "BusJourneyTime")
			Me._TramJourneyTime = New SecondMetricItemB(CType(Me, IModelObject), "TramJourneyTime")
			Me._PedestrianJourneyTime = New SecondMetricItemB(CType(Me, IModelObject), "PedestrianJourneyTime")
			Me._NormalJourneyDist = New DistanceNode(CType(Me, IModelObject), "NormalJourneyDist")
			Me._BusJourneydist = New DistanceNode(CType(Me, IModelObject), "BusJourneydist")
			Me._TramJourneyDist = New DistanceNode(CType(Me, IModelObject), "TramJourneyDist")
			Me._PedestrianJourneyDist = New DistanceNode(CType(Me, IModelObject), "PedestrianJourneyDist")
			Me._NormalCalculatedCost = New DoubleField(CType(Me, IModelObject), "NormalCalculatedCost")
			Me._BusCalculatedCost = New DoubleField(CType(Me, IModelObject), "BusCalculatedCost")
			Me._TramCalculatedCost = New DoubleField(CType(Me, IModelObject), "TramCalculatedCost")
			Me._CalculatedTotalFlowPCU = New FlowPcuNode(CType(Me, IModelObject), "CalculatedTotalFlowPCU")
			Me._CalculatedTotalFlowVeh = New FlowNode(CType(Me, IModelObject), "CalculatedTotalFlowVeh")
			Me._AvgJourneyTime = New SecondMetricItemB(CType(Me, IModelObject), "AvgJourneyTime")
			Me._AvgJourneyDist = New DistanceNode(CType(Me, IModelObject), "AvgJourneyDist")
			Me._CalculatedTotalCost = New DoubleField(CType(Me, IModelObject), "CalculatedTotalCost")

			' Defaults are applied only after every field exists, in the same order as
			' construction; with SetDefaults False each field holds whatever its own constructor
			' gave it.
			If SetDefaults Then
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttTimeSegment)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NormalCalculatedFlowPCU)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NormalCalculatedFlowVeh)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BusCalculatedFlowPCU)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BusCalculatedFlowVeh)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TramCalculatedFlowPCU)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TramCalculatedFlowVeh)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedestrianCalculatedFlow)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NormalJourneyTime)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BusJourneyTime)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TramJourneyTime)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedestrianJourneyTime)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NormalJourneyDist)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BusJourneydist)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TramJourneyDist)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedestrianJourneyDist)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NormalCalculatedCost)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BusCalculatedCost)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TramCalculatedCost)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedTotalFlowPCU)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedTotalFlowVeh)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AvgJourneyTime)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AvgJourneyDist)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedTotalCost)
			End If
		End Sub

		''' --------------------------------------------------------------------------------
		''' <summary>
		''' Create another copy of this object and all of its children
		''' </summary>
		''' <param name="parentIn"></param>
		''' <param name="itemToClone"></param>
		''' <remarks></remarks>
		''' --------------------------------------------------------------------------------
		Public Sub New(ByVal parentIn As ODMatrixPathsPath, ByVal itemToClone As ODMatrixPathsPathFlowsAndResults)
			' Clone constructor: it copies structure, not values. Each new field reuses the
			' matching schema object of itemToClone instead of a name lookup, and no defaults are
			' applied, so values appear only once AddChild copies them, as Merge does.
			MyClass._parent = parentIn
			' Shares the source's schema object rather than looking it up from parentIn, so the
			' clone keeps the source's schema even under a different parent.
			Me._schema = itemToClone.Schema

			' itemToClone must not be disposed, since its fields are Nothing after Dispose and
			' reading their Schema would then throw.
			Me._AttTimeSegment = New ReportedIntField(CType(Me, IModelObject), itemToClone._AttTimeSegment.Schema)
			Me._NormalCalculatedFlowPCU = New FlowPcuNode(CType(Me, IModelObject), itemToClone._NormalCalculatedFlowPCU.Schema)
			Me._NormalCalculatedFlowVeh = New FlowNode(CType(Me, IModelObject), itemToClone._NormalCalculatedFlowVeh.Schema)
			Me._BusCalculatedFlowPCU = New FlowPcuNode(CType(Me, IModelObject), itemToClone._BusCalculatedFlowPCU.Schema)
			Me._BusCalculatedFlowVeh = New FlowNode(CType(Me, IModelObject), itemToClone._BusCalculatedFlowVeh.Schema)
			Me._TramCalculatedFlowPCU = New FlowPcuNode(CType(Me, IModelObject), itemToClone._TramCalculatedFlowPCU.Schema)
			Me._TramCalculatedFlowVeh = New FlowNode(CType(Me, IModelObject), itemToClone._TramCalculatedFlowVeh.Schema)
			Me._PedestrianCalculatedFlow = New FlowPcuNode(CType(Me, IModelObject), itemToClone._PedestrianCalculatedFlow.Schema)
			Me._NormalJourneyTime = New SecondMetricItemB(CType(Me, IModelObject), itemToClone._NormalJourneyTime.Schema)
			Me._BusJourneyTime = New SecondMetricItemB(CType(Me, IModelObject), itemToClone._BusJourneyTime.Schema)
			Me._TramJourneyTime = New SecondMetricItemB(CType(Me, IModelObject), itemToClone._TramJourneyTime.Schema)
			Me._PedestrianJourneyTime = New SecondMetricItemB(CType(Me, IModelObject), itemToClone._PedestrianJourneyTime.Schema)
			Me._NormalJourneyDist = New DistanceNode(CType(Me, IModelObject), itemToClone._NormalJourneyDist.Schema)
			Me._BusJourneydist = New DistanceNode(CType(Me, IModelObject), itemToClone._BusJourneydist.Schema)
			Me._TramJourneyDist = New DistanceNode(CType(Me, IModelObject), itemToClone._TramJourneyDist.Schema)
			Me._PedestrianJourneyDist = New DistanceNode(CType(Me, IModelObject), itemToClone._PedestrianJourneyDist.Schema)
			Me._NormalCalculatedCost = New DoubleField(CType(Me, IModelObject), itemToClone._NormalCalculatedCost.Schema)
			Me._BusCalculatedCost = New DoubleField(CType(Me, IModelObject), itemToClone._BusCalculatedCost.Schema)
			Me._TramCalculatedCost = New DoubleField(CType(Me, IModelObject), itemToClone._TramCalculatedCost.Schema)
			Me._CalculatedTotalFlowPCU = New FlowPcuNode(CType(Me, IModelObject), itemToClone._CalculatedTotalFlowPCU.Schema)
			Me._CalculatedTotalFlowVeh = New FlowNode(CType(Me, IModelObject), itemToClone._CalculatedTotalFlowVeh.Schema)
			Me._AvgJourneyTime = New SecondMetricItemB(CType(Me, IModelObject), itemToClone._AvgJourneyTime.Schema)
			Me._AvgJourneyDist = New DistanceNode(CType(Me, IModelObject), itemToClone._AvgJourneyDist.Schema)
			Me._CalculatedTotalCost = New DoubleField(CType(Me, IModelObject), itemToClone._CalculatedTotalCost.Schema)
		End Sub

		''' <summary>
		''' Becomes True on the first Dispose call and is never reset, so later calls do nothing.
		''' </summary>
		Private _disposed As Boolean
		ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
			Get
				Return _disposed
			End Get
		End Property

		''' <summary>
		''' Disposes and releases every child field and the parent link only when disposing is True;
		''' with False, just the flag is set and the children are left alone.
		''' </summary>
		Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
			If Not _disposed Then
				If disposing Then
					' Setting each WithEvents field to Nothing after disposing it also detaches
					' OnChildDataChanged from that child, so a disposed node raises no further
					' change events; every property getter then returns Nothing.
					MyClass._AttTimeSegment.Dispose()
					MyClass._AttTimeSegment = Nothing
					MyClass._NormalCalculatedFlowPCU.Dispose()
					MyClass._NormalCalculatedFlowPCU = Nothing
					MyClass._NormalCalculatedFlowVeh.Dispose()
					MyClass._NormalCalculatedFlowVeh = Nothing
					MyClass._BusCalculatedFlowPCU.Dispose()
					MyClass._BusCalculatedFlowPCU = Nothing
					MyClass._BusCalculatedFlowVeh.Dispose()
					MyClass._BusCalculatedFlowVeh = Nothing
					MyClass._TramCalculatedFlowPCU.Dispose()
					MyClass._TramCalculatedFlowPCU = Nothing
					MyClass._TramCalculatedFlowVeh.Dispose()
					MyClass._TramCalculatedFlowVeh = Nothing
					MyClass._PedestrianCalculatedFlow.Dispose()
					MyClass._PedestrianCalculatedFlow = Nothing
					MyClass._NormalJourneyTime.Dispose()
					MyClass._NormalJourneyTime = Nothing
					MyClass._BusJourneyTime.Dispose()
					MyClass._BusJourneyTime = Nothing
					MyClass._TramJourneyTime.Dispose()
					MyClass._TramJourneyTime = Nothing
					MyClass._PedestrianJourneyTime.Dispose()
					MyClass._PedestrianJourneyTime = Nothing
					MyClass._NormalJourneyDist.Dispose()
					MyClass._NormalJourneyDist = Nothing
					MyClass._BusJourneydist.Dispose()
					MyClass._BusJourneydist = Nothing
					MyClass._TramJourneyDist.Dispose()
					MyClass._TramJourneyDist = Nothing
					MyClass._PedestrianJourneyDist.Dispose()
					MyClass._PedestrianJourneyDist = Nothing
					MyClass._NormalCalculatedCost.Dispose()
					MyClass._NormalCalculatedCost = Nothing
					MyClass._BusCalculatedCost.Dispose()
					MyClass._BusCalculatedCost = Nothing
					MyClass._TramCalculatedCost.Dispose()
					MyClass._TramCalculatedCost = Nothing
					MyClass._CalculatedTotalFlowPCU.Dispose()
					MyClass._CalculatedTotalFlowPCU = Nothing
					MyClass._CalculatedTotalFlowVeh.Dispose()
					MyClass._CalculatedTotalFlowVeh = Nothing
					MyClass._AvgJourneyTime.Dispose()
					MyClass._AvgJourneyTime = Nothing
					MyClass._AvgJourneyDist.Dispose()
					MyClass._AvgJourneyDist = Nothing
					MyClass._CalculatedTotalCost.Dispose()
					MyClass._CalculatedTotalCost = Nothing
					' Dropping the parent reference means Parent and IHierarchyNode.Parent return
					' Nothing after disposal.
					MyClass._parent = Nothing
				End If
			End If
			' Set outside both checks, so it also marks the object disposed when called with
			' disposing False.
			_disposed = True
		End Sub

		''' <summary>
		''' Public entry point, which always takes the full release path.
		''' </summary>
		Public Overloads Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			' Tells the runtime no finalization is needed once the children have already been
			' released here.
			GC.SuppressFinalize(Me)
		End Sub

		''' <summary>
		''' Returns a new node under parentObject that carries this object's values; this object is
		''' left unchanged and is not moved to the new parent.
		''' </summary>
		Public Function Merge(ByVal parentObject As IModelObject) As IModelObject Implements IModelObject.Merge
			' parentObject must be an ODMatrixPathsPath, otherwise CType throws
			' InvalidCastException before anything is created.
			Dim collectionitemparent As ODMatrixPathsPath = CType(parentObject, ODMatrixPathsPath)
			' The clone constructor builds the fields with this object's schemas but without
			' values.
			Dim collectionitem As New ODMatrixPathsPathFlowsAndResults(collectionitemparent, Me)
			' The values are filled in here; the call must come after construction because
			' AddChild dereferences the new fields.
			collectionitem.AddChild(Me)
			Return collectionitem
		End Function

		''' <summary>
		''' Copies values field by field from source into the fields this object already owns; no
		''' new children are created, and the parent, schema and IsInCollection stay as they were.
		''' </summary>
		Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
			' source must be this same class, otherwise CType throws InvalidCastException and
			' nothing is copied.
			Dim itemToClone As ODMatrixPathsPathFlowsAndResults = CType(source, ODMatrixPathsPathFlowsAndResults)
			' Each CopyFrom may change a child value and so raise DataChangedEvent through
			' OnChildDataChanged, so listeners can be notified once per field during the copy.
			Me._AttTimeSegment.CopyFrom(itemToClone._AttTimeSegment)
			Me._NormalCalculatedFlowPCU.CopyFrom(itemToClone._NormalCalculatedFlowPCU)
			Me._NormalCalculatedFlowVeh.CopyFrom(itemToClone._NormalCalculatedFlowVeh)
			Me._BusCalculatedFlowPCU.CopyFrom(itemToClone._BusCalculatedFlowPCU)
			Me._BusCalculatedFlowVeh.CopyFrom(itemToClone._BusCalculatedFlowVeh)
			Me._TramCalculatedFlowPCU.CopyFrom(itemToClone._TramCalculatedFlowPCU)
			Me._TramCalculatedFlowVeh.CopyFrom(itemToClone._TramCalculatedFlowVeh)
			Me._PedestrianCalculatedFlow.CopyFrom(itemToClone._PedestrianCalculatedFlow)
			Me._NormalJourneyTime.CopyFrom(itemToClone._NormalJourneyTime)
			Me._BusJourneyTime.CopyFrom(itemToClone._BusJourneyTime)
			Me._TramJourneyTime.CopyFrom(itemToClone._TramJourneyTime)
			Me._PedestrianJourneyTime.CopyFrom(itemToClone._PedestrianJourneyTime)
			Me._NormalJourneyDist.CopyFrom(itemToClone._NormalJourneyDist)
			Me._BusJourneydist.CopyFrom(itemToClone._BusJourneydist)
			Me._TramJourneyDist.CopyFrom(itemToClone._TramJourneyDist)
			Me._PedestrianJourneyDist.CopyFrom(itemToClone._PedestrianJourneyDist)
			Me._NormalCalculatedCost.CopyFrom(itemToClone._NormalCalculatedCost)
			Me._BusCalculatedCost.CopyFrom(itemToClone._BusCalculatedCost)
			Me._TramCalculatedCost.CopyFrom(itemToClone._TramCalculatedCost)
			Me._CalculatedTotalFlowPCU.CopyFrom(itemToClone._CalculatedTotalFlowPCU)
			Me._CalculatedTotalFlowVeh.CopyFrom(itemToClone._CalculatedTotalFlowVeh)
			Me._AvgJourneyTime.CopyFrom(itemToClone._AvgJourneyTime)
			Me._AvgJourneyDist.CopyFrom(itemToClone._AvgJourneyDist)
			Me._CalculatedTotalCost.CopyFrom(itemToClone._CalculatedTotalCost)
		End Sub

		''' <summary>
		''' Despite its name, this reads: each matching attribute or child element found under
		''' xmlNode is loaded into the field of the same name, and a missing one leaves that field's
		''' current value as it is.
		''' </summary>
		Public Sub WriteXml(ByVal xmlNode As Xml.XmlNode) Implements IModelObject.WriteXml
			Dim node As Xml.XmlNode
			' The "@" path selects the TimeSegment attribute, matching the way WriteText writes
			' the time segment as an attribute.
			node = xmlNode.SelectSingleNode("@TimeSegment")
			If (Not node Is Nothing) Then
				Me._AttTimeSegment.LoadFromXml(node)
			End If

			' Element names must match those written by WriteText character for character,
			' including the lower-case "d" in BusJourneydist, or the value is silently skipped.
			node = xmlNode.SelectSingleNode("NormalCalculatedFlowPCU")
			If (Not node Is Nothing) Then
				Me._NormalCalculatedFlowPCU.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("NormalCalculatedFlowVeh")
			If (Not node Is Nothing) Then
				Me._NormalCalculatedFlowVeh.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("BusCalculatedFlowPCU")
			If (Not node Is Nothing) Then
				Me._BusCalculatedFlowPCU.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("BusCalculatedFlowVeh")
			If (Not node Is Nothing) Then
				Me._BusCalculatedFlowVeh.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("TramCalculatedFlowPCU")
			If (Not node Is Nothing) Then
				Me._TramCalculatedFlowPCU.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("TramCalculatedFlowVeh")
			If (Not node Is Nothing) Then
				Me._TramCalculatedFlowVeh.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("PedestrianCalculatedFlow")
			If (Not node Is Nothing) Then
				Me._PedestrianCalculatedFlow.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("NormalJourneyTime")
			If (Not node Is Nothing) Then
				Me._NormalJourneyTime.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("BusJourneyTime")
			If (Not node Is Nothing) Then
				Me._BusJourneyTime.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("TramJourneyTime")
			If (Not node Is Nothing) Then
				Me._TramJourneyTime.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("PedestrianJourneyTime")
			If (Not node Is Nothing) Then
				Me._PedestrianJourneyTime.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("NormalJourneyDist")
			If (Not node Is Nothing) Then
				Me._NormalJourneyDist.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("BusJourneydist")
			If (Not node Is Nothing) Then
				Me._BusJourneydist.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("TramJourneyDist")
			If (Not node Is Nothing) Then
				Me._TramJourneyDist.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("PedestrianJourneyDist")
			If (Not node Is Nothing) Then
				Me._PedestrianJourneyDist.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("NormalCalculatedCost")
			If (Not node Is Nothing) Then
				Me._NormalCalculatedCost.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("BusCalculatedCost")
			If (Not node Is Nothing) Then
				Me._BusCalculatedCost.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("TramCalculatedCost")
			If (Not node Is Nothing) Then
				Me._TramCalculatedCost.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("CalculatedTotalFlowPCU")
			If (Not node Is Nothing) Then
				Me._CalculatedTotalFlowPCU.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("CalculatedTotalFlowVeh")
			If (Not node Is Nothing) Then
				Me._CalculatedTotalFlowVeh.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("AvgJourneyTime")
			If (Not node Is Nothing) Then
				Me._AvgJourneyTime.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("AvgJourneyDist")
			If (Not node Is Nothing) Then
				Me._AvgJourneyDist.LoadFromXml(node)
			End If

			node = xmlNode.SelectSingleNode("CalculatedTotalCost")
			If (Not node Is Nothing) Then
				Me._CalculatedTotalCost.LoadFromXml(node)
			End If
		End Sub

		''' <summary>
		''' Writes this node as one FlowsAndResults element with TimeSegment as an attribute and one
		''' child element per result field, in the same order as the fields are declared.
		''' </summary>
		Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements IModelObject.WriteText
			' When PermittedTrafficChecker rejects this object with its schema, nothing at all is
			' written, not even an empty element.
			If (PermittedTrafficChecker.IsSchemaPermitted(Me, MyClass._schema)) Then
				Dim value As String
				' The TimeSegment attribute is always written, even when its value text is empty,
				' unlike the child elements below.
				writer.Write("<FlowsAndResults")
				writer.Write(" TimeSegment=""")
				writer.Write(Me._AttTimeSegment.ToXmlValue())
				writer.Write("""")
				writer.WriteLine(">")
				' Each child follows one pattern: an empty value text gives a self-closing
				' element, for example "<NormalCalculatedFlowPCU/>", and any other text is wrapped
				' in opening and closing tags; the children are written on one line.
				value = Me._NormalCalculatedFlowPCU.ToXmlValue()
				If (value = "") Then
					writer.Write("<NormalCalculatedFlowPCU/>")
				Else
					writer.Write("<NormalCalculatedFlowPCU>" & value & "</NormalCalculatedFlowPCU>")
				End If
				value = Me._NormalCalculatedFlowVeh.ToXmlValue()
				If (value = "") Then
					writer.Write("<NormalCalculatedFlowVeh/>")
				Else
					writer.Write("<NormalCalculatedFlowVeh>" & value & "</NormalCalculatedFlowVeh>")
				End If
				value = Me._BusCalculatedFlowPCU.ToXmlValue()
				If (value = "") Then
					writer.Write("<BusCalculatedFlowPCU/>")
				Else
					writer.Write("<BusCalculatedFlowPCU>" & value & "</BusCalculatedFlowPCU>")
				End If
				value = Me._BusCalculatedFlowVeh.ToXmlValue()
				If (value = "") Then
					writer.Write("<BusCalculatedFlowVeh/>")
				Else
					writer.Write("<BusCalculatedFlowVeh>" & value & "</BusCalculatedFlowVeh>")
				End If
				value = Me._TramCalculatedFlowPCU.ToXmlValue()
				If (value = "") Then
					writer.Write("<TramCalculatedFlowPCU/>")
				Else
					writer.Write("<TramCalculatedFlowPCU>" & value & "</TramCalculatedFlowPCU>")
				End If
				value = Me._TramCalculatedFlowVeh.ToXmlValue()
				If (value = "") Then
					writer.Write("<TramCalculatedFlowVeh/>")
				Else
					writer.Write("<TramCalculatedFlowVeh>" & value & "</TramCalculatedFlowVeh>")
				End If
				value = Me._PedestrianCalculatedFlow.ToXmlValue()
				If (value = "") Then
					writer.Write("<PedestrianCalculatedFlow/>")
				Else
					writer.Write("<PedestrianCalculatedFlow>" & value & "</PedestrianCalculatedFlow>")
				End If
				value = Me._NormalJourneyTime.ToXmlValue()
				If (value = "") Then
					writer.Write("<NormalJourneyTime/>")
				Else
					writer.Write("<NormalJourneyTime>" & value & "</NormalJourneyTime>")
				End If
				value = Me._BusJourneyTime.ToXmlValue()
				If (value = "") Then
					writer.Write("<BusJourneyTime/>")
				Else
					writer.Write("<BusJourneyTime>" & value & "</BusJourneyTime>")
				End If
				value = Me._TramJourneyTime.ToXmlValue()
				If (value = "") Then
					writer.Write("<TramJourneyTime/>")
				Else
					writer.Write("<TramJourneyTime>" & value & "</TramJourneyTime>")
				End If
				value = Me._PedestrianJourneyTime.ToXmlValue()
				If (value = "") Then
					writer.Write("<PedestrianJourneyTime/>")
				Else
					writer.Write("<PedestrianJourneyTime>" & value & "</PedestrianJourneyTime>")
				End If
				value = Me._NormalJourneyDist.ToXmlValue()
				If (value = "") Then
					writer.Write("<NormalJourneyDist/>")
				Else
					writer.Write("<NormalJourneyDist>" & value & "</NormalJourneyDist>")
				End If
				value = Me._BusJourneydist.ToXmlValue()
				If (value = "") Then
					writer.Write("<BusJourneydist/>")
				Else
					writer.Write("<BusJourneydist>" & value & "</BusJourneydist>")
				End If
				value = Me._TramJourneyDist.ToXmlValue()
				If (value = "") Then
					writer.Write("<TramJourneyDist/>")
				Else
					writer.Write("<TramJourneyDist>" & value & "</TramJourneyDist>")
				End If
				value = Me._PedestrianJourneyDist.ToXmlValue()
				If (value = "") Then
					writer.Write("<PedestrianJourneyDist/>")
				Else
					writer.Write("<PedestrianJourneyDist>" & value & "</PedestrianJourneyDist>")
				End If
				value = Me._NormalCalculatedCost.ToXmlValue()
				If (value = "") Then
					writer.Write("<NormalCalculatedCost/>")
				Else
					writer.Write("<NormalCalculatedCost>" & value & "</NormalCalculatedCost>")
				End If
				value = Me._BusCalculatedCost.ToXmlValue()
				If (value = "") Then
					writer.Write("<BusCalculatedCost/>")
				Else
					writer.Write("<BusCalculatedCost>" & value & "</BusCalculatedCost>")
				End If
				value = Me._TramCalculatedCost.ToXmlValue()
				If (value = "") Then
					writer.Write("<TramCalculatedCost/>")
				Else
					writer.Write("<TramCalculatedCost>" & value & "</TramCalculatedCost>")
				End If
				value = Me._CalculatedTotalFlowPCU.ToXmlValue()
				If (value = "") Then
					writer.Write("<CalculatedTotalFlowPCU/>")
				Else
					writer.Write("<CalculatedTotalFlowPCU>" & value & "</CalculatedTotalFlowPCU>")
				End If
				value = Me._CalculatedTotalFlowVeh.ToXmlValue()
				If (value = "") Then
					writer.Write("<CalculatedTotalFlowVeh/>")
				Else
					writer.Write("<CalculatedTotalFlowVeh>" & value & "</CalculatedTotalFlowVeh>")
				End If
				value = Me._AvgJourneyTime.ToXmlValue()
				If (value = "") Then
					writer.Write("<AvgJourneyTime/>")
				Else
					writer.Write("<AvgJourneyTime>" & value & "</AvgJourneyTime>")
				End If
				value = Me._AvgJourneyDist.ToXmlValue()
				If (value = "") Then
					writer.Write("<AvgJourneyDist/>")
				Else
					writer.Write("<AvgJourneyDist>" & value & "</AvgJourneyDist>")
				End If
				value = Me._CalculatedTotalCost.ToXmlValue()
				If (value = "") Then
					writer.Write("<CalculatedTotalCost/>")
				Else
					writer.Write("<CalculatedTotalCost>" & value & "</CalculatedTotalCost>")
				End If
				' The closing tag ends with a line break, so each FlowsAndResults element takes
				' two lines of output.
				writer.WriteLine("</FlowsAndResults>")
			End If
		End Sub

		''' <summary>
		''' Shared handler for all child fields, attached through the Handles list and the
		''' WithEvents assignments; a field left out of this list would change without notifying
		''' this object's listeners.
		''' </summary>
		Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _
			_NormalCalculatedFlowPCU.DataChangedEvent, _NormalCalculatedFlowVeh.DataChangedEvent, _
			_BusCalculatedFlowPCU.DataChangedEvent, _BusCalculatedFlowVeh.DataChangedEvent, _
			_TramCalculatedFlowPCU.DataChangedEvent, _TramCalculatedFlowVeh.DataChangedEvent, _
			_PedestrianCalculatedFlow.DataChangedEvent, _NormalJourneyTime.DataChangedEvent, _
			_BusJourneyTime.DataChangedEvent, _TramJourneyTime.DataChangedEvent, _
			_PedestrianJourneyTime.DataChangedEvent, _NormalJourneyDist.DataChangedEvent, _
			_BusJourneydist.DataChangedEvent, _TramJourneyDist.DataChangedEvent, _
			_PedestrianJourneyDist.DataChangedEvent, _NormalCalculatedCost.DataChangedEvent, _
			_BusCalculatedCost.DataChangedEvent, _TramCalculatedCost.DataChangedEvent, _
			_CalculatedTotalFlowPCU.DataChangedEvent, _CalculatedTotalFlowVeh.DataChangedEvent, _
			_AvgJourneyTime.DataChangedEvent, _AvgJourneyDist.DataChangedEvent, _
			_CalculatedTotalCost.DataChangedEvent
			' Passes on the original sender and arguments unchanged, so listeners see the child
			' field that changed rather than this object.
			RaiseEvent DataChangedEvent(sender, e)
		End Sub
#Region "  UtilityFunctions  "

		''' <summary>
		''' Maps each VehicleType value to its time field: Kind0 to Normal, Kind1 to Bus, Kind2 to
		''' Tram and Kind3 to Pedestrian; the same mapping is used by the three helpers below.
		''' </summary>
		Public Function JourneyTimeFor(ByVal vehType As Utilities.VehicleType) As SecondMetricItemB
			Select Case vehType
				Case TRANSYTDataModel.Utilities.VehicleType.Kind0 : Return Me.NormalJourneyTime
				Case TRANSYTDataModel.Utilities.VehicleType.Kind1 : Return Me.BusJourneyTime
				Case TRANSYTDataModel.Utilities.VehicleType.Kind2 : Return Me.TramJourneyTime
				Case TRANSYTDataModel.Utilities.VehicleType.Kind3 : Return Me.PedestrianJourneyTime
				Case Else
					' Any other VehicleType value throws NotImplementedException instead of
					' returning Nothing.
					Throw New System.NotImplementedException("Unsupported vehicle type.")
			End Select
		End Function

		''' <summary>
		''' Same Kind0 to Kind3 mapping as JourneyTimeFor, returning the distance field instead.
		''' </summary>
		Public Function JourneyDistFor(ByVal vehType As Utilities.VehicleType) As DistanceNode
			Select Case vehType
				Case TRANSYTDataModel.Utilities.VehicleType.Kind0 : Return Me.NormalJourneyDist
				Case TRANSYTDataModel.Utilities.VehicleType.Kind1 : Return Me.BusJourneydist
				Case TRANSYTDataModel.Utilities.VehicleType.Kind2 : Return Me.TramJourneyDist
				Case TRANSYTDataModel.Utilities.VehicleType.Kind3 : Return Me.PedestrianJourneyDist
				Case Else
					Throw New System.NotImplementedException("Unsupported vehicle type.")
			End Select
		End Function

		''' <summary>
		''' Stores the pcu and veh parts of value in the PCU and Veh fields of the chosen group;
		''' each assignment goes through the field and so can raise a change event.
		''' </summary>
		Public Sub SetCalculatedFlow(ByVal vehType As Utilities.VehicleType, ByVal value As Cpdm.Units.FlowRate)
			Select Case vehType
				Case TRANSYTDataModel.Utilities.VehicleType.Kind0
					Me.NormalCalculatedFlowPCU.Value = value.pcu
					Me.NormalCalculatedFlowVeh.Value = value.veh

				Case TRANSYTDataModel.Utilities.VehicleType.Kind1
					Me.BusCalculatedFlowPCU.Value = value.pcu
					Me.BusCalculatedFlowVeh.Value = value.veh

				Case TRANSYTDataModel.Utilities.VehicleType.Kind2
					Me.TramCalculatedFlowPCU.Value = value.pcu
					Me.TramCalculatedFlowVeh.Value = value.veh

				Case TRANSYTDataModel.Utilities.VehicleType.Kind3
					' Kind3 keeps only value.pcu and drops value.veh, so for example setting pcu 5
					' and veh 3 and then calling GetCalculatedFlow for Kind3 gives back pcu 5 and
					' veh 1.0.
					Me.PedestrianCalculatedFlow.Value = value.pcu

				Case Else
					Throw New System.NotImplementedException("Unsupported vehicle type.")
			End Select
		End Sub

		''' <summary>
		''' Rebuilds a FlowRate from the stored pcu and veh fields of the chosen group, the reverse
		''' of SetCalculatedFlow for Kind0 to Kind2.
		''' </summary>
		Public Function GetCalculatedFlow(ByVal vehType As Utilities.VehicleType) As Cpdm.Units.FlowRate
			Select Case vehType
				Case TRANSYTDataModel.Utilities.VehicleType.Kind0 : Return New Cpdm.Units.FlowRate(Me.NormalCalculatedFlowPCU.Value, Me.NormalCalculatedFlowVeh.Value)
				Case TRANSYTDataModel.Utilities.VehicleType.Kind1 : Return New Cpdm.Units.FlowRate(Me.BusCalculatedFlowPCU.Value, Me.BusCalculatedFlowVeh.Value)
				Case TRANSYTDataModel.Utilities.VehicleType.Kind2 : Return New Cpdm.Units.FlowRate(Me.TramCalculatedFlowPCU.Value, Me.TramCalculatedFlowVeh.Value)
				' With no pedestrian vehicle field, the veh part is the constant 1.0 whatever was
				' stored, and the pcu part comes from PedestrianCalculatedFlow.
				Case TRANSYTDataModel.Utilities.VehicleType.Kind3 : Return New Cpdm.Units.FlowRate(Me.PedestrianCalculatedFlow.Value, 1.0R)
				Case Else
					Throw New System.NotImplementedException("Unsupported vehicle type.")
			End Select
		End Function

#End Region
	End Class

End Namespace
