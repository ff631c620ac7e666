' Holds one OD matrix of the network model: sixteen scalar settings items plus child containers
' for locations, paths, the flow matrix, netcon data, a demand set node and observed flows, each
' created with this object as owner. A matrix is built either from its parent's schema, optionally
' setting every scalar item to its default, or by cloning another matrix's schemas, after which
' Merge calls AddChild to copy the values across. WriteXml loads values from an XML node and
' WriteText streams them out as tagged text; both walk the members in the same fixed order and
' hand containers to their own methods. Change events from every member are re-raised through
' DataChangedEvent, and Dispose tears all members down. Query properties at the end pick locations
' and paths out of the Locations and Paths containers.
Imports System.Xml
Imports Framework.DataModel.Types
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities


Namespace TRANSYTDataModel.TRANSYTData


Public Class ODMatrix
	Implements IDisposable, IModelObject, IMembershipItem, INamedItem, IUniquelyIdentified


	''' <summary>
	''' Set by both constructors and cleared last in Dispose(True); the typed Parent and the
	''' IHierarchyNode Parent both return this same reference.
	''' </summary>
	Private _Parent As NetworkOdMatrices
	''' <summary>
	''' Looked up as the parent schema's child named ODMatrix, or shared with the matrix being
	''' cloned; WriteText passes it to the permission check that decides whether anything is
	''' written.
	''' </summary>
	Private ReadOnly _Schema As SchemaElement
	''' <summary>
	''' Set at the end of every Dispose(Boolean) call, whether or not managed teardown ran, so a
	''' second Dispose finds it True and skips the teardown.
	''' </summary>
	Private _IsDisposed As Boolean


	''' <summary>
	''' Raised only by GenericDataChangedEventHandler, passing on the sender and arguments of
	''' whichever item or container changed.
	''' </summary>
	Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent


	Public ReadOnly Property Parent() As NetworkOdMatrices
		Get
			Return _Parent
		End Get
	End Property
	''' <summary>
	''' Private interface implementation, so generic hierarchy code sees the parent as an
	''' IModelObject while typed callers use Parent.
	''' </summary>
	Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
		Get
			Return _Parent
		End Get
	End Property


	Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
		Get
			Return _Schema
		End Get
	End Property


	''' <summary>
	''' Starts False and is not changed anywhere in this class.
	''' </summary>
	Public Property IsInCollection() As Boolean = False Implements IMembershipItem.IsInCollection


	#Region " Properties "

	''' <summary>
	''' Every item and container field is declared WithEvents so that GenericDataChangedEventHandler
	''' hears its DataChangedEvent; setting such a field to Nothing in Dispose also detaches that
	''' handler.
	''' </summary>
	Private WithEvents _ID As MetaUniqueID
	''' <summary>
	''' The property is Private, so the ID can be reached only through IUniquelyIdentified.UniqueID.
	''' </summary>
	<CollectionItem(True, False)>
	Private ReadOnly Property UniqueID() As MetaUniqueID Implements _
		IUniquelyIdentified.UniqueID
		Get
			Return _ID
		End Get

	End Property
	Private WithEvents _Name As MetaString
	<CollectionItem(True, False)>
	Public ReadOnly Property Name() As MetaString Implements INamedItem.Name
		Get
			Return _Name
		End Get
	End Property
	Private WithEvents _UseForPointToPointTable As BoolDataItem
	<CollectionItem(True, False)>
	Public ReadOnly Property UseForPointToPointTable() As BoolDataItem
		Get
			Return _UseForPointToPointTable
		End Get
	End Property
	Private WithEvents _AutoCalculate As BoolDataItem
	<CollectionItem(True, False)>
	Public ReadOnly Property AutoCalculate() As BoolDataItem
		Get
			Return _AutoCalculate
		End Get
	End Property
	Private WithEvents _AllocationMode As MetaEnumerationODMatrixallocationmode
	<CollectionItem(True, False)>
	Public ReadOnly Property AllocationMode() As MetaEnumerationODMatrixallocationmode
		Get
			Return _AllocationMode
		End Get
	End Property
	Private WithEvents _AllowPathsPastExitLocations As BoolDataItem
	<CollectionItem(True, False)>
	Public ReadOnly Property AllowPathsPastExitLocations() As BoolDataItem
		Get
			Return _AllowPathsPastExitLocations
		End Get
	End Property
	Private WithEvents _AllowLoopedPathsOnArms As BoolDataItem
	<CollectionItem(True, False)>
	Public ReadOnly Property AllowLoopedPathsOnArms() As BoolDataItem
		Get
			Return _AllowLoopedPathsOnArms
		End Get
	End Property
	Private WithEvents _AllowLoopedPathsOnTrafficNodes As BoolDataItem
	<CollectionItem(True, False)>
	Public ReadOnly Property AllowLoopedPathsOnTrafficNodes() As BoolDataItem
		Get
			Return _AllowLoopedPathsOnTrafficNodes
		End Get
	End Property
	Private WithEvents _CopyFlows As BoolDataItem
	<CollectionItem(True, False)>
	Public ReadOnly Property CopyFlows() As BoolDataItem
		Get
			Return _CopyFlows
		End Get
	End Property
	Private WithEvents _CopiedFromMatrixID As MetaString
	<CollectionItem(True, False)>
	Public ReadOnly Property CopiedFromMatrixID() As MetaString
		Get
			Return _CopiedFromMatrixID
		End Get
	End Property
	Private WithEvents _LimitPathsByLength As BoolDataItem
	<CollectionItem(True, False)>
	Public ReadOnly Property LimitPathsByLength() As BoolDataItem
		Get
			Return _LimitPathsByLength
		End Get
	End Property
	Private WithEvents _PathLengthLimitMultiplier As DoubleField
	<CollectionItem(True, False)>
	Public ReadOnly Property PathLengthLimitMultiplier() As DoubleField
		Get
			Return _PathLengthLimitMultiplier
		End Get
	End Property
	Private WithEvents _LimitPathsByNumber As BoolDataItem
	<CollectionItem(True, False)>
	Public ReadOnly Property LimitPathsByNumber() As BoolDataItem
		Get
			Return _LimitPathsByNumber
		End Get
	End Property
	Private WithEvents _PathNumberLimit As IntNode
	<CollectionItem(True, False)>
	Public ReadOnly Property PathNumberLimit() As IntNode
		Get
			Return _PathNumberLimit
		End Get
	End Property
	Private WithEvents _LimitPathsByFlow As BoolDataItem
	<CollectionItem(True, False)>
	Public ReadOnly Property LimitPathsByFlow() As BoolDataItem
		Get
			Return _LimitPathsByFlow
		End Get
	End Property
	Private WithEvents _LowPathFlowThreshold As IntNode
	<CollectionItem(True, False)>
	Public ReadOnly Property LowPathFlowThreshold() As IntNode
		Get
			Return _LowPathFlowThreshold
		End Get
	End Property

	#End Region ' Properties


	#Region " Containers "
	''' <summary>
	''' Containers are created from the SetDefaults flag or from the matching container of a clone,
	''' and are merged, loaded and written through their own AddChild, WriteXml and WriteText.
	''' </summary>
	Private WithEvents _Locations As OdMatrixLocationSet
	<CollectionItem(True, False)>
	Public ReadOnly Property Locations() As OdMatrixLocationSet
	Get
		Return _Locations
	End Get
	End Property

	Private WithEvents _Paths As OdMatrixPaths
	<CollectionItem(True, False)>
	Public ReadOnly Property Paths() As OdMatrixPaths
	Get
		Return _Paths
	End Get
	End Property

	Private WithEvents _FlowMatrix As TransytResults.FlowMatrix
	<CollectionItem(True, False)>
	Public ReadOnly Property FlowMatrix() As TransytResults.FlowMatrix
	Get
		Return _FlowMatrix
	End Get
	End Property

	Private WithEvents _Netcon As OdMatrixNetcon
	<CollectionItem(True, False)>
	Public ReadOnly Property Netcon() As OdMatrixNetcon
	Get
		Return _Netcon
	End Get
	End Property

	''' <summary>
	''' Although listed with the containers, this node is created by name and read and written
	''' through ReadXml and GetXmlText like a scalar item, yet merged through AddChild like a
	''' container.
	''' </summary>
	Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
	<CollectionItem(True, False)>
	Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
	Get
		Return _DemandSetDataGroup
	End Get
	End Property

	Private WithEvents _ObservedFlows As ObservedFlowsCollection
	<CollectionItem(True, False)>
	Public ReadOnly Property ObservedFlows() As ObservedFlowsCollection
	Get
		Return _ObservedFlows
	End Get
	End Property

	#End Region ' Containers


	#Region " Common Functions "

	''' <summary>
	''' Delegates with SetDefaults True, so all sixteen scalar items get their default values.
	''' </summary>
	Public Sub New ( _
			ByVal parentIn As NetworkOdMatrices)

		Me.New(parentIn, True)

	End Sub

	''' <summary>
	''' parentIn must not be Nothing, since its Schema is dereferenced at once to find this matrix's
	''' schema.
	''' </summary>
	Public Sub New ( _
			ByVal parentIn As NetworkOdMatrices, _
			ByVal SetDefaults As Boolean)

		MyBase.New()

		_Parent = parentIn
		_Schema = _Parent.Schema.Children.Item("ODMatrix")


		' Each item is bound to this object and named by a string; these are the same strings
		' WriteXml looks up and WriteText writes as tags.
		_ID = New MetaUniqueID( _
			Me, _
			"ID")
		_Name = New MetaString( _
			Me, _
			"Name")
		_UseForPointToPointTable = New BoolDataItem( _
			Me, _
			"UseForPointToPointTable")
		_AutoCalculate = New BoolDataItem( _
			Me, _
			"AutoCalculate")
		_AllocationMode = New MetaEnumerationODMatrixallocationmode( _
			Me, _
			"AllocationMode")
		_AllowPathsPastExitLocations = New BoolDataItem( _
			Me, _
			"AllowPathsPastExitLocations")
		_AllowLoopedPathsOnArms = New BoolDataItem( _
			Me, _
			"AllowLoopedPathsOnArms")
		_AllowLoopedPathsOnTrafficNodes = New BoolDataItem( _
			Me, _
			"AllowLoopedPathsOnTrafficNodes")
		_CopyFlows = New BoolDataItem( _
			Me, _
			"CopyFlows")
		_CopiedFromMatrixID = New MetaString( _
			Me, _
			"CopiedFromMatrixID")
		_LimitPathsByLength = New BoolDataItem( _
			Me, _
			"LimitPathsByLength")
		_PathLengthLimitMultiplier = New DoubleField( _
			Me, _
			"PathLengthLimitMultiplier")
		_LimitPathsByNumber = New BoolDataItem( _
			Me, _
			"LimitPathsByNumber")
		_PathNumberLimit = New IntNode( _
			Me, _
			"PathNumberLimit")
		_LimitPathsByFlow = New BoolDataItem( _
			Me, _
			"LimitPathsByFlow")
		_LowPathFlowThreshold = New IntNode( _
			Me, _
			"LowPathFlowThreshold")

		' Containers receive SetDefaults themselves, so whether they take defaults follows this
		' call.
		_Locations = New OdMatrixLocationSet(Me, SetDefaults)
		_Paths = New OdMatrixPaths(Me, SetDefaults)
		_FlowMatrix = New TransytResults.FlowMatrix(Me, SetDefaults)
		_Netcon = New OdMatrixNetcon(Me, SetDefaults)
		' DemandSetDataGroup is built by name like a scalar item, not with SetDefaults, and gets
		' no InitializeFieldValue call either.
		_DemandSetDataGroup = New DataTypes.DemandSetNode( _
			Me, _
			"DemandSetDataGroup")
		_ObservedFlows = New ObservedFlowsCollection(Me, SetDefaults)

		' With SetDefaults False the sixteen scalar items are left exactly as their constructors
		' made them and nothing is initialised.
		If SetDefaults Then ' Set the defaults

		DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseForPointToPointTable)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoCalculate)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllocationMode)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllowPathsPastExitLocations)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllowLoopedPathsOnArms)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllowLoopedPathsOnTrafficNodes)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_CopyFlows)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_CopiedFromMatrixID)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_LimitPathsByLength)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_PathLengthLimitMultiplier)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_LimitPathsByNumber)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_PathNumberLimit)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_LimitPathsByFlow)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(_LowPathFlowThreshold)


		End If ' Set the defaults

	End Sub

	''' <summary>
	''' Builds the same structure as itemToClone, reusing its schemas, but copies no scalar values;
	''' Merge calls AddChild afterwards to do that.
	''' </summary>
	Public Sub New ( _
			ByVal parentIn As NetworkOdMatrices, ByVal itemToClone As ODMatrix)

		MyBase.New()

		_Parent = parentIn
		' The schema comes from the clone rather than from parentIn, so this constructor never
		' dereferences parentIn.
		_Schema = itemToClone.Schema

		_ID = New MetaUniqueID( _
			Me, _
			itemToClone._ID.Schema)
		_Name = New MetaString( _
			Me, _
			itemToClone._Name.Schema)
		_UseForPointToPointTable = New BoolDataItem( _
			Me, _
			itemToClone._UseForPointToPointTable.Schema)
		_AutoCalculate = New BoolDataItem( _
			Me, _
			itemToClone._AutoCalculate.Schema)
		_AllocationMode = New MetaEnumerationODMatrixallocationmode( _
			Me, _
			itemToClone._AllocationMode.Schema)
		_AllowPathsPastExitLocations = New BoolDataItem( _
			Me, _
			itemToClone._AllowPathsPastExitLocations.Schema)
		_AllowLoopedPathsOnArms = New BoolDataItem( _
			Me, _
			itemToClone._AllowLoopedPathsOnArms.Schema)
		_AllowLoopedPathsOnTrafficNodes = New BoolDataItem( _
			Me, _
			itemToClone._AllowLoopedPathsOnTrafficNodes.Schema)
		_CopyFlows = New BoolDataItem( _
			Me, _
			itemToClone._CopyFlows.Schema)
		_CopiedFromMatrixID = New MetaString( _
			Me, _
			itemToClone._CopiedFromMatrixID.Schema)
		_LimitPathsByLength = New BoolDataItem( _
			Me, _
			itemToClone._LimitPathsByLength.Schema)
		_PathLengthLimitMultiplier = New DoubleField( _
			Me, _
			itemToClone._PathLengthLimitMultiplier.Schema)
		_LimitPathsByNumber = New BoolDataItem( _
			Me, _
			itemToClone._LimitPathsByNumber.Schema)
		_PathNumberLimit = New IntNode( _
			Me, _
			itemToClone._PathNumberLimit.Schema)
		_LimitPathsByFlow = New BoolDataItem( _
			Me, _
			itemToClone._LimitPathsByFlow.Schema)
		_LowPathFlowThreshold = New IntNode( _
			Me, _
			itemToClone._LowPathFlowThreshold.Schema)

		_Locations = New OdMatrixLocationSet(Me, itemToClone._Locations)
		_Paths = New OdMatrixPaths(Me, itemToClone._Paths)
		_FlowMatrix = New TransytResults.FlowMatrix(Me, itemToClone._FlowMatrix)
		_Netcon = New OdMatrixNetcon(Me, itemToClone._Netcon)
		_DemandSetDataGroup = New DataTypes.DemandSetNode( _
			Me, _
			itemToClone._DemandSetDataGroup.Schema)
		_ObservedFlows = New ObservedFlowsCollection(Me, itemToClone._ObservedFlows)

	End Sub

	Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
		Get
			Return _IsDisposed
		End Get
	End Property
	''' <summary>
	''' Disposes and clears every member only when disposing is True; a call with False just marks
	''' the object disposed.
	''' </summary>
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		If Not Me._IsDisposed Then
			If disposing Then


		' Each member is disposed and then set to Nothing, which, the fields being WithEvents,
		' also unhooks GenericDataChangedEventHandler; afterwards every public member property
		' returns Nothing.
		_ID.Dispose()
		_ID = Nothing

		_Name.Dispose()
		_Name = Nothing

		_UseForPointToPointTable.Dispose()
		_UseForPointToPointTable = Nothing

		_AutoCalculate.Dispose()
		_AutoCalculate = Nothing

		_AllocationMode.Dispose()
		_AllocationMode = Nothing

		_AllowPathsPastExitLocations.Dispose()
		_AllowPathsPastExitLocations = Nothing

		_AllowLoopedPathsOnArms.Dispose()
		_AllowLoopedPathsOnArms = Nothing

		_AllowLoopedPathsOnTrafficNodes.Dispose()
		_AllowLoopedPathsOnTrafficNodes = Nothing

		_CopyFlows.Dispose()
		_CopyFlows = Nothing

		_CopiedFromMatrixID.Dispose()
		_CopiedFromMatrixID = Nothing

		_LimitPathsByLength.Dispose()
		_LimitPathsByLength = Nothing

		_PathLengthLimitMultiplier.Dispose()
		_PathLengthLimitMultiplier = Nothing

		_LimitPathsByNumber.Dispose()
		_LimitPathsByNumber = Nothing

		_PathNumberLimit.Dispose()
		_PathNumberLimit = Nothing

		_LimitPathsByFlow.Dispose()
		_LimitPathsByFlow = Nothing

		_LowPathFlowThreshold.Dispose()
		_LowPathFlowThreshold = Nothing


		_Locations.Dispose()
		_Locations = Nothing

		_Paths.Dispose()
		_Paths = Nothing

		_FlowMatrix.Dispose()
		_FlowMatrix = Nothing

		_Netcon.Dispose()
		_Netcon = Nothing

		_DemandSetDataGroup.Dispose()
		_DemandSetDataGroup = Nothing

		_ObservedFlows.Dispose()
		_ObservedFlows = Nothing

		' The parent link is dropped last, after all owned members are gone.
		_Parent = Nothing
			End If
		End If
		' Outside both checks, so this runs on every call, including repeated ones.
		_IsDisposed = True
	End Sub
	''' <summary>
	''' Runs the managed teardown and tells the garbage collector no finalizer call is needed for
	''' this object.
	''' </summary>
	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' Produces a new matrix under parentIn that has this matrix's schemas and values: the clone
	''' constructor copies the structure and AddChild copies the data.
	''' </summary>
	Public Function Merge( _
			ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

		' Implicit narrowing conversion: parentIn is expected to be a NetworkOdMatrices.
		Dim parentTyped As NetworkOdMatrices = parentIn
		Dim newODMatrix As New ODMatrix(parentTyped, Me)
		' Copies values from this matrix into the new one, so this matrix itself is only read.
		newODMatrix.AddChild(Me)

		Return newODMatrix

	End Function

	''' <summary>
	''' Despite its name, copies data from the given node into this matrix: scalar items through
	''' CopyFrom and each container through its own AddChild. The argument must be an ODMatrix for
	''' the conversion on the next line to succeed.
	''' </summary>
	Public Sub AddChild( _
			ByVal ODMatrixToClone As IHierarchyNode) Implements IHierarchyNode.AddChild

		Dim TypedODMatrix As ODMatrix = ODMatrixToClone

		_ID.CopyFrom(TypedODMatrix._ID)
		_Name.CopyFrom(TypedODMatrix._Name)
		_UseForPointToPointTable.CopyFrom(TypedODMatrix._UseForPointToPointTable)
		_AutoCalculate.CopyFrom(TypedODMatrix._AutoCalculate)
		_AllocationMode.CopyFrom(TypedODMatrix._AllocationMode)
		_AllowPathsPastExitLocations.CopyFrom(TypedODMatrix._AllowPathsPastExitLocations)
		_AllowLoopedPathsOnArms.CopyFrom(TypedODMatrix._AllowLoopedPathsOnArms)
		_AllowLoopedPathsOnTrafficNodes.CopyFrom(TypedODMatrix._AllowLoopedPathsOnTrafficNodes)
		_CopyFlows.CopyFrom(TypedODMatrix._CopyFlows)
		_CopiedFromMatrixID.CopyFrom(TypedODMatrix._CopiedFromMatrixID)
		_LimitPathsByLength.CopyFrom(TypedODMatrix._LimitPathsByLength)
		_PathLengthLimitMultiplier.CopyFrom(TypedODMatrix._PathLengthLimitMultiplier)
		_LimitPathsByNumber.CopyFrom(TypedODMatrix._LimitPathsByNumber)
		_PathNumberLimit.CopyFrom(TypedODMatrix._PathNumberLimit)
		_LimitPathsByFlow.CopyFrom(TypedODMatrix._LimitPathsByFlow)
		_LowPathFlowThreshold.CopyFrom(TypedODMatrix._LowPathFlowThreshold)

		_Locations.AddChild(TypedODMatrix._Locations)
		_Paths.AddChild(TypedODMatrix._Paths)
		_FlowMatrix.AddChild(TypedODMatrix._FlowMatrix)
		_Netcon.AddChild(TypedODMatrix._Netcon)
		_DemandSetDataGroup.AddChild(TypedODMatrix._DemandSetDataGroup)
		_ObservedFlows.AddChild(TypedODMatrix._ObservedFlows)

	End Sub


	''' <summary>
	''' Despite its name, reads from xmlNode into this matrix. Each member is looked up as a child
	''' element by name; SelectSingleNode takes only the first match, and a missing element leaves
	''' that member's current value unchanged, so partial XML updates only what it contains.
	''' </summary>
	Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

		Dim iD_Node As XmlNode = xmlNode.SelectSingleNode("ID")
		If iD_Node IsNot Nothing Then

			_ID.ReadXml(iD_Node)

		End If

		Dim name_Node As XmlNode = xmlNode.SelectSingleNode("Name")
		If name_Node IsNot Nothing Then

			_Name.ReadXml(name_Node)

		End If

		Dim useForPointToPointTable_Node As XmlNode = xmlNode.SelectSingleNode("UseForPointToPointTable")
		If useForPointToPointTable_Node IsNot Nothing Then

			_UseForPointToPointTable.ReadXml(useForPointToPointTable_Node)

		End If

		Dim autoCalculate_Node As XmlNode = xmlNode.SelectSingleNode("AutoCalculate")
		If autoCalculate_Node IsNot Nothing Then

			_AutoCalculate.ReadXml(autoCalculate_Node)

		End If

		Dim allocationMode_Node As XmlNode = xmlNode.SelectSingleNode("AllocationMode")
		If allocationMode_Node IsNot Nothing Then

			' Enumeration, double and integer items load through LoadFromXml, while boolean and
			' string items use ReadXml.
			_AllocationMode.LoadFromXml(allocationMode_Node)

		End If

		Dim allowPathsPastExitLocations_Node As XmlNode = xmlNode.SelectSingleNode("AllowPathsPastExitLocations")
		If allowPathsPastExitLocations_Node IsNot Nothing Then

			_AllowPathsPastExitLocations.ReadXml(allowPathsPastExitLocations_Node)

		End If

		Dim allowLoopedPathsOnArms_Node As XmlNode = xmlNode.SelectSingleNode("AllowLoopedPathsOnArms")
		If allowLoopedPathsOnArms_Node IsNot Nothing Then

			_AllowLoopedPathsOnArms.ReadXml(allowLoopedPathsOnArms_Node)

		End If

		Dim allowLoopedPathsOnTrafficNodes_Node As XmlNode = xmlNode.SelectSingleNode("AllowLoopedPathsOnTrafficNodes")
		If allowLoopedPathsOnTrafficNodes_Node IsNot Nothing Then

			_AllowLoopedPathsOnTrafficNodes.ReadXml(allowLoopedPathsOnTrafficNodes_Node)

		End If

		Dim copyFlows_Node As XmlNode = xmlNode.SelectSingleNode("CopyFlows")
		If copyFlows_Node IsNot Nothing Then

			_CopyFlows.ReadXml(copyFlows_Node)

		End If

		Dim copiedFromMatrixID_Node As XmlNode = xmlNode.SelectSingleNode("CopiedFromMatrixID")
		If copiedFromMatrixID_Node IsNot Nothing Then

			_CopiedFromMatrixID.ReadXml(copiedFromMatrixID_Node)

		End If

		Dim limitPathsByLength_Node As XmlNode = xmlNode.SelectSingleNode("LimitPathsByLength")
		If limitPathsByLength_Node IsNot Nothing Then

			_LimitPathsByLength.ReadXml(limitPathsByLength_Node)

		End If

		Dim pathLengthLimitMultiplier_Node As XmlNode = xmlNode.SelectSingleNode("PathLengthLimitMultiplier")
		If pathLengthLimitMultiplier_Node IsNot Nothing Then

			_PathLengthLimitMultiplier.LoadFromXml(pathLengthLimitMultiplier_Node)

		End If

		Dim limitPathsByNumber_Node As XmlNode = xmlNode.SelectSingleNode("LimitPathsByNumber")
		If limitPathsByNumber_Node IsNot Nothing Then

			_LimitPathsByNumber.ReadXml(limitPathsByNumber_Node)

		End If

		Dim pathNumberLimit_Node As XmlNode = xmlNode.SelectSingleNode("PathNumberLimit")
		If pathNumberLimit_Node IsNot Nothing Then

			_PathNumberLimit.LoadFromXml(pathNumberLimit_Node)

		End If

		Dim limitPathsByFlow_Node As XmlNode = xmlNode.SelectSingleNode("LimitPathsByFlow")
		If limitPathsByFlow_Node IsNot Nothing Then

			_LimitPathsByFlow.ReadXml(limitPathsByFlow_Node)

		End If

		Dim lowPathFlowThreshold_Node As XmlNode = xmlNode.SelectSingleNode("LowPathFlowThreshold")
		If lowPathFlowThreshold_Node IsNot Nothing Then

			_LowPathFlowThreshold.LoadFromXml(lowPathFlowThreshold_Node)

		End If

		Dim locations_Node As XmlNode = xmlNode.SelectSingleNode("Locations")
		If locations_Node IsNot Nothing Then

			' Containers are given their own element and recurse through their WriteXml, which
			' fills them from that element.
			_Locations.WriteXml(locations_Node)

		End If

		Dim paths_Node As XmlNode = xmlNode.SelectSingleNode("Paths")
		If paths_Node IsNot Nothing Then

			_Paths.WriteXml(paths_Node)

		End If

		Dim flowMatrix_Node As XmlNode = xmlNode.SelectSingleNode("FlowMatrix")
		If flowMatrix_Node IsNot Nothing Then

			_FlowMatrix.WriteXml(flowMatrix_Node)

		End If

		Dim netcon_Node As XmlNode = xmlNode.SelectSingleNode("Netcon")
		If netcon_Node IsNot Nothing Then

			_Netcon.WriteXml(netcon_Node)

		End If

		Dim demandSetDataGroup_Node As XmlNode = xmlNode.SelectSingleNode("DemandSetDataGroup")
		If demandSetDataGroup_Node IsNot Nothing Then

			' Read like a scalar item, with ReadXml, unlike the other container-region members.
			_DemandSetDataGroup.ReadXml(demandSetDataGroup_Node)

		End If

		Dim observedFlows_Node As XmlNode = xmlNode.SelectSingleNode("ObservedFlows")
		If observedFlows_Node IsNot Nothing Then

			_ObservedFlows.WriteXml(observedFlows_Node)

		End If

	End Sub

	''' <summary>
	''' Writes this matrix as tagged text in the same member order that WriteXml reads it.
	''' </summary>
	Public Sub WriteText( _
			ByVal streamWriter As System.IO.StreamWriter) _
			Implements IModelObject.WriteText

		' If the permission check fails, nothing at all is written, neither the ODMatrix tags nor
		' any child content.
		If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then


			' Only the opening tag ends with a line break; scalar elements are written with Write,
			' so they run together on one line.
			streamWriter.WriteLine("<ODMatrix>")


		' Each scalar follows one pattern: an empty value becomes a self-closing tag, anything
		' else is wrapped in start and end tags. For example, a Name of A gives <Name>A</Name>,
		' and an empty Name gives <Name/>.
		Dim iD_Value As String = _ID.GetXmlText()
		If iD_Value = "" Then
			streamWriter.Write("<ID/>")
		Else
			streamWriter.Write("<ID>" + iD_Value + "</ID>")
		End If

		Dim name_Value As String = _Name.GetXmlText()
		If name_Value = "" Then
			streamWriter.Write("<Name/>")
		Else
			streamWriter.Write("<Name>" + name_Value + "</Name>")
		End If

		' Text comes from a different method per item type: WriteXml for booleans, GetXmlText for
		' strings and the ID, SaveToXml for the enumeration and integers, and ToXmlValue for the
		' double.
		Dim useForPointToPointTable_Value As String = _UseForPointToPointTable.WriteXml()
		If useForPointToPointTable_Value = "" Then
			streamWriter.Write("<UseForPointToPointTable/>")
		Else
			streamWriter.Write("<UseForPointToPointTable>" + useForPointToPointTable_Value + "</UseForPointToPointTable>")
		End If

		Dim autoCalculate_Value As String = _AutoCalculate.WriteXml()
		If autoCalculate_Value = "" Then
			streamWriter.Write("<AutoCalculate/>")
		Else
			streamWriter.Write("<AutoCalculate>" + autoCalculate_Value + "</AutoCalculate>")
		End If

		Dim allocationMode_Value As String = _AllocationMode.SaveToXml()
		If allocationMode_Value = "" Then
			streamWriter.Write("<AllocationMode/>")
		Else
			streamWriter.Write("<AllocationMode>" + allocationMode_Value + "</AllocationMode>")
		End If

		Dim allowPathsPastExitLocations_Value As String = _AllowPathsPastExitLocations.WriteXml()
		If allowPathsPastExitLocations_Value = "" Then
			streamWriter.Write("<AllowPathsPastExitLocations/>")
		Else
			streamWriter.Write("<AllowPathsPastExitLocations>" + allowPathsPastExitLocations_Value + "</AllowPathsPastExitLocations>")
		End If

		Dim allowLoopedPathsOnArms_Value As String = _AllowLoopedPathsOnArms.WriteXml()
		If allowLoopedPathsOnArms_Value = "" Then
			streamWriter.Write("<AllowLoopedPathsOnArms/>")
		Else
			streamWriter.Write("<AllowLoopedPathsOnArms>" + allowLoopedPathsOnArms_Value + "</AllowLoopedPathsOnArms>")
		End If

		Dim allowLoopedPathsOnTrafficNodes_Value As String = _AllowLoopedPathsOnTrafficNodes.WriteXml()
		If allowLoopedPathsOnTrafficNodes_Value = "" Then
			streamWriter.Write("<AllowLoopedPathsOnTrafficNodes/>")
		Else
			streamWriter.Write("<AllowLoopedPathsOnTrafficNodes>" + allowLoopedPathsOnTrafficNodes_Value + "</AllowLoopedPathsOnTrafficNodes>")
		End If

		Dim copyFlows_Value As String = _CopyFlows.WriteXml()
		If copyFlows_Value = "" Then
			streamWriter.Write("<CopyFlows/>")
		Else
			streamWriter.Write("<CopyFlows>" + copyFlows_Value + "</CopyFlows>")
		End If

		Dim copiedFromMatrixID_Value As String = _CopiedFromMatrixID.GetXmlText()
		If copiedFromMatrixID_Value = "" Then
			streamWriter.Write("<CopiedFromMatrixID/>")
		Else
			streamWriter.Write("<CopiedFromMatrixID>" + copiedFromMatrixID_Value + "</CopiedFromMatrixID>")
		End If

		Dim limitPathsByLength_Value As String = _LimitPathsByLength.WriteXml()
		If limitPathsByLength_Value = "" Then
			streamWriter.Write("<LimitPathsByLength/>")
		Else
			streamWriter.Write("<LimitPathsByLength>" + limitPathsByLength_Value + "</LimitPathsByLength>")
		End If

		Dim pathLengthLimitMultiplier_Value As String = _PathLengthLimitMultiplier.ToXmlValue()
		If pathLengthLimitMultiplier_Value = "" Then
			streamWriter.Write("<PathLengthLimitMultiplier/>")
		Else
			streamWriter.Write("<PathLengthLimitMultiplier>" + pathLengthLimitMultiplier_Value + "</PathLengthLimitMultiplier>")
		End If

		Dim limitPathsByNumber_Value As String = _LimitPathsByNumber.WriteXml()
		If limitPathsByNumber_Value = "" Then
			streamWriter.Write("<LimitPathsByNumber/>")
		Else
			streamWriter.Write("<LimitPathsByNumber>" + limitPathsByNumber_Value + "</LimitPathsByNumber>")
		End If

		Dim pathNumberLimit_Value As String = _PathNumberLimit.SaveToXml()
		If pathNumberLimit_Value = "" Then
			streamWriter.Write("<PathNumberLimit/>")
		Else
			streamWriter.Write("<PathNumberLimit>" + pathNumberLimit_Value + "</PathNumberLimit>")
		End If

		Dim limitPathsByFlow_Value As String = _LimitPathsByFlow.WriteXml()
		If limitPathsByFlow_Value = "" Then
			streamWriter.Write("<LimitPathsByFlow/>")
		Else
			streamWriter.Write("<LimitPathsByFlow>" + limitPathsByFlow_Value + "</LimitPathsByFlow>")
		End If

		Dim lowPathFlowThreshold_Value As String = _LowPathFlowThreshold.SaveToXml()
		If lowPathFlowThreshold_Value = "" Then
			streamWriter.Write("<LowPathFlowThreshold/>")
		Else
			streamWriter.Write("<LowPathFlowThreshold>" + lowPathFlowThreshold_Value + "</LowPathFlowThreshold>")
		End If

		' Containers write their own elements directly to the stream, in the same order in which
		' WriteXml reads them back.
		_Locations.WriteText(streamWriter)

		_Paths.WriteText(streamWriter)

		_FlowMatrix.WriteText(streamWriter)

		_Netcon.WriteText(streamWriter)

		' The demand set node is written inline like a scalar item, between Netcon and
		' ObservedFlows.
		Dim demandSetDataGroup_Value As String = _DemandSetDataGroup.GetXmlText()
		If demandSetDataGroup_Value = "" Then
			streamWriter.Write("<DemandSetDataGroup/>")
		Else
			streamWriter.Write("<DemandSetDataGroup>" + demandSetDataGroup_Value + "</DemandSetDataGroup>")
		End If

		_ObservedFlows.WriteText(streamWriter)

			' Written only inside the permission check, so the opening and closing tags always
			' appear together.
			streamWriter.WriteLine("</ODMatrix>")

		End If

	End Sub

	''' <summary>
	''' One handler for all 22 members, 16 scalar items and 6 containers, so a change anywhere below
	''' this matrix reaches its listeners with the original sender, which tells them which member
	''' changed.
	''' </summary>
	Private Sub GenericDataChangedEventHandler( _
			ByVal sender As IHierarchyNode, _
			ByVal e As IDataChangeArgs) _
			Handles _
		_ID.DataChangedEvent, _
		_Name.DataChangedEvent, _
		_UseForPointToPointTable.DataChangedEvent, _
		_AutoCalculate.DataChangedEvent, _
		_AllocationMode.DataChangedEvent, _
		_AllowPathsPastExitLocations.DataChangedEvent, _
		_AllowLoopedPathsOnArms.DataChangedEvent, _
		_AllowLoopedPathsOnTrafficNodes.DataChangedEvent, _
		_CopyFlows.DataChangedEvent, _
		_CopiedFromMatrixID.DataChangedEvent, _
		_LimitPathsByLength.DataChangedEvent, _
		_PathLengthLimitMultiplier.DataChangedEvent, _
		_LimitPathsByNumber.DataChangedEvent, _
		_PathNumberLimit.DataChangedEvent, _
		_LimitPathsByFlow.DataChangedEvent, _
		_LowPathFlowThreshold.DataChangedEvent, _
		_Locations.DataChangedEvent, _
		_Paths.DataChangedEvent, _
		_FlowMatrix.DataChangedEvent, _
		_Netcon.DataChangedEvent, _
		_DemandSetDataGroup.DataChangedEvent, _
		_ObservedFlows.DataChangedEvent



		RaiseEvent DataChangedEvent(sender, e)
	End Sub

	#End Region ' Common Functions

    ''' <summary>
    ''' Default property, so matrix("key") returns the location in Locations.Locations whose unique
    ''' ID equals key.
    ''' </summary>
    Default Public ReadOnly Property getLocationObj(ByVal key As String) As ODMatrixLocationsLocation
        Get
            Return Me.Locations.Locations.GetItemByUniqueID(key)
        End Get
    End Property

    ''' <summary>
    ''' Flattens the flows-and-results entries of every path and keeps those whose AttTimesegment
    ''' equals timeSegment, in path order. For example, two paths each holding entries for segments
    ''' 1 and 2 give two entries for timeSegment 2, the first path's first. The result is a new
    ''' array, so later changes to the paths do not alter it.
    ''' </summary>
    Public ReadOnly Property getPathResultsObj(ByVal timeSegment As Integer) As ICollection(Of ODMatrixPathsPathFlowsAndResults)
        Get
            Return (From Path In Me.Paths.Paths _
                    From results In Path.FlowsAndResultss _
                    Where results.AttTimesegment.Value = timeSegment _
                    Select results).ToArray
        End Get
    End Property

    ''' <summary>
    ''' Keeps the paths whose normal-flow PermittedFlowType value is True; the bus, tram and
    ''' pedestrian properties below apply the same test to their own flow type.
    ''' </summary>
    Public ReadOnly Property getNormalFlowPathsObj() As ICollection(Of ODMatrixPathsPath)
        Get
            Return (From path In Me.Paths.Paths Where( _
                     path.NormalFlows.PermittedFlowType.Value _
            )).ToArray
        End Get
    End Property
    ''' <summary>
    ''' A path is tested separately for each flow type, so it can appear in several of these arrays.
    ''' </summary>
    Public ReadOnly Property getBusFlowPathsObj() As ICollection(Of ODMatrixPathsPath)
        Get
            Return (From path In Me.Paths.Paths Where( _
                     path.BusFlows.PermittedFlowType.Value _
            )).ToArray
        End Get
    End Property
    Public ReadOnly Property getTramFlowPathsObj() As ICollection(Of ODMatrixPathsPath)
        Get
            Return (From path In Me.Paths.Paths Where( _
                     path.TramFlows.PermittedFlowType.Value _
            )).ToArray
        End Get
    End Property
    ''' <summary>
    ''' Like the others, returns a fresh array snapshot, which is empty when no path permits this
    ''' flow type.
    ''' </summary>
    Public ReadOnly Property getPedestrianFlowPathsObj() As ICollection(Of ODMatrixPathsPath)
        Get
            Return (From path In Me.Paths.Paths Where( _
                     path.PedestrianFlows.PermittedFlowType.Value _
            )).ToArray
        End Get
    End Property


End Class

End Namespace
