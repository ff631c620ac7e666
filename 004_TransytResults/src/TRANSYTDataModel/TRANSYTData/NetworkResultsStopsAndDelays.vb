' Holds the network-wide stops and delay results as fourteen child fields, each created against
' the parent results' schema and owned by this object until Dispose. Values come in three ways.
' The constructors create the fields. Merge builds a copy that shares the source's schema elements
' and then pulls every value across with AddChild. WriteXml reads matching child elements from an
' XML node. WriteText emits the same element names to a stream when the permission check passes,
' so reading and writing use one set of names, and change notifications from any child are
' re-raised from this object.
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Xml
Imports System.IO


Namespace TRANSYTDataModel.TRANSYTData

	''' <summary>
	''' Every public child property returns its backing field directly, so callers receive the live
	''' field object rather than a copy, and after Dispose each of them returns Nothing.
	''' </summary>
	Public Class NetworkResultsStopsAndDelays
		Implements System.IDisposable
		Implements Core.IModelObject
		Implements IResultsStopsAndDelays
#Region "Events"
		''' <summary>
		''' Raised only by Child_DataChanged, which passes through the sender and arguments of the
		''' child field that changed, so handlers can tell which result moved.
		''' </summary>
		Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
#End Region 'Events
#Region "Private Pointers to Parent"
		''' <summary>
		''' Set by the constructors and cleared by Dispose; both Parent properties read it, so they
		''' return Nothing once this object is disposed.
		''' </summary>
		Private _ParentNetworkResults As NetworkResults
#End Region 'Create Pointers to Parents
#Region "Properties: Serialization"
		''' <summary>
		''' ReadOnly, so it can be assigned only in the constructors. The normal constructors look
		''' it up under the parent schema, while the cloning constructor reuses the source object's
		''' element. WriteText passes it to the permission check.
		''' </summary>
		Private ReadOnly _Schema As SchemaModel.SchemaElement
#End Region 'Properties
#Region "Properties: Children"
		Private WithEvents _MeanCruiseTimePerPCU As DataTypes.DoubleField	'Mean Cruise Time per PCU (sec/PCU)
		<Core.CollectionItem(True, False)> Public ReadOnly Property [MeanCruiseTimePerPCU]() As DataTypes.DoubleField Implements IResultsStopsAndDelays.MeanCruiseTimePerPCU
			Get
				Return Me._MeanCruiseTimePerPCU
			End Get
		End Property
		''' <summary>
		''' The only MetaString child. It is read with ReadXml and written with GetXmlText, whereas
		''' every other child uses LoadFromXml and ToXmlValue.
		''' </summary>
		Private WithEvents _SignalledLoS As Framework.DataModel.Types.MetaString	'Signalled Level of Service
		<Core.CollectionItem(True, False)> Public ReadOnly Property [SignalledLoS]() As Framework.DataModel.Types.MetaString Implements IResultsStopsAndDelays.SignalledLoS
			Get
				Return Me._SignalledLoS
			End Get
		End Property
		''' <summary>
		''' Typed as VehicleFlowItem rather than DoubleField, unlike the other per-PCU means, yet it
		''' is still loaded, copied and written through the same LoadFromXml, CopyFrom and
		''' ToXmlValue calls as the numeric fields.
		''' </summary>
		Private WithEvents _MeanDelayPerPCU As DataTypes.VehicleFlowItem	'Mean Delay per PCU (sec/PCU)
		<Core.CollectionItem(True, False)> Public ReadOnly Property [MeanDelayPerPCU]() As DataTypes.VehicleFlowItem Implements IResultsStopsAndDelays.MeanDelayPerPCU
			Get
				Return Me._MeanDelayPerPCU
			End Get
		End Property
		''' <summary>
		''' NestedMeasureNode children like this one are copied, loaded and written through the same
		''' CopyFrom, LoadFromXml and ToXmlValue calls as the plain fields.
		''' </summary>
		Private WithEvents _UniformDelay As DataTypes.NestedMeasureNode	'Uniform Delay (Pcu-Hours)
		<Core.CollectionItem(True, False)> Public ReadOnly Property [UniformDelay]() As DataTypes.NestedMeasureNode Implements IResultsStopsAndDelays.UniformDelay
			Get
				Return Me._UniformDelay
			End Get
		End Property
		Private WithEvents _RandomPlusOversatDelay As DataTypes.NestedMeasureNode	'Random+Oversat Delay (Pcu-Hrs)
		<Core.CollectionItem(True, False)> Public ReadOnly Property [RandomPlusOversatDelay]() As DataTypes.NestedMeasureNode Implements IResultsStopsAndDelays.RandomPlusOversatDelay
			Get
				Return Me._RandomPlusOversatDelay
			End Get
		End Property
		Private WithEvents _TotalDelay As DataTypes.NestedMeasureNode	'Total Delay (Pcu-Hrs)
		<Core.CollectionItem(True, False)> Public ReadOnly Property [TotalDelay]() As DataTypes.NestedMeasureNode Implements IResultsStopsAndDelays.TotalDelay
			Get
				Return Me._TotalDelay
			End Get
		End Property
		Private WithEvents _UnweightedCostOfDelay As DataTypes.DoubleField	'Unweighted Cost of Delay (pounds)
		<Core.CollectionItem(True, False)> Public ReadOnly Property [UnweightedCostOfDelay]() As DataTypes.DoubleField Implements IResultsStopsAndDelays.UnweightedCostOfDelay
			Get
				Return Me._UnweightedCostOfDelay
			End Get
		End Property
		Private WithEvents _WeightedCostOfDelay As DataTypes.DoubleField	'Weighted Cost of Delay (pounds)
		<Core.CollectionItem(True, False)> Public ReadOnly Property [WeightedCostOfDelay]() As DataTypes.DoubleField Implements IResultsStopsAndDelays.WeightedCostOfDelay
			Get
				Return Me._WeightedCostOfDelay
			End Get
		End Property
		Private WithEvents _MeanStopsPerPCU As DataTypes.DoubleField	'Mean Stops (per PCU)
		<Core.CollectionItem(True, False)> Public ReadOnly Property [MeanStopsPerPCU]() As DataTypes.DoubleField Implements IResultsStopsAndDelays.MeanStopsPerPCU
			Get
				Return Me._MeanStopsPerPCU
			End Get
		End Property
		Private WithEvents _UniformStops As DataTypes.DoubleField	'Uniform Stops (per signal cycle)
		<Core.CollectionItem(True, False)> Public ReadOnly Property [UniformStops]() As DataTypes.DoubleField Implements IResultsStopsAndDelays.UniformStops
			Get
				Return Me._UniformStops
			End Get
		End Property
		Private WithEvents _RandomStops As DataTypes.DoubleField	'Random Stops (per signal cycle)
		<Core.CollectionItem(True, False)> Public ReadOnly Property [RandomStops]() As DataTypes.DoubleField Implements IResultsStopsAndDelays.RandomStops
			Get
				Return Me._RandomStops
			End Get
		End Property
		Private WithEvents _TotalStops As DataTypes.DoubleField	'Total Stops (per signal cycle)
		<Core.CollectionItem(True, False)> Public ReadOnly Property [TotalStops]() As DataTypes.DoubleField Implements IResultsStopsAndDelays.TotalStops
			Get
				Return Me._TotalStops
			End Get
		End Property
		Private WithEvents _UnweightedCostOfStops As DataTypes.DoubleField	'Unweighted Cost of Stops (pounds)
		<Core.CollectionItem(True, False)> Public ReadOnly Property [UnweightedCostOfStops]() As DataTypes.DoubleField Implements IResultsStopsAndDelays.UnweightedCostOfStops
			Get
				Return Me._UnweightedCostOfStops
			End Get
		End Property
		Private WithEvents _WeightedCostOfStops As DataTypes.DoubleField	'Weighted Costs of Stops (pounds)
		<Core.CollectionItem(True, False)> Public ReadOnly Property [WeightedCostOfStops]() As DataTypes.DoubleField Implements IResultsStopsAndDelays.WeightedCostOfStops
			Get
				Return Me._WeightedCostOfStops
			End Get
		End Property
#End Region 'Properties
#Region "Constructors and Destructors"
		Public Sub New(ByVal parentIn As NetworkResults)
			' Chains to the two-argument constructor with SetDefaults True, so a results object
			' built this way starts with every defaulted field initialised.
			Me.New(parentIn, True)
		End Sub

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="parentIn"></param>
		''' <param name="SetDefaults">If True applies the default values to the items</param>
		''' <remarks></remarks>
		Public Sub New(ByVal parentIn As NetworkResults, ByVal SetDefaults As Boolean)
			' The parent is stored first because the next line reads its schema; a Nothing parent
			' fails there with a NullReferenceException.
			_ParentNetworkResults = parentIn
			' Looks up this block's schema by the fixed key StopsAndDelays, which is also the
			' outer element name WriteText emits. Each child below is created with a name string
			' that matches the element name used by WriteXml and WriteText, so renaming one means
			' renaming it in all three places.
			Me._Schema = _ParentNetworkResults.Schema.Children("StopsAndDelays")
			Me._MeanCruiseTimePerPCU = New DataTypes.DoubleField(Me, "MeanCruiseTimePerPCU")
			Me._SignalledLoS = New Framework.DataModel.Types.MetaString(Me, "SignalledLoS")
			Me._MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, "MeanDelayPerPCU")
			Me._UniformDelay = New DataTypes.NestedMeasureNode(Me, "UniformDelay")
			Me._RandomPlusOversatDelay = New DataTypes.NestedMeasureNode(Me, "RandomPlusOversatDelay")
			Me._TotalDelay = New DataTypes.NestedMeasureNode(Me, "TotalDelay")
			Me._UnweightedCostOfDelay = New DataTypes.DoubleField(Me, "UnweightedCostOfDelay")
			Me._WeightedCostOfDelay = New DataTypes.DoubleField(Me, "WeightedCostOfDelay")
			Me._MeanStopsPerPCU = New DataTypes.DoubleField(Me, "MeanStopsPerPCU")
			Me._UniformStops = New DataTypes.DoubleField(Me, "UniformStops")
			Me._RandomStops = New DataTypes.DoubleField(Me, "RandomStops")
			Me._TotalStops = New DataTypes.DoubleField(Me, "TotalStops")
			Me._UnweightedCostOfStops = New DataTypes.DoubleField(Me, "UnweightedCostOfStops")
			Me._WeightedCostOfStops = New DataTypes.DoubleField(Me, "WeightedCostOfStops")

			' UniformDelay, RandomPlusOversatDelay and TotalDelay are not passed to InitializeFieldValue
			' here. They keep whatever their constructors set.
			If SetDefaults = True Then
				' InitializeFieldValue runs only after all fields exist, so each call sees a fully
				' built owner. When SetDefaults is False the fields keep whatever their own
				' constructors gave them, leaving a later load or copy to fill them.
				Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanCruiseTimePerPCU)
				Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SignalledLoS)
				Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanDelayPerPCU)
				Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UnweightedCostOfDelay)
				Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WeightedCostOfDelay)
				Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanStopsPerPCU)
				Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UniformStops)
				Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RandomStops)
				Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalStops)
				Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UnweightedCostOfStops)
				Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WeightedCostOfStops)
			End If
		End Sub


		''' <summary>
		''' Builds an empty shell shaped like itemToClone. Each child is created from the source
		''' child's schema element rather than a name, and no values are copied and no defaults
		''' applied. Merge relies on this and then calls AddChild to bring the values across; used
		''' alone, this constructor gives fields holding only their constructor state.
		''' </summary>
		Public Sub New(ByVal parentIn As NetworkResults, ByVal itemToClone As NetworkResultsStopsAndDelays)
			Me._ParentNetworkResults = parentIn
			' Shares the source's schema element instead of looking one up under parentIn, so the
			' copy keeps the source's schema even when the new parent's schema differs.
			Me._Schema = itemToClone.Schema
			Me._MeanCruiseTimePerPCU = New DataTypes.DoubleField(Me, itemToClone._MeanCruiseTimePerPCU.Schema)
			Me._SignalledLoS = New Framework.DataModel.Types.MetaString(Me, itemToClone._SignalledLoS.Schema)
			Me._MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
			Me._UniformDelay = New DataTypes.NestedMeasureNode(Me, itemToClone._UniformDelay.Schema)
			Me._RandomPlusOversatDelay = New DataTypes.NestedMeasureNode(Me, itemToClone._RandomPlusOversatDelay.Schema)
			Me._TotalDelay = New DataTypes.NestedMeasureNode(Me, itemToClone._TotalDelay.Schema)
			Me._UnweightedCostOfDelay = New DataTypes.DoubleField(Me, itemToClone._UnweightedCostOfDelay.Schema)
			Me._WeightedCostOfDelay = New DataTypes.DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
			Me._MeanStopsPerPCU = New DataTypes.DoubleField(Me, itemToClone._MeanStopsPerPCU.Schema)
			Me._UniformStops = New DataTypes.DoubleField(Me, itemToClone._UniformStops.Schema)
			Me._RandomStops = New DataTypes.DoubleField(Me, itemToClone._RandomStops.Schema)
			Me._TotalStops = New DataTypes.DoubleField(Me, itemToClone._TotalStops.Schema)
			Me._UnweightedCostOfStops = New DataTypes.DoubleField(Me, itemToClone._UnweightedCostOfStops.Schema)
			Me._WeightedCostOfStops = New DataTypes.DoubleField(Me, itemToClone._WeightedCostOfStops.Schema)
		End Sub
#End Region 'Constructors and Destructors
#Region "Dispose"
		Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
			Get
				Return _IsDisposed
			End Get
		End Property
		''' <summary>
		''' Set by Dispose(Boolean) on every call, including a call with isDisposing False, which
		''' releases nothing. A later Dispose(True) then skips the release because the flag is
		''' already set.
		''' </summary>
		Private _IsDisposed As Boolean = False

		''' <summary>
		''' Disposes each child and then clears its field. Because the fields are declared
		''' WithEvents, setting them to Nothing also detaches Child_DataChanged from them. Once the
		''' flag is set, further calls have no effect.
		''' </summary>
		Protected Overridable Sub Dispose(ByVal isDisposing As Boolean)
			If Not Me._IsDisposed Then
				If isDisposing Then
					'Dispose items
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
					' The parent link is cleared last, so both Parent properties return Nothing
					' after disposal.
					Me._ParentNetworkResults = Nothing
				End If
			End If
			Me._IsDisposed = True
		End Sub

		''' <summary>
		''' Public entry point. It releases the children and then tells the runtime not to run a
		''' finalizer for this object.
		''' </summary>
		Public Sub Dispose() Implements System.IDisposable.Dispose
			Me.Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
#End Region 'Dispose
		''' <summary>
		''' Produces a new object under parentObject_in that holds this object's values. The cloning
		''' constructor gives it matching schema elements, then newItem.AddChild(Me) copies every
		''' field from this object into it. The argument must be a NetworkResults or DirectCast
		''' throws InvalidCastException. This object's own values are not changed.
		''' </summary>
		Public Function Merge(ByVal parentObject_in As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
			'Creates a new instance of this object
			Dim parentConverted As NetworkResults = DirectCast(parentObject_in, NetworkResults)
			Dim newItem As New NetworkResultsStopsAndDelays(parentConverted, Me)
			newItem.AddChild(Me)
			Return newItem
		End Function
		''' <summary>
		''' Despite the parameter name, values flow from the passed object into Me, field by field,
		''' through each child type's CopyFrom. The argument must be a NetworkResultsStopsAndDelays
		''' whose children are all present. A disposed source has Nothing fields, so the first
		''' CopyFrom would fail on it.
		''' </summary>
		Public Sub AddChild(ByVal objectToCloneInto As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
			Dim typedItemToCloneInto As NetworkResultsStopsAndDelays = DirectCast(objectToCloneInto, NetworkResultsStopsAndDelays)
			Me._MeanCruiseTimePerPCU.CopyFrom(typedItemToCloneInto._MeanCruiseTimePerPCU)
			Me._SignalledLoS.CopyFrom(typedItemToCloneInto._SignalledLoS)
			Me._MeanDelayPerPCU.CopyFrom(typedItemToCloneInto._MeanDelayPerPCU)
			Me._UniformDelay.CopyFrom(typedItemToCloneInto._UniformDelay)
			Me._RandomPlusOversatDelay.CopyFrom(typedItemToCloneInto._RandomPlusOversatDelay)
			Me._TotalDelay.CopyFrom(typedItemToCloneInto._TotalDelay)
			Me._UnweightedCostOfDelay.CopyFrom(typedItemToCloneInto._UnweightedCostOfDelay)
			Me._WeightedCostOfDelay.CopyFrom(typedItemToCloneInto._WeightedCostOfDelay)
			Me._MeanStopsPerPCU.CopyFrom(typedItemToCloneInto._MeanStopsPerPCU)
			Me._UniformStops.CopyFrom(typedItemToCloneInto._UniformStops)
			Me._RandomStops.CopyFrom(typedItemToCloneInto._RandomStops)
			Me._TotalStops.CopyFrom(typedItemToCloneInto._TotalStops)
			Me._UnweightedCostOfStops.CopyFrom(typedItemToCloneInto._UnweightedCostOfStops)
			Me._WeightedCostOfStops.CopyFrom(typedItemToCloneInto._WeightedCostOfStops)
		End Sub
#Region "Interface: Core.IHierarchyNode"
		''' <summary>
		''' Typed access to the parent results; returns Nothing after Dispose.
		''' </summary>
		Public ReadOnly Property Parent() As NetworkResults
			Get
				Return Me._ParentNetworkResults
			End Get
		End Property
		''' <summary>
		''' Private, so this member is reachable only through IHierarchyNode, where it returns the
		''' same parent typed as IModelObject.
		''' </summary>
		Private ReadOnly Property Interface_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
			Get
				Return Me._ParentNetworkResults
			End Get
		End Property
		''' <summary>
		''' Returns the element fixed at construction; WriteText checks permission against this same
		''' element.
		''' </summary>
		Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
			Get
				Return Me._Schema
			End Get
		End Property
#End Region 'Interface: Core.IHierarchyNode
#Region "Interface & Children: Core.IModelObject"
#Region "Deserialize"
		''' <summary>
		''' Despite its name, this reads values in: each known child element found directly under
		''' parentNode is handed to the matching field's loader. A missing element leaves that field
		''' as it was, so a partial node updates only what it contains. For example, a node holding
		''' only TotalStops changes TotalStops and keeps the other thirteen values. Element order
		''' does not matter, and SelectSingleNode returns only the first match for each name.
		''' </summary>
		Public Sub WriteXml(ByVal parentNode As XmlNode) Implements Core.IModelObject.WriteXml
			Dim childNode As XmlNode
			childNode = parentNode.SelectSingleNode("MeanCruiseTimePerPCU")
			If Not childNode Is Nothing Then Me._MeanCruiseTimePerPCU.LoadFromXml(childNode)
			childNode = parentNode.SelectSingleNode("SignalledLoS")
			If Not childNode Is Nothing Then Me._SignalledLoS.ReadXml(childNode)
			childNode = parentNode.SelectSingleNode("MeanDelayPerPCU")
			If Not childNode Is Nothing Then Me._MeanDelayPerPCU.LoadFromXml(childNode)
			childNode = parentNode.SelectSingleNode("UniformDelay")
			If Not childNode Is Nothing Then Me._UniformDelay.LoadFromXml(childNode)
			childNode = parentNode.SelectSingleNode("RandomPlusOversatDelay")
			If Not childNode Is Nothing Then Me._RandomPlusOversatDelay.LoadFromXml(childNode)
			childNode = parentNode.SelectSingleNode("TotalDelay")
			If Not childNode Is Nothing Then Me._TotalDelay.LoadFromXml(childNode)
			childNode = parentNode.SelectSingleNode("UnweightedCostOfDelay")
			If Not childNode Is Nothing Then Me._UnweightedCostOfDelay.LoadFromXml(childNode)
			childNode = parentNode.SelectSingleNode("WeightedCostOfDelay")
			If Not childNode Is Nothing Then Me._WeightedCostOfDelay.LoadFromXml(childNode)
			childNode = parentNode.SelectSingleNode("MeanStopsPerPCU")
			If Not childNode Is Nothing Then Me._MeanStopsPerPCU.LoadFromXml(childNode)
			childNode = parentNode.SelectSingleNode("UniformStops")
			If Not childNode Is Nothing Then Me._UniformStops.LoadFromXml(childNode)
			childNode = parentNode.SelectSingleNode("RandomStops")
			If Not childNode Is Nothing Then Me._RandomStops.LoadFromXml(childNode)
			childNode = parentNode.SelectSingleNode("TotalStops")
			If Not childNode Is Nothing Then Me._TotalStops.LoadFromXml(childNode)
			childNode = parentNode.SelectSingleNode("UnweightedCostOfStops")
			If Not childNode Is Nothing Then Me._UnweightedCostOfStops.LoadFromXml(childNode)
			childNode = parentNode.SelectSingleNode("WeightedCostOfStops")
			If Not childNode Is Nothing Then Me._WeightedCostOfStops.LoadFromXml(childNode)
		End Sub
#End Region 'Deserialize
#Region "Serialize"
		''' <summary>
		''' Writes this block as an XML fragment only when the permission check accepts this object
		''' and its schema; otherwise nothing at all is written, not even an empty StopsAndDelays
		''' element. The opening and closing tags end with a line break, but the fourteen children
		''' are written with Write, so they share one line. For example, a mean cruise time whose
		''' text is 12.5 and an empty SignalledLoS start that line with
		''' &lt;MeanCruiseTimePerPCU&gt;12.5&lt;/MeanCruiseTimePerPCU&gt;&lt;SignalledLoS/&gt;.
		''' </summary>
		Public Sub WriteText(ByVal xmlTW As StreamWriter) Implements Core.IModelObject.WriteText
			If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) = True Then
				xmlTW.WriteLine("<StopsAndDelays>")
				Dim valueToWrite As String
				valueToWrite = Me._MeanCruiseTimePerPCU.ToXmlValue()
				' An empty value text becomes a self-closing element rather than an open and close
				' pair, and WriteXml still finds that element and passes it to the field's loader.
				' Every child below follows the same pattern, in the order the fields are
				' declared.
				If valueToWrite = "" Then
					xmlTW.Write("<MeanCruiseTimePerPCU/>")
				Else
					' The text goes between the tags exactly as ToXmlValue returns it; any
					' formatting of the number is left to the field type.
					xmlTW.Write("<MeanCruiseTimePerPCU>" & valueToWrite & "</MeanCruiseTimePerPCU>")
				End If
				valueToWrite = Me._SignalledLoS.GetXmlText()
				If valueToWrite = "" Then
					xmlTW.Write("<SignalledLoS/>")
				Else
					xmlTW.Write("<SignalledLoS>" & valueToWrite & "</SignalledLoS>")
				End If
				valueToWrite = Me._MeanDelayPerPCU.ToXmlValue()
				If valueToWrite = "" Then
					xmlTW.Write("<MeanDelayPerPCU/>")
				Else
					xmlTW.Write("<MeanDelayPerPCU>" & valueToWrite & "</MeanDelayPerPCU>")
				End If
				valueToWrite = Me._UniformDelay.ToXmlValue()
				If valueToWrite = "" Then
					xmlTW.Write("<UniformDelay/>")
				Else
					xmlTW.Write("<UniformDelay>" & valueToWrite & "</UniformDelay>")
				End If
				valueToWrite = Me._RandomPlusOversatDelay.ToXmlValue()
				If valueToWrite = "" Then
					xmlTW.Write("<RandomPlusOversatDelay/>")
				Else
					xmlTW.Write("<RandomPlusOversatDelay>" & valueToWrite & "</RandomPlusOversatDelay>")
				End If
				valueToWrite = Me._TotalDelay.ToXmlValue()
				If valueToWrite = "" Then
					xmlTW.Write("<TotalDelay/>")
				Else
					xmlTW.Write("<TotalDelay>" & valueToWrite & "</TotalDelay>")
				End If
				valueToWrite = Me._UnweightedCostOfDelay.ToXmlValue()
				If valueToWrite = "" Then
					xmlTW.Write("<UnweightedCostOfDelay/>")
				Else
					xmlTW.Write("<UnweightedCostOfDelay>" & valueToWrite & "</UnweightedCostOfDelay>")
				End If
				valueToWrite = Me._WeightedCostOfDelay.ToXmlValue()
				If valueToWrite = "" Then
					xmlTW.Write("<WeightedCostOfDelay/>")
				Else
					xmlTW.Write("<WeightedCostOfDelay>" & valueToWrite & "</WeightedCostOfDelay>")
				End If
				valueToWrite = Me._MeanStopsPerPCU.ToXmlValue()
				If valueToWrite = "" Then
					xmlTW.Write("<MeanStopsPerPCU/>")
				Else
					xmlTW.Write("<MeanStopsPerPCU>" & valueToWrite & "</MeanStopsPerPCU>")
				End If
				valueToWrite = Me._UniformStops.ToXmlValue()
				If valueToWrite = "" Then
					xmlTW.Write("<UniformStops/>")
				Else
					xmlTW.Write("<UniformStops>" & valueToWrite & "</UniformStops>")
				End If
				valueToWrite = Me._RandomStops.ToXmlValue()
				If valueToWrite = "" Then
					xmlTW.Write("<RandomStops/>")
				Else
					xmlTW.Write("<RandomStops>" & valueToWrite & "</RandomStops>")
				End If
				valueToWrite = Me._TotalStops.ToXmlValue()
				If valueToWrite = "" Then
					xmlTW.Write("<TotalStops/>")
				Else
					xmlTW.Write("<TotalStops>" & valueToWrite & "</TotalStops>")
				End If
				valueToWrite = Me._UnweightedCostOfStops.ToXmlValue()
				If valueToWrite = "" Then
					xmlTW.Write("<UnweightedCostOfStops/>")
				Else
					xmlTW.Write("<UnweightedCostOfStops>" & valueToWrite & "</UnweightedCostOfStops>")
				End If
				valueToWrite = Me._WeightedCostOfStops.ToXmlValue()
				If valueToWrite = "" Then
					xmlTW.Write("<WeightedCostOfStops/>")
				Else
					xmlTW.Write("<WeightedCostOfStops>" & valueToWrite & "</WeightedCostOfStops>")
				End If
				' Written with WriteLine, so whatever is written to the stream next starts on a
				' new line.
				xmlTW.WriteLine("</StopsAndDelays>")
			End If
		End Sub
#End Region 'Serialize
#End Region 'Interface: Core.IModelObject
#Region "Child Events"
		''' <summary>
		''' Handles DataChangedEvent from every child field and re-raises it unchanged, keeping the
		''' original sender. Because the Handles clause binds through the WithEvents fields, a child
		''' assigned later to one of them is wired automatically, and clearing a field in Dispose
		''' stops its events reaching this object. A new child field must be added to this clause
		''' for its changes to be reported.
		''' </summary>
		Private Sub Child_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _MeanCruiseTimePerPCU.DataChangedEvent, _SignalledLoS.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _UniformDelay.DataChangedEvent, _RandomPlusOversatDelay.DataChangedEvent, _TotalDelay.DataChangedEvent, _UnweightedCostOfDelay.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _MeanStopsPerPCU.DataChangedEvent, _UniformStops.DataChangedEvent, _RandomStops.DataChangedEvent, _TotalStops.DataChangedEvent, _UnweightedCostOfStops.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent
			RaiseEvent DataChangedEvent(sender, e)
		End Sub
#End Region 'Child Events

	End Class

End Namespace
