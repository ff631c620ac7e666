' Models a feeder path segment's flow input as a two-level tree. FlowProfile holds a profile type,
' an ordered list of per-time-segment flows, advanced settings and a demand-set group; each
' TimeSegmentFlow holds a time segment number, total flow in three forms, a PCU factor and its own
' demand-set group. Copying runs in two steps: Merge calls a clone constructor that builds empty
' children from the source's schemas, then AddChild copies the values. WriteXml reads from an XML
' node, WriteText writes the same shape back as text, and OnDataChanged re-raises child change
' events as the owner's own DataChangedEvent.
Imports System.Xml
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
	''' <summary>
	''' Flow data owned by one FeederPathSegment; its schema is the parent schema's "Flows" child.
	''' </summary>
	Public Class FlowProfile
		Implements IDisposable, IModelObject, IFlowOwner

		' Notifies listener that a value or other data for this object has changed.
		Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

		' Runtime link back to the parent object.
		Private myparent As FeederPathSegment

		Public ReadOnly Property Parent() As FeederPathSegment
			Get
				Return Me.myparent
			End Get
		End Property
		Private ReadOnly Property ParentDataObject() As IModelObject Implements IHierarchyNode.Parent
			Get
				Return Me.myparent
			End Get
		End Property

		' Gets the current schema for this object from the schema object
		' that belongs to its parent.
		Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
			Get
				Return mySchema
			End Get
		End Property
		Private ReadOnly mySchema As SchemaElement

		''' <summary>
		''' WithEvents lets OnDataChanged subscribe to this child's change event; the same holds for
		''' the other WithEvents fields.
		''' </summary>
		Private WithEvents _ProfileType As ProfileTypeSetting
		<CollectionItem((True), (False))> _
		Public ReadOnly Property ProfileType() As ProfileTypeSetting Implements IFlowOwner.ProfileType
			Get
				Return (Me._ProfileType)
			End Get
		End Property

		''' <summary>
		''' Ordered time-segment flow entries, exposed both as IFlowOwner.Flows and as the typed
		''' Flowss list.
		''' </summary>
		Private WithEvents _Flowss As TimeSegmentCollection(Of TimeSegmentFlow)
		Private ReadOnly Property IFlowOwner_Flows() As ISchemaEnumerable(Of IFlowInput) Implements IFlowOwner.Flows
			Get
				Return (Me._Flowss)
			End Get
		End Property
		<CollectionItem((True), (True))> _
		Public ReadOnly Property Flowss() As ITimeSegmentList(Of TimeSegmentFlow)
			Get
				Return (Me._Flowss)
			End Get
		End Property

		Private WithEvents _Advanced As FeederPathSegmentFlowsAdvanced
		Private ReadOnly Property IFlowOwner_Advanced() As IAdvancedSettings Implements IFlowOwner.Advanced
			Get
				Return (Me._Advanced)
			End Get
		End Property
		<CollectionItem((True), (False))> _
		Public ReadOnly Property Advanced() As FeederPathSegmentFlowsAdvanced
			Get
				Return (Me._Advanced)
			End Get
		End Property

		Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
		<CollectionItem((True), (False))> _
		Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
			Get
				Return (Me._DemandSetDataGroup)
			End Get
		End Property

		''' <summary>
		''' Set by Dispose(Boolean) so that a second Dispose call skips releasing children.
		''' </summary>
		Private myIsDisposed As Boolean

		Public Sub New(ByVal parentIn As FeederPathSegment)
			Me.New(parentIn, True)
		End Sub

		''' <summary>
		''' With SetDefaults True the profile starts with one default TimeSegmentFlow and an
		''' initialised profile type; with False it starts with an empty flow list, as WriteXml
		''' needs before it adds the flows it reads.
		''' </summary>
		Public Sub New(ByVal parentIn As FeederPathSegment, ByVal SetDefaults As Boolean)
			Me.myparent = parentIn
			Me.mySchema = Me.myparent.Schema.Children("Flows")

			Me._ProfileType = New ProfileTypeSetting(Me, "ProfileType")
			Me._Flowss = New TimeSegmentCollection(Of TimeSegmentFlow)(Me, "Flows")
			' Advanced settings receive the same SetDefaults flag, so they are defaulted or left
			' blank together with the rest.
			Me._Advanced = New FeederPathSegmentFlowsAdvanced(Me, SetDefaults)
			Me._DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
			If SetDefaults Then
				Me._Flowss.Add(New TimeSegmentFlow(Me, SetDefaults))
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ProfileType)
			End If
		End Sub

		''' <summary>
		''' Clone constructor: takes every schema from the source instead of from the new parent,
		''' but copies no values and leaves the flow list empty; Merge fills them through AddChild.
		''' </summary>
		Public Sub New(ByVal parentIn As FeederPathSegment, ByVal itemToClone As FlowProfile)
			Me.myparent = parentIn
			Me.mySchema = itemToClone.Schema

			Me._ProfileType = New ProfileTypeSetting(Me, itemToClone._ProfileType.Schema)
			Me._Flowss = New TimeSegmentCollection(Of TimeSegmentFlow)(Me, itemToClone._Flowss.Schema)
			Me._Advanced = New FeederPathSegmentFlowsAdvanced(Me, itemToClone._Advanced)
			Me._DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
		End Sub

		Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
			Get
				Return myIsDisposed
			End Get
		End Property

		''' <summary>
		''' Releases the children only when disposing is True, yet marks the object disposed in both
		''' cases, so any later call does nothing.
		''' </summary>
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			If Not Me.myIsDisposed Then
				If disposing Then
					Me._ProfileType.Dispose()
					Me._ProfileType = Nothing
					' Each flow is disposed before the list is cleared, since Clear only removes
					' the references.
					For Each IndividualFlow As TimeSegmentFlow In Me._Flowss
						IndividualFlow.Dispose()
					Next
					Me._Flowss.Clear()
					Me._Flowss = Nothing
					Me._Advanced.Dispose()
					Me._Advanced = Nothing
					Me._DemandSetDataGroup.Dispose()
					Me._DemandSetDataGroup = Nothing
					Me.myparent = Nothing
				End If
			End If
			Me.myIsDisposed = True
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

		' Creates a new copy of an existing data item.
		Public Function Merge(ByVal cloneParent As IModelObject) As IModelObject Implements IModelObject.Merge
			Dim newParent As FeederPathSegment = DirectCast(cloneParent, FeederPathSegment)
			Dim newItem As New FlowProfile(newParent, Me)
			' Copies the values into the freshly built clone; without this the clone has schemas
			' but no data and no flows.
			newItem.AddChild(Me)
			Return newItem
		End Function

		''' <summary>
		''' Overwrites this profile's data with the source's. The flow list is rebuilt, not merged
		''' item by item, so a source holding three flows leaves exactly three new TimeSegmentFlow
		''' copies here, each given this profile as parent through Merge(Me).
		''' </summary>
		Public Overloads Sub AddChild(ByVal mimicSource As IHierarchyNode) Implements IHierarchyNode.AddChild
			Dim mimicItem As FlowProfile = DirectCast(mimicSource, FlowProfile)
			Me._ProfileType.CopyFrom(mimicItem._ProfileType)
			Me._Flowss.Clear()
			For Each mimicIndividualFlow As TimeSegmentFlow In mimicItem._Flowss
				Me._Flowss.Add(DirectCast(mimicIndividualFlow.Merge(Me), TimeSegmentFlow))
			Next
			Me._Advanced.AddChild(mimicItem._Advanced)
			Me._DemandSetDataGroup.AddChild(mimicItem._DemandSetDataGroup)
		End Sub

		''' <summary>
		''' Loads state from sourceNode. Child elements that are missing leave the current values in
		''' place, except the flow list, which is always cleared.
		''' </summary>
		Public Overloads Sub WriteXml(ByVal sourceNode As XmlNode) Implements IModelObject.WriteXml

			Dim nodeProfileType As XmlNode = sourceNode.SelectSingleNode("ProfileType")
			If nodeProfileType IsNot Nothing Then
				Me._ProfileType.LoadFromXml(nodeProfileType)
			End If

			' A source with no Flows elements therefore leaves the list empty, removing even the
			' default flow made by the constructor.
			Me._Flowss.Clear()
			For Each xmlFlowsNode As XmlNode In sourceNode.SelectNodes("Flows")
				' Created with SetDefaults False, so only values present in the XML are set; list
				' order follows document order of the Flows elements.
				Dim IndividualFlow As New TimeSegmentFlow(Me, False)
				IndividualFlow.WriteXml(xmlFlowsNode)
				Me._Flowss.Add(IndividualFlow)
			Next

			Dim nodeAdvanced As XmlNode
			nodeAdvanced = sourceNode.SelectSingleNode("Advanced")
			If nodeAdvanced IsNot Nothing Then
				Me._Advanced.WriteXml(nodeAdvanced)
			End If

			Dim nodeDemandSetDataGroup As XmlNode
			nodeDemandSetDataGroup = sourceNode.SelectSingleNode("DemandSetDataGroup")
			If nodeDemandSetDataGroup IsNot Nothing Then
				Me._DemandSetDataGroup.ReadXml(nodeDemandSetDataGroup)
			End If

		End Sub

		''' <summary>
		''' Writes the profile as a Flows element. When PermittedTrafficChecker rejects this schema,
		''' nothing is written at all, flows included.
		''' </summary>
		Public Overloads Sub WriteText(ByVal writer As IO.StreamWriter) Implements IModelObject.WriteText
			If PermittedTrafficChecker.IsSchemaPermitted(Me, mySchema) Then
				writer.WriteLine("<Flows>")
				Dim strValue As String
				strValue = _ProfileType.SaveToXml()

				' An empty value becomes a self-closing element, so the tag is always present; a
				' value v gives <ProfileType>v</ProfileType>.
				If strValue = "" Then writer.Write("<ProfileType/>") Else writer.Write("<ProfileType>" & strValue & "</ProfileType>")

				' Each flow writes its own Flows element inside this one, which is the nested
				' shape WriteXml reads back through SelectNodes("Flows").
				For Each IndividualFlow As TimeSegmentFlow In _Flowss
					IndividualFlow.WriteText(writer)
				Next
				_Advanced.WriteText(writer)

				strValue = _DemandSetDataGroup.GetXmlText()
				If strValue = "" Then writer.Write("<DemandSetDataGroup/>") Else writer.Write("<DemandSetDataGroup>" & strValue & "</DemandSetDataGroup>")
				writer.WriteLine("</Flows>")
			End If
		End Sub

		' Notifies listener that a value or other data for this object has changed.
		Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _ProfileType.DataChangedEvent, _Flowss.DataChangedEvent, _Advanced.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
			' Forwards the original sender unchanged, so a listener on the profile can tell which
			' child changed.
			RaiseEvent DataChangedEvent(sender, e)
		End Sub

		''' <summary>
		''' Default property: profile(i) is the same item as Flowss(i).
		''' </summary>
		Default Public ReadOnly Property getFlowsObj(ByVal index As Integer) As TimeSegmentFlow
			Get
				Return Flowss(index)
			End Get
		End Property

	End Class

	''' <summary>
	''' One flow entry for a single time segment, owned by a FlowProfile and kept in its flow list.
	''' </summary>
	Public Class TimeSegmentFlow
		Implements IDisposable, IModelObject, IMembershipItem, ITimeSegmentItem, IFlowInput

		' Notifies listener that a value or other data for this object has changed.
		Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

		' Runtime link back to the parent object.
		Private myparent As FlowProfile

		Public ReadOnly Property Parent() As FlowProfile
			Get
				Return Me.myparent
			End Get
		End Property
		Private ReadOnly Property ParentDataObject() As IModelObject Implements IHierarchyNode.Parent
			Get
				Return Me.myparent
			End Get
		End Property
		' Gets the current schema for this object from the schema object
		' that belongs to its parent.
		Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
			Get
				Return mySchema
			End Get
		End Property
		Private ReadOnly mySchema As SchemaElement


		''' <summary>
		''' Membership flag for IMembershipItem; it starts False and nothing in this class changes
		''' it.
		''' </summary>
		Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
			Get
				Return myIsInCollection
			End Get
			Set(ByVal value As Boolean)
				myIsInCollection = value
			End Set
		End Property
		Private myIsInCollection As Boolean = False

		''' <summary>
		''' Held as an attribute, not a child element, in both WriteXml and WriteText.
		''' </summary>
		Private WithEvents _AttTimeSegment As ReportedIntField
		<CollectionItem((True), (False))> _
		Public ReadOnly Property AttTimesegment() As ReportedIntField Implements ITimeSegmentItem.AttTimesegment
			Get
				Return (Me._AttTimeSegment)
			End Get
		End Property
		Private WithEvents _TotalFlow As PcuFlowItem
		<CollectionItem((True), (False))> _
		Public ReadOnly Property TotalFlow() As PcuFlowItem Implements IFlowInput.TotalFlow
			Get
				Return (Me._TotalFlow)
			End Get
		End Property
		Private WithEvents _TotalFlowPCU As FlowPcuNode
		<CollectionItem((True), (False))> _
		Public ReadOnly Property TotalFlowPCU() As FlowPcuNode Implements IFlowInput.TotalFlowPCU
			Get
				Return (Me._TotalFlowPCU)
			End Get
		End Property
		Private WithEvents _TotalFlowVeh As FlowNode
		<CollectionItem((True), (False))> _
		Public ReadOnly Property TotalFlowVeh() As FlowNode Implements IFlowInput.TotalFlowVeh
			Get
				Return (Me._TotalFlowVeh)
			End Get
		End Property
		Private WithEvents _PCUFactor As DoubleField
		<CollectionItem((True), (False))> _
		Public ReadOnly Property PCUFactor() As DoubleField Implements IFlowInput.PCUFactor
			Get
				Return (Me._PCUFactor)
			End Get
		End Property
		Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
		<CollectionItem((True), (False))> _
		Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
			Get
				Return (Me._DemandSetDataGroup)
			End Get
		End Property

		Private myIsDisposed As Boolean

		Public Sub New(ByVal parentIn As FlowProfile)
			Me.New(parentIn, True)
		End Sub

		''' <summary>
		''' Must receive a parent whose Schema is already set; this entry's schema is the "Flows"
		''' child of the parent's schema, which is itself the "Flows" child of the segment's schema.
		''' </summary>
		Public Sub New(ByVal parentIn As FlowProfile, ByVal SetDefaults As Boolean)
			Me.myparent = parentIn
			Me.mySchema = Me.myparent.Schema.Children("Flows")

			Me._AttTimeSegment = New ReportedIntField(Me, "TimeSegment")
			Me._TotalFlow = New PcuFlowItem(Me, "TotalFlow")
			Me._TotalFlowPCU = New FlowPcuNode(Me, "TotalFlowPCU")
			Me._TotalFlowVeh = New FlowNode(Me, "TotalFlowVeh")
			Me._PCUFactor = New DoubleField(Me, "PCUFactor")
			Me._DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

			' Only the value fields are defaulted; the demand-set group is created either way but
			' gets no initial value here.
			If SetDefaults Then
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttTimeSegment)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalFlow)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalFlowPCU)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalFlowVeh)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PCUFactor)
			End If

		End Sub

		''' <summary>
		''' Clone constructor: builds empty fields from the source's schemas; Merge then copies the
		''' values through AddChild.
		''' </summary>
		Public Sub New(ByVal parentIn As FlowProfile, ByVal itemToClone As TimeSegmentFlow)
			Me.myparent = parentIn
			Me.mySchema = itemToClone.Schema

			Me._AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
			Me._TotalFlow = New PcuFlowItem(Me, itemToClone._TotalFlow.Schema)
			Me._TotalFlowPCU = New FlowPcuNode(Me, itemToClone._TotalFlowPCU.Schema)
			Me._TotalFlowVeh = New FlowNode(Me, itemToClone._TotalFlowVeh.Schema)
			Me._PCUFactor = New DoubleField(Me, itemToClone._PCUFactor.Schema)
			Me._DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
		End Sub

		Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
			Get
				Return myIsDisposed
			End Get
		End Property

		''' <summary>
		''' Same pattern as the profile: children are released only when disposing is True, but the
		''' object is marked disposed in both cases.
		''' </summary>
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			If Not Me.myIsDisposed Then
				If disposing Then
					Me._AttTimeSegment.Dispose()
					Me._AttTimeSegment = Nothing
					Me._TotalFlow.Dispose()
					Me._TotalFlow = Nothing
					Me._TotalFlowPCU.Dispose()
					Me._TotalFlowPCU = Nothing
					Me._TotalFlowVeh.Dispose()
					Me._TotalFlowVeh = Nothing
					Me._PCUFactor.Dispose()
					Me._PCUFactor = Nothing
					Me._DemandSetDataGroup.Dispose()
					Me._DemandSetDataGroup = Nothing
					Me.myparent = Nothing
				End If
			End If
			Me.myIsDisposed = True
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

		' Creates a new copy of an existing data item.
		Public Function Merge(ByVal cloneParent As IModelObject) As IModelObject Implements IModelObject.Merge
			Dim newParent As FlowProfile = DirectCast(cloneParent, FlowProfile)
			Dim newItem As New TimeSegmentFlow(newParent, Me)
			newItem.AddChild(Me)
			Return newItem
		End Function

		''' <summary>
		''' Replaces every field with the source's value; the demand-set group copies through its
		''' own AddChild rather than CopyFrom.
		''' </summary>
		Public Overloads Sub AddChild(ByVal mimicSource As IHierarchyNode) Implements IHierarchyNode.AddChild
			Dim mimicItem As TimeSegmentFlow = DirectCast(mimicSource, TimeSegmentFlow)
			Me._AttTimeSegment.CopyFrom(mimicItem._AttTimeSegment)
			Me._TotalFlow.CopyFrom(mimicItem._TotalFlow)
			Me._TotalFlowPCU.CopyFrom(mimicItem._TotalFlowPCU)
			Me._TotalFlowVeh.CopyFrom(mimicItem._TotalFlowVeh)
			Me._PCUFactor.CopyFrom(mimicItem._PCUFactor)
			Me._DemandSetDataGroup.AddChild(mimicItem._DemandSetDataGroup)
		End Sub

		Public Overloads Sub WriteXml(ByVal sourceNode As XmlNode) Implements IModelObject.WriteXml
			Dim nodeTimeSegment As XmlNode
			' The "@" prefix selects the TimeSegment attribute of the Flows element, matching what
			' WriteText writes.
			nodeTimeSegment = sourceNode.SelectSingleNode("@TimeSegment")
			If nodeTimeSegment IsNot Nothing Then
				Me._AttTimeSegment.LoadFromXml(nodeTimeSegment)
			End If

			Dim nodeTotalFlow As XmlNode
			nodeTotalFlow = sourceNode.SelectSingleNode("TotalFlow")
			If nodeTotalFlow IsNot Nothing Then
				Me._TotalFlow.LoadFromXml(nodeTotalFlow)
			End If

			Dim nodeTotalFlowPCU As XmlNode
			nodeTotalFlowPCU = sourceNode.SelectSingleNode("TotalFlowPCU")
			If nodeTotalFlowPCU IsNot Nothing Then
				Me._TotalFlowPCU.LoadFromXml(nodeTotalFlowPCU)
			End If

			Dim nodeTotalFlowVeh As XmlNode
			nodeTotalFlowVeh = sourceNode.SelectSingleNode("TotalFlowVeh")
			If nodeTotalFlowVeh IsNot Nothing Then
				Me._TotalFlowVeh.LoadFromXml(nodeTotalFlowVeh)
			End If

			Dim NodePCUFactor As XmlNode
			NodePCUFactor = sourceNode.SelectSingleNode("PCUFactor")
			If NodePCUFactor IsNot Nothing Then
				Me._PCUFactor.LoadFromXml(NodePCUFactor)
			End If

			Dim nodeDemandSetDataGroup As XmlNode
			nodeDemandSetDataGroup = sourceNode.SelectSingleNode("DemandSetDataGroup")
			If nodeDemandSetDataGroup IsNot Nothing Then
				Me._DemandSetDataGroup.ReadXml(nodeDemandSetDataGroup)
			End If
		End Sub

		''' <summary>
		''' Writes one Flows element whose TimeSegment attribute holds the segment number; a value
		''' of 2 gives &lt;Flows TimeSegment="2"&gt;. If the schema is not permitted, the entry is
		''' left out of the output entirely.
		''' </summary>
		Public Overloads Sub WriteText(ByVal writer As IO.StreamWriter) Implements IModelObject.WriteText
			If PermittedTrafficChecker.IsSchemaPermitted(Me, mySchema) Then
				writer.Write("<Flows")
				writer.Write(" TimeSegment=""")
				writer.Write(Me._AttTimeSegment.ToXmlValue())
				writer.Write("""")
				writer.WriteLine(">")
				'<TotalFlow>
				Dim strFlow As String
				strFlow = _TotalFlow.ToXmlValue()
				' Every field element is always written, self-closing when its value is empty, so
				' a reader always finds all five child elements.
				If strFlow = "" Then writer.Write("<TotalFlow/>") Else writer.Write("<TotalFlow>" & strFlow & "</TotalFlow>")
				' <TotalFlowPCU>
				strFlow = _TotalFlowPCU.ToXmlValue()
				If strFlow = "" Then writer.Write("<TotalFlowPCU/>") Else writer.Write("<TotalFlowPCU>" & strFlow & "</TotalFlowPCU>")
				' TotalFlowVeh>
				strFlow = _TotalFlowVeh.ToXmlValue()
				If strFlow = "" Then writer.Write("<TotalFlowVeh/>") Else writer.Write("<TotalFlowVeh>" & strFlow & "</TotalFlowVeh>")
				' PCUFactor>
				strFlow = _PCUFactor.ToXmlValue()
				If strFlow = "" Then writer.Write("<PCUFactor/>") Else writer.Write("<PCUFactor>" & strFlow & "</PCUFactor>")
				' DemandSetDataGroup/>
				strFlow = _DemandSetDataGroup.GetXmlText()
				If strFlow = "" Then writer.Write("<DemandSetDataGroup/>") Else writer.Write("<DemandSetDataGroup>" & strFlow & "</DemandSetDataGroup>")
				writer.WriteLine("</Flows>")

			End If
		End Sub

		' Notifies listener that a value or other data for this object has changed.
		Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _TotalFlow.DataChangedEvent, _TotalFlowPCU.DataChangedEvent, _TotalFlowVeh.DataChangedEvent, _PCUFactor.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
			' Bubbles field changes up to whoever handles this entry's DataChangedEvent, keeping
			' the original sender.
			RaiseEvent DataChangedEvent(sender, e)
		End Sub

	End Class
End Namespace
