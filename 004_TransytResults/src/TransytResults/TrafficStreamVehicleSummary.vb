' Holds one traffic stream's vehicle results summary as twelve typed field objects: a
' level-of-service string, flows, saturation, delay, queue, storage, costs and performance index.
' The object is built either from its parent's schema (optionally initializing each field) or as a
' field-by-field shell of another summary. Merge pairs that shell constructor with AddChild to
' produce a copy under a new parent. WriteXml reads values in from an XML node, and WriteText
' writes them out as a VehicleSummary element. Change events from every field are re-raised
' through this object's own DataChangedEvent, so listeners on the summary hear about edits to any
' field.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types
Imports TRANSYTDataModel.TRANSYTData
Imports SchemaModel
Imports Utilities

Namespace TransytResults
	Public Class TrafficStreamVehicleSummary
		Implements IModelObject, IDisposable, IResultsVehicleSummary

		''' <summary>
		''' Raised only by OnChildDataChanged. It passes along the originating field node and its
		''' arguments, not this summary.
		''' </summary>
		Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

		''' <summary>
		''' Set by the constructors and cleared in Dispose. After disposal both Parent and
		''' HierarchyParent return Nothing.
		''' </summary>
		Private _parent As TrafficStreamResults

		Public ReadOnly Property Parent() As TrafficStreamResults
			Get
				Return Me._parent
			End Get
		End Property

		''' <summary>
		''' Exposes the same parent to hierarchy code typed as IModelObject, while the public Parent
		''' keeps the concrete TrafficStreamResults type.
		''' </summary>
		Private ReadOnly Property HierarchyParent() As IModelObject Implements IHierarchyNode.Parent
			Get
				Return Me._parent
			End Get
		End Property

		Private ReadOnly _schema As SchemaElement

		Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
			Get
				Return Me._schema
			End Get
		End Property

		''' <summary>
		''' Each field below is declared WithEvents so that OnChildDataChanged's Handles clause is
		''' wired to whatever object the field currently holds. Assigning Nothing in Dispose
		''' detaches that handler again.
		''' </summary>
		Private WithEvents _SignalledLoS As MetaString
		<CollectionItem(True, False)> _
		Public ReadOnly Property SignalledLoS() As MetaString Implements IResultsVehicleSummary.SignalledLoS
			Get
				Return Me._SignalledLoS
			End Get
		End Property

		Private WithEvents _DegreeOfSaturation As DoubleField
		<CollectionItem(True, False)> _
		Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements IResultsVehicleSummary.DegreeOfSaturation
			Get
				Return Me._DegreeOfSaturation
			End Get
		End Property

		Private WithEvents _PracticalReserveCapacity As DoubleField
		<CollectionItem(True, False)> _
		Public ReadOnly Property PracticalReserveCapacity() As DoubleField Implements IResultsVehicleSummary.PracticalReserveCapacity
			Get
				Return Me._PracticalReserveCapacity
			End Get
		End Property

		Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property CalculatedFlowEnteringLTS() As FlowPcuNode Implements IResultsVehicleSummary.CalculatedFlowEnteringLTS
			Get
				Return Me._CalculatedFlowEnteringLTS
			End Get
		End Property

		Private WithEvents _CalculatedSatFlow As FlowPcuNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property CalculatedSatFlow() As FlowPcuNode Implements IResultsVehicleSummary.CalculatedSatFlow
			Get
				Return Me._CalculatedSatFlow
			End Get
		End Property

		Private WithEvents _ActualGreen As DoubleField
		<CollectionItem(True, False)> _
		Public ReadOnly Property ActualGreen() As DoubleField Implements IResultsVehicleSummary.ActualGreen
			Get
				Return Me._ActualGreen
			End Get
		End Property

		Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
		<CollectionItem(True, False)> _
		Public ReadOnly Property MeanDelayPerPCU() As VehicleFlowItem Implements IResultsVehicleSummary.MeanDelayPerPCU
			Get
				Return Me._MeanDelayPerPCU
			End Get
		End Property

		Private WithEvents _MeanMaxQueue As ScalarNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements IResultsVehicleSummary.MeanMaxQueue
			Get
				Return Me._MeanMaxQueue
			End Get
		End Property

		Private WithEvents _UtilisedStorage As DoubleField
		<CollectionItem(True, False)> _
		Public ReadOnly Property UtilisedStorage() As DoubleField Implements IResultsVehicleSummary.UtilisedStorage
			Get
				Return Me._UtilisedStorage
			End Get
		End Property

		Private WithEvents _WeightedCostOfDelay As DoubleField
		<CollectionItem(True, False)> _
		Public ReadOnly Property WeightedCostOfDelay() As DoubleField Implements IResultsVehicleSummary.WeightedCostOfDelay
			Get
				Return Me._WeightedCostOfDelay
			End Get
		End Property

		Private WithEvents _WeightedCostOfStops As DoubleField
		<CollectionItem(True, False)> _
		Public ReadOnly Property WeightedCostOfStops() As DoubleField Implements IResultsVehicleSummary.WeightedCostOfStops
			Get
				Return Me._WeightedCostOfStops
			End Get
		End Property

		Private WithEvents _PerformanceIndex As DoubleField
		<CollectionItem(True, False)> _
		Public ReadOnly Property PerformanceIndex() As DoubleField Implements IResultsVehicleSummary.PerformanceIndex
			Get
				Return Me._PerformanceIndex
			End Get
		End Property

		Public Sub New(ByVal parentIn As TrafficStreamResults)
			Me.New(parentIn, True)
		End Sub

		''' <summary>
		''' The parent must not be Nothing, because its schema is read immediately to find the
		''' "VehicleSummary" child. The CType throws if that child is not a SchemaElement.
		''' </summary>
		Public Sub New(ByVal parentIn As TrafficStreamResults, ByVal SetDefaults As Boolean)
			Me._parent = parentIn
			Me._schema = CType(Me._parent.Schema.Children("VehicleSummary"), SchemaElement)

			' Each field is created with this summary as owner plus its element name. Because the
			' fields are WithEvents, these assignments also hook their change events to
			' OnChildDataChanged.
			Me._SignalledLoS = New MetaString(Me, "SignalledLoS")
			Me._DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
			Me._PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")
			Me._CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
			Me._CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")
			Me._ActualGreen = New DoubleField(Me, "ActualGreen")
			Me._MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU")
			Me._MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
			Me._UtilisedStorage = New DoubleField(Me, "UtilisedStorage")
			Me._WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")
			Me._WeightedCostOfStops = New DoubleField(Me, "WeightedCostOfStops")
			Me._PerformanceIndex = New DoubleField(Me, "PerformanceIndex")


			' Passing False leaves every field as freshly constructed, with no
			' InitializeFieldValue call. The single-argument constructor always passes True.
			If SetDefaults = True Then
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SignalledLoS)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DegreeOfSaturation)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PracticalReserveCapacity)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedFlowEnteringLTS)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedSatFlow)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ActualGreen)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanDelayPerPCU)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueue)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UtilisedStorage)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WeightedCostOfDelay)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WeightedCostOfStops)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PerformanceIndex)

			End If

		End Sub

		''' <summary>
		''' Builds an empty counterpart of another summary for a new parent. Each field is created
		''' from the matching source field's schema, not by name lookup, and nothing is initialized
		''' or copied. Merge fills in the values afterwards through AddChild.
		''' </summary>
		Public Sub New(ByVal parentIn As TrafficStreamResults, ByVal itemToClone As TrafficStreamVehicleSummary)
			Me._parent = parentIn
			' Takes the schema from the source object instead of looking it up through the new
			' parent, so the new parent's schema is never consulted here.
			Me._schema = itemToClone.Schema


			Me._SignalledLoS = New MetaString(Me, itemToClone._SignalledLoS.Schema)
			Me._DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
			Me._PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
			Me._CalculatedFlowEnteringLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
			Me._CalculatedSatFlow = New FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
			Me._ActualGreen = New DoubleField(Me, itemToClone._ActualGreen.Schema)
			Me._MeanDelayPerPCU = New VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
			Me._MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
			Me._UtilisedStorage = New DoubleField(Me, itemToClone._UtilisedStorage.Schema)
			Me._WeightedCostOfDelay = New DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
			Me._WeightedCostOfStops = New DoubleField(Me, itemToClone._WeightedCostOfStops.Schema)
			Me._PerformanceIndex = New DoubleField(Me, itemToClone._PerformanceIndex.Schema)


		End Sub

#Region "Dispose Logic"
		Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
			Get
				Return Me.m_IsDisposed
			End Get
		End Property

		Private m_IsDisposed As Boolean
		''' <summary>
		''' The m_IsDisposed guard keeps a second call from reaching the child Dispose calls. Those
		''' fields are Nothing after the first pass, so without the guard a repeat call would throw
		''' a NullReferenceException.
		''' </summary>
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			If Not Me.m_IsDisposed Then
				If disposing Then

					' Each field is disposed and then set to Nothing. Because the fields are
					' WithEvents, the assignment also unhooks OnChildDataChanged from the disposed
					' child.
					Me._SignalledLoS.Dispose()
					Me._SignalledLoS = Nothing
					Me._DegreeOfSaturation.Dispose()
					Me._DegreeOfSaturation = Nothing
					Me._PracticalReserveCapacity.Dispose()
					Me._PracticalReserveCapacity = Nothing
					Me._CalculatedFlowEnteringLTS.Dispose()
					Me._CalculatedFlowEnteringLTS = Nothing
					Me._CalculatedSatFlow.Dispose()
					Me._CalculatedSatFlow = Nothing
					Me._ActualGreen.Dispose()
					Me._ActualGreen = Nothing
					Me._MeanDelayPerPCU.Dispose()
					Me._MeanDelayPerPCU = Nothing
					Me._MeanMaxQueue.Dispose()
					Me._MeanMaxQueue = Nothing
					Me._UtilisedStorage.Dispose()
					Me._UtilisedStorage = Nothing
					Me._WeightedCostOfDelay.Dispose()
					Me._WeightedCostOfDelay = Nothing
					Me._WeightedCostOfStops.Dispose()
					Me._WeightedCostOfStops = Nothing
					Me._PerformanceIndex.Dispose()
					Me._PerformanceIndex = Nothing
					Me._parent = Nothing
				End If
			End If
			' Set whether or not disposing was True, so a call with False also marks the object
			' disposed without releasing its fields.
			Me.m_IsDisposed = True
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			Me.Dispose(True)
			' Follows the usual dispose pattern, telling the runtime that no finalizer needs to
			' run for this instance.
			GC.SuppressFinalize(Me)
		End Sub

#End Region

		''' <summary>
		''' Produces a copy attached to a different parent in two ordered steps. First the clone
		''' constructor builds fields with matching schemas; then AddChild copies this object's
		''' values into them. The CType throws if the new parent is not a TrafficStreamResults.
		''' </summary>
		Public Function Merge(ByVal newParentObject As IModelObject) As IModelObject Implements IModelObject.Merge
			Dim NewParent As TrafficStreamResults = CType(newParentObject, TrafficStreamResults)
			Dim Clone As TrafficStreamVehicleSummary = New TrafficStreamVehicleSummary(NewParent, Me)
			' The clone constructor does not copy values, so skipping this call would leave the
			' returned summary with blank fields.
			Clone.AddChild(Me)
			Return Clone
		End Function

		''' <summary>
		''' Despite its name, this overwrites every field with the values of the source rather than
		''' adding a child. The source must be a TrafficStreamVehicleSummary, or the cast throws.
		''' </summary>
		Public Sub AddChild(ByVal sourceNode As IHierarchyNode) Implements IHierarchyNode.AddChild
			' Each field copies from its counterpart of the same name and type, so the two
			' summaries must have been built with the same set of fields.
			Dim itemToClone As TrafficStreamVehicleSummary = CType(sourceNode, TrafficStreamVehicleSummary)
			Me._SignalledLoS.CopyFrom(itemToClone._SignalledLoS)
			Me._DegreeOfSaturation.CopyFrom(itemToClone._DegreeOfSaturation)
			Me._PracticalReserveCapacity.CopyFrom(itemToClone._PracticalReserveCapacity)
			Me._CalculatedFlowEnteringLTS.CopyFrom(itemToClone._CalculatedFlowEnteringLTS)
			Me._CalculatedSatFlow.CopyFrom(itemToClone._CalculatedSatFlow)
			Me._ActualGreen.CopyFrom(itemToClone._ActualGreen)
			Me._MeanDelayPerPCU.CopyFrom(itemToClone._MeanDelayPerPCU)
			Me._MeanMaxQueue.CopyFrom(itemToClone._MeanMaxQueue)
			Me._UtilisedStorage.CopyFrom(itemToClone._UtilisedStorage)
			Me._WeightedCostOfDelay.CopyFrom(itemToClone._WeightedCostOfDelay)
			Me._WeightedCostOfStops.CopyFrom(itemToClone._WeightedCostOfStops)
			Me._PerformanceIndex.CopyFrom(itemToClone._PerformanceIndex)

		End Sub

		''' <summary>
		''' Reads values in from the given XML node rather than writing to it. Each element is
		''' looked up by its child name. A missing element leaves that field's current value
		''' untouched, so a partial node updates only the fields it contains.
		''' </summary>
		Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
			Dim NodeSignalledLoS As System.Xml.XmlNode = sourceNode.SelectSingleNode("SignalledLoS")
			If Not NodeSignalledLoS Is Nothing Then
				' SignalledLoS is a MetaString and is filled through ReadXml, whereas every other
				' field uses LoadFromXml.
				Me._SignalledLoS.ReadXml(NodeSignalledLoS)
			End If
			Dim NodeDegreeOfSaturation As System.Xml.XmlNode = sourceNode.SelectSingleNode("DegreeOfSaturation")
			If Not NodeDegreeOfSaturation Is Nothing Then
				Me._DegreeOfSaturation.LoadFromXml(NodeDegreeOfSaturation)
			End If
			Dim NodePracticalReserveCapacity As System.Xml.XmlNode = sourceNode.SelectSingleNode("PracticalReserveCapacity")
			If Not NodePracticalReserveCapacity Is Nothing Then
				Me._PracticalReserveCapacity.LoadFromXml(NodePracticalReserveCapacity)
			End If
			Dim NodeCalculatedFlowEnteringLTS As System.Xml.XmlNode = sourceNode.SelectSingleNode("CalculatedFlowEnteringLTS")
			If Not NodeCalculatedFlowEnteringLTS Is Nothing Then
				Me._CalculatedFlowEnteringLTS.LoadFromXml(NodeCalculatedFlowEnteringLTS)
			End If
			Dim NodeCalculatedSatFlow As System.Xml.XmlNode = sourceNode.SelectSingleNode("CalculatedSatFlow")
			If Not NodeCalculatedSatFlow Is Nothing Then
				Me._CalculatedSatFlow.LoadFromXml(NodeCalculatedSatFlow)
			End If
			Dim NodeActualGreen As System.Xml.XmlNode = sourceNode.SelectSingleNode("ActualGreen")
			If Not NodeActualGreen Is Nothing Then
				Me._ActualGreen.LoadFromXml(NodeActualGreen)
			End If
			Dim NodeMeanDelayPerPCU As System.Xml.XmlNode = sourceNode.SelectSingleNode("MeanDelayPerPCU")
			If Not NodeMeanDelayPerPCU Is Nothing Then
				Me._MeanDelayPerPCU.LoadFromXml(NodeMeanDelayPerPCU)
			End If
			Dim NodeMeanMaxQueue As System.Xml.XmlNode = sourceNode.SelectSingleNode("MeanMaxQueue")
			If Not NodeMeanMaxQueue Is Nothing Then
				Me._MeanMaxQueue.LoadFromXml(NodeMeanMaxQueue)
			End If
			Dim NodeUtilisedStorage As System.Xml.XmlNode = sourceNode.SelectSingleNode("UtilisedStorage")
			If Not NodeUtilisedStorage Is Nothing Then
				Me._UtilisedStorage.LoadFromXml(NodeUtilisedStorage)
			End If
			Dim NodeWeightedCostOfDelay As System.Xml.XmlNode = sourceNode.SelectSingleNode("WeightedCostOfDelay")
			If Not NodeWeightedCostOfDelay Is Nothing Then
				Me._WeightedCostOfDelay.LoadFromXml(NodeWeightedCostOfDelay)
			End If
			Dim NodeWeightedCostOfStops As System.Xml.XmlNode = sourceNode.SelectSingleNode("WeightedCostOfStops")
			If Not NodeWeightedCostOfStops Is Nothing Then
				Me._WeightedCostOfStops.LoadFromXml(NodeWeightedCostOfStops)
			End If
			Dim NodePerformanceIndex As System.Xml.XmlNode = sourceNode.SelectSingleNode("PerformanceIndex")
			If Not NodePerformanceIndex Is Nothing Then
				Me._PerformanceIndex.LoadFromXml(NodePerformanceIndex)
			End If
		End Sub

		''' <summary>
		''' Writes nothing at all when the schema permission check fails. Otherwise the opening and
		''' closing VehicleSummary tags each end with a line break, and the twelve field elements
		''' are written between them on a single line with no separators.
		''' </summary>
		Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText
			' Asks PermittedTrafficChecker whether this object and its schema are allowed in the
			' output. Only a True result lets the element be written.
			If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._schema) = True Then
				Dim TagCopy As String
				writer.WriteLine("<VehicleSummary>")

				' SignalledLoS gives its text through GetXmlText, while the other fields use
				' ToXmlValue. Either way the value is inserted into the element exactly as
				' returned.
				TagCopy = Me._SignalledLoS.GetXmlText()
				' An empty value is written as a self-closing tag. For example, a
				' DegreeOfSaturation whose ToXmlValue returns "" produces "<DegreeOfSaturation/>",
				' while a returned text T produces "<DegreeOfSaturation>T</DegreeOfSaturation>".
				If TagCopy = "" Then
					writer.Write("<SignalledLoS/>")
				Else
					writer.Write("<SignalledLoS>" + TagCopy + "</SignalledLoS>")
				End If
				TagCopy = Me._DegreeOfSaturation.ToXmlValue()
				If TagCopy = "" Then
					writer.Write("<DegreeOfSaturation/>")
				Else
					writer.Write("<DegreeOfSaturation>" + TagCopy + "</DegreeOfSaturation>")
				End If
				TagCopy = Me._PracticalReserveCapacity.ToXmlValue()
				If TagCopy = "" Then
					writer.Write("<PracticalReserveCapacity/>")
				Else
					writer.Write("<PracticalReserveCapacity>" + TagCopy + "</PracticalReserveCapacity>")
				End If
				TagCopy = Me._CalculatedFlowEnteringLTS.ToXmlValue()
				If TagCopy = "" Then
					writer.Write("<CalculatedFlowEnteringLTS/>")
				Else
					writer.Write("<CalculatedFlowEnteringLTS>" + TagCopy + "</CalculatedFlowEnteringLTS>")
				End If
				TagCopy = Me._CalculatedSatFlow.ToXmlValue()
				If TagCopy = "" Then
					writer.Write("<CalculatedSatFlow/>")
				Else
					writer.Write("<CalculatedSatFlow>" + TagCopy + "</CalculatedSatFlow>")
				End If
				TagCopy = Me._ActualGreen.ToXmlValue()
				If TagCopy = "" Then
					writer.Write("<ActualGreen/>")
				Else
					writer.Write("<ActualGreen>" + TagCopy + "</ActualGreen>")
				End If
				TagCopy = Me._MeanDelayPerPCU.ToXmlValue()
				If TagCopy = "" Then
					writer.Write("<MeanDelayPerPCU/>")
				Else
					writer.Write("<MeanDelayPerPCU>" + TagCopy + "</MeanDelayPerPCU>")
				End If
				TagCopy = Me._MeanMaxQueue.ToXmlValue()
				If TagCopy = "" Then
					writer.Write("<MeanMaxQueue/>")
				Else
					writer.Write("<MeanMaxQueue>" + TagCopy + "</MeanMaxQueue>")
				End If
				TagCopy = Me._UtilisedStorage.ToXmlValue()
				If TagCopy = "" Then
					writer.Write("<UtilisedStorage/>")
				Else
					writer.Write("<UtilisedStorage>" + TagCopy + "</UtilisedStorage>")
				End If
				TagCopy = Me._WeightedCostOfDelay.ToXmlValue()
				If TagCopy = "" Then
					writer.Write("<WeightedCostOfDelay/>")
				Else
					writer.Write("<WeightedCostOfDelay>" + TagCopy + "</WeightedCostOfDelay>")
				End If
				TagCopy = Me._WeightedCostOfStops.ToXmlValue()
				If TagCopy = "" Then
					writer.Write("<WeightedCostOfStops/>")
				Else
					writer.Write("<WeightedCostOfStops>" + TagCopy + "</WeightedCostOfStops>")
				End If
				TagCopy = Me._PerformanceIndex.ToXmlValue()
				If TagCopy = "" Then
					writer.Write("<PerformanceIndex/>")
				Else
					writer.Write("<PerformanceIndex>" + TagCopy + "</PerformanceIndex>")
				End If

				writer.WriteLine("</VehicleSummary>")
			End If
		End Sub

		''' <summary>
		''' Forwards any field's change event unchanged, keeping the original node in the arguments.
		''' A listener on this summary can therefore tell which field changed. The Handles clause
		''' only works while the fields hold objects, so it stops after Dispose clears them.
		''' </summary>
		Private Sub OnChildDataChanged(ByVal node As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _SignalledLoS.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent, _PerformanceIndex.DataChangedEvent
			RaiseEvent DataChangedEvent(node, args)
		End Sub

	End Class
End Namespace
