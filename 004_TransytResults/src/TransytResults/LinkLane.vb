' Holds one lane of a link as a set of typed data nodes (identity, name, description, gradient,
' width, turning proportion and radius, nearside flag, saturation flow, movement settings and
' analysis group), each built with this lane as its owning model object. The constructors build
' the nodes either from the parent set's Lane schema or from another lane's node schemas, and
' Merge pairs the clone constructor with AddChild to copy a lane under a new parent. WriteXml
' loads node values from matching child elements, and WriteText emits them inside a Lane element.
' Change events from every node are relayed through the lane's own DataChangedEvent. Dispose
' releases the nodes and drops the parent link.
Namespace TransytResults
	Public Class LinkLane
		Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.INamedItem, Core.IUniquelyIdentified, ILane

#Region "Constructors, Disposers etc."
		Public Sub New(ByVal parentIn As LinkLaneSet)
			' Passing True means a lane made this way starts with initialized field values rather
			' than bare nodes.
			MyClass.New(parentIn, True)
		End Sub

		''' <summary>
		''' _Parent must be assigned before _Schema, because the schema is the "Lane" child of the
		''' parent's schema. A Nothing parent throws here. SetDefaults is also passed to LinkLaneNetcon,
		''' but AnalysisSetDataGroup never has defaults applied.
		''' </summary>
		Public Sub New(ByVal parentIn As LinkLaneSet, ByVal SetDefaults As Boolean)
			MyBase.New()

			_Parent = parentIn
			_Schema = _Parent.Schema.Children("Lane")

			' The field names given to the nodes are the same element names that WriteXml looks up
			' and WriteText emits.
			_ID = New Framework.DataModel.Types.MetaUniqueID(DirectCast(Me, Core.IModelObject), "ID")
			_Name = New Framework.DataModel.Types.MetaString(DirectCast(Me, Core.IModelObject), "Name")
			_Description = New Framework.DataModel.Types.MetaString(DirectCast(Me, Core.IModelObject), "Description")
			_Gradient = New DataTypes.IntNode(DirectCast(Me, Core.IModelObject), "Gradient")
			_Width = New DataTypes.DistanceNode(DirectCast(Me, Core.IModelObject), "Width")
			_ProportionThatTurn = New DataTypes.IntNode(DirectCast(Me, Core.IModelObject), "ProportionThatTurn")
			_TurningRadius = New DataTypes.DistanceNode(DirectCast(Me, Core.IModelObject), "TurningRadius")
			_NearsideLane = New DataTypes.BoolDataItem(DirectCast(Me, Core.IModelObject), "NearsideLane")
			_SaturationFlow = New DataTypes.FlowPcuNode(DirectCast(Me, Core.IModelObject), "SaturationFlow")
			' The Netcon object receives the same SetDefaults flag, so its own initialization
			' follows the caller's choice.
			_Netcon = New LinkLaneNetcon(Me, SetDefaults)
			_AnalysisSetDataGroup = New DataTypes.SimpleDataItem(DirectCast(Me, Core.IModelObject), "AnalysisSetDataGroup")

			' When False, the nodes keep the state their constructors give them until WriteXml or
			' AddChild fills them.
			If SetDefaults Then
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Gradient)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Width)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProportionThatTurn)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TurningRadius)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NearsideLane)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SaturationFlow)
			End If
		End Sub

		''' <summary>
		''' Builds nodes that reuse the source lane's node schemas but copies no values; Merge
		''' follows this with AddChild to transfer them. The lane schema comes from itemToClone, not
		''' from parentIn.
		''' </summary>
		Public Sub New(ByVal parentIn As LinkLaneSet, ByVal itemToClone As LinkLane)
			MyBase.New()

			_Parent = parentIn
			_Schema = itemToClone.Schema

			_ID = New Framework.DataModel.Types.MetaUniqueID(DirectCast(Me, Core.IModelObject), itemToClone._ID.Schema)
			_Name = New Framework.DataModel.Types.MetaString(DirectCast(Me, Core.IModelObject), itemToClone._Name.Schema)
			_Description = New Framework.DataModel.Types.MetaString(DirectCast(Me, Core.IModelObject), itemToClone._Description.Schema)
			_Gradient = New DataTypes.IntNode(DirectCast(Me, Core.IModelObject), itemToClone._Gradient.Schema)
			_Width = New DataTypes.DistanceNode(DirectCast(Me, Core.IModelObject), itemToClone._Width.Schema)
			_ProportionThatTurn = New DataTypes.IntNode(DirectCast(Me, Core.IModelObject), itemToClone._ProportionThatTurn.Schema)
			_TurningRadius = New DataTypes.DistanceNode(DirectCast(Me, Core.IModelObject), itemToClone._TurningRadius.Schema)
			_NearsideLane = New DataTypes.BoolDataItem(DirectCast(Me, Core.IModelObject), itemToClone._NearsideLane.Schema)
			_SaturationFlow = New DataTypes.FlowPcuNode(DirectCast(Me, Core.IModelObject), itemToClone._SaturationFlow.Schema)
			' Netcon is rebuilt through its own cloning constructor rather than from a schema.
			_Netcon = New LinkLaneNetcon(Me, itemToClone._Netcon)
			_AnalysisSetDataGroup = New DataTypes.SimpleDataItem(DirectCast(Me, Core.IModelObject), itemToClone._AnalysisSetDataGroup.Schema)

		End Sub

		''' <summary>
		''' Becomes True on the first Dispose call; the guard in Dispose(Boolean) then skips the
		''' release block on later calls.
		''' </summary>
		Private _isDisposed As Boolean

		Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
			Get
				Return _isDisposed
			End Get
		End Property

		''' <summary>
		''' The guard keeps a second call from invoking Dispose on fields that the first call
		''' already set to Nothing, which would throw a NullReferenceException.
		''' </summary>
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)

			If Not _isDisposed Then

				If disposing Then
					' Add code here to release the managed resources
					' that are held by this class.
					_ID.Dispose()
					' Assigning Nothing to a WithEvents field also removes its Handles wiring to
					' FireDataChanged, so a disposed node no longer raises events through this
					' lane.
					_ID = Nothing
					_Name.Dispose()
					_Name = Nothing
					_Description.Dispose()
					_Description = Nothing
					_Gradient.Dispose()
					_Gradient = Nothing
					_Width.Dispose()
					_Width = Nothing
					_ProportionThatTurn.Dispose()
					_ProportionThatTurn = Nothing
					_TurningRadius.Dispose()
					_TurningRadius = Nothing
					_NearsideLane.Dispose()
					_NearsideLane = Nothing
					_SaturationFlow.Dispose()
					_SaturationFlow = Nothing
					_Netcon.Dispose()
					_Netcon = Nothing
					_AnalysisSetDataGroup.Dispose()
					_AnalysisSetDataGroup = Nothing

					' After disposal both Parent and the IHierarchyNode parent return Nothing.
					_Parent = Nothing
				End If

			End If

			' Set outside the disposing check, so IsDisposed reports True even when disposing is
			' False and the nodes were not released.
			_isDisposed = True
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in
			' Dispose(ByVal disposing As Boolean) above.
			Dispose(True)
			' Explicit disposal has already done the cleanup, so the runtime is told to skip
			' finalization.
			GC.SuppressFinalize(Me)
		End Sub

#End Region

#Region "IHierarchyNode Members"

		Private _Parent As LinkLaneSet

		Public ReadOnly Property Parent() As LinkLaneSet
			Get
				Return _Parent
			End Get
		End Property

		''' <summary>
		''' Returns the same LinkLaneSet as Parent, typed for the IHierarchyNode interface.
		''' </summary>
		Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
			Get
				Return _Parent
			End Get
		End Property

		Private WithEvents _ID As Framework.DataModel.Types.MetaUniqueID
		Private WithEvents _Name As Framework.DataModel.Types.MetaString
		Private WithEvents _Description As Framework.DataModel.Types.MetaString
		Private WithEvents _Gradient As DataTypes.IntNode
		Private WithEvents _Width As DataTypes.DistanceNode
		Private WithEvents _ProportionThatTurn As DataTypes.IntNode
		Private WithEvents _TurningRadius As DataTypes.DistanceNode
		Private WithEvents _NearsideLane As DataTypes.BoolDataItem
		Private WithEvents _SaturationFlow As DataTypes.FlowPcuNode
		Private WithEvents _Netcon As LinkLaneNetcon
		Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem

		Private ReadOnly _Schema As SchemaModel.SchemaElement
		Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
			Get
				Return _Schema
			End Get
		End Property

		''' <summary>
		''' Only stored for IMembershipItem; nothing in this class reads or sets it.
		''' </summary>
		Private _IsInCollection As Boolean = False
		Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
			Get
				Return _IsInCollection
			End Get
			Set(ByVal value As Boolean)
				_IsInCollection = value
			End Set
		End Property

		''' <summary>
		''' parentIn must be a LinkLaneSet or the DirectCast throws InvalidCastException. Merging
		''' lane L into set S yields a new lane under S whose node values are copied from L, while L
		''' stays with its own parent.
		''' </summary>
		Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
			' Default implementation cloning an object:
			Dim newitem As New LinkLane(DirectCast(parentIn, LinkLaneSet), Me)
			newitem.AddChild(Me)
			Return newitem
		End Function

		''' <summary>
		''' itemToCopy must be a LinkLane. The ID, name, description, Netcon and analysis group are
		''' merged with AddChild. The numeric, distance, flag and flow nodes take their value with
		''' CopyFrom.
		''' </summary>
		Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
			' Throws InvalidCastException if itemToCopy is not a LinkLane.
			Dim typedItem As LinkLane = DirectCast(itemToCopy, LinkLane)
			' ID, Name and Description take their values here through CopyFrom, like the other
			' value nodes; only Netcon and AnalysisSetDataGroup go through AddChild.
			_ID.CopyFrom(typedItem._ID)
			_Name.CopyFrom(typedItem._Name)
			_Description.CopyFrom(typedItem._Description)
			_Gradient.CopyFrom(typedItem._Gradient)
			_Width.CopyFrom(typedItem._Width)
			_ProportionThatTurn.CopyFrom(typedItem._ProportionThatTurn)
			_TurningRadius.CopyFrom(typedItem._TurningRadius)
			_NearsideLane.CopyFrom(typedItem._NearsideLane)
			_SaturationFlow.CopyFrom(typedItem._SaturationFlow)
			_Netcon.AddChild(typedItem._Netcon)
			_AnalysisSetDataGroup.AddChild(typedItem._AnalysisSetDataGroup)
		End Sub

		''' <summary>
		''' Reads rather than writes: each child element found by name under xmlNode is loaded into
		''' the matching node. A missing element leaves that node's current value unchanged. Because
		''' lookup is by name, element order does not matter, and if a name repeats SelectSingleNode
		''' takes the first match.
		''' </summary>
		Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
			Dim xmlItem As System.Xml.XmlNode

			xmlItem = xmlNode.SelectSingleNode("ID")
			If Not xmlItem Is Nothing Then
				' Identity, text, flag and group nodes load through ReadXml, while the numeric,
				' distance and flow nodes use LoadFromXml.
				_ID.ReadXml(xmlItem)
			End If
			xmlItem = xmlNode.SelectSingleNode("Name")
			If Not xmlItem Is Nothing Then
				_Name.ReadXml(xmlItem)
			End If
			xmlItem = xmlNode.SelectSingleNode("Description")
			If Not xmlItem Is Nothing Then
				_Description.ReadXml(xmlItem)
			End If
			xmlItem = xmlNode.SelectSingleNode("Gradient")
			If Not xmlItem Is Nothing Then
				_Gradient.LoadFromXml(xmlItem)
			End If
			xmlItem = xmlNode.SelectSingleNode("Width")
			If Not xmlItem Is Nothing Then
				_Width.LoadFromXml(xmlItem)
			End If
			xmlItem = xmlNode.SelectSingleNode("ProportionThatTurn")
			If Not xmlItem Is Nothing Then
				_ProportionThatTurn.LoadFromXml(xmlItem)
			End If
			xmlItem = xmlNode.SelectSingleNode("TurningRadius")
			If Not xmlItem Is Nothing Then
				_TurningRadius.LoadFromXml(xmlItem)
			End If
			xmlItem = xmlNode.SelectSingleNode("NearsideLane")
			If Not xmlItem Is Nothing Then
				_NearsideLane.ReadXml(xmlItem)
			End If
			xmlItem = xmlNode.SelectSingleNode("SaturationFlow")
			If Not xmlItem Is Nothing Then
				_SaturationFlow.LoadFromXml(xmlItem)
			End If
			xmlItem = xmlNode.SelectSingleNode("Netcon")
			If Not xmlItem Is Nothing Then
				' The whole Netcon element is handed to LinkLaneNetcon.WriteXml rather than read
				' here.
				_Netcon.WriteXml(xmlItem)
			End If
			xmlItem = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
			If Not xmlItem Is Nothing Then
				_AnalysisSetDataGroup.ReadXml(xmlItem)
			End If
		End Sub

		''' <summary>
		''' Writes nothing at all when the checker rejects this lane's schema, so a filtered lane
		''' leaves no empty Lane element. Otherwise &lt;Lane&gt; goes on its own line, then each
		''' field follows on one line with no separators. For example, an empty Name text gives
		''' &lt;Name/&gt;, and a Name of North gives &lt;Name&gt;North&lt;/Name&gt;.
		''' </summary>
		Public Sub WriteText(ByVal streamWriterIn As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
			Dim strWrite As String

			If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then

				streamWriterIn.WriteLine("<Lane>")
				strWrite = _ID.GetXmlText()
				If strWrite = "" Then
					streamWriterIn.Write("<ID/>")
				Else
					streamWriterIn.Write("<ID>" & strWrite & "</ID>")
				End If

				strWrite = _Name.GetXmlText()
				If strWrite = "" Then
					streamWriterIn.Write("<Name/>")
				Else
					streamWriterIn.Write("<Name>" & strWrite & "</Name>")
				End If

				strWrite = _Description.GetXmlText()
				If strWrite = "" Then
					streamWriterIn.Write("<Description/>")
				Else
					streamWriterIn.Write("<Description>" & strWrite & "</Description>")
				End If

				' Each node type supplies its own text method (GetXmlText, SaveToXml, ToXmlValue
				' or WriteXml), and an empty result always becomes a self-closing tag.
				strWrite = _Gradient.SaveToXml()
				If strWrite = "" Then
					streamWriterIn.Write("<Gradient/>")
				Else
					streamWriterIn.Write("<Gradient>" & strWrite & "</Gradient>")
				End If

				strWrite = _Width.ToXmlValue()
				If strWrite = "" Then
					streamWriterIn.Write("<Width/>")
				Else
					streamWriterIn.Write("<Width>" & strWrite & "</Width>")
				End If

				strWrite = _ProportionThatTurn.SaveToXml()
				If strWrite = "" Then
					streamWriterIn.Write("<ProportionThatTurn/>")
				Else
					streamWriterIn.Write("<ProportionThatTurn>" & strWrite & "</ProportionThatTurn>")
				End If

				strWrite = _TurningRadius.ToXmlValue()
				If strWrite = "" Then
					streamWriterIn.Write("<TurningRadius/>")
				Else
					streamWriterIn.Write("<TurningRadius>" & strWrite & "</TurningRadius>")
				End If

				strWrite = _NearsideLane.WriteXml()
				If strWrite = "" Then
					streamWriterIn.Write("<NearsideLane/>")
				Else
					streamWriterIn.Write("<NearsideLane>" & strWrite & "</NearsideLane>")
				End If

				strWrite = _SaturationFlow.ToXmlValue()
				If strWrite = "" Then
					streamWriterIn.Write("<SaturationFlow/>")
				Else
					streamWriterIn.Write("<SaturationFlow>" & strWrite & "</SaturationFlow>")
				End If


				' Unlike the other fields, Netcon writes its complete element, tags included,
				' through its own WriteText.
				_Netcon.WriteText(streamWriterIn)


				strWrite = _AnalysisSetDataGroup.GetXmlText()
				If strWrite = "" Then
					streamWriterIn.Write("<AnalysisSetDataGroup/>")
				Else
					streamWriterIn.Write("<AnalysisSetDataGroup>" & strWrite & "</AnalysisSetDataGroup>")
				End If

				' WriteLine ends the element, so each lane's closing tag finishes its own line.
				streamWriterIn.WriteLine("</Lane>")

			End If
		End Sub
#End Region

#Region "DataChangedEvent"

		Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

		''' <summary>
		''' Forwards the original node and args unchanged, so subscribers see which child node
		''' changed, not the lane. The wiring comes from the WithEvents fields, so a field set to
		''' Nothing stops forwarding.
		''' </summary>
		Private Sub FireDataChanged(ByVal node As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _ID.DataChangedEvent, _Name.DataChangedEvent, _Description.DataChangedEvent, _Gradient.DataChangedEvent, _Width.DataChangedEvent, _ProportionThatTurn.DataChangedEvent, _TurningRadius.DataChangedEvent, _NearsideLane.DataChangedEvent, _SaturationFlow.DataChangedEvent, _Netcon.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
			RaiseEvent DataChangedEvent(node, args)
		End Sub
#End Region

#Region "Properties"
		''' <summary>
		''' These getters return the live node objects held by the lane, and callers edit the lane
		''' through them. After Dispose they return Nothing.
		''' </summary>
		<Core.CollectionItem(True, False)> Public ReadOnly Property UniqueID() As Framework.DataModel.Types.MetaUniqueID Implements Core.IUniquelyIdentified.UniqueID
			Get
				Return _ID
			End Get
		End Property

		<Core.CollectionItem(True, False)> Public ReadOnly Property Name() As Framework.DataModel.Types.MetaString Implements Core.INamedItem.Name, ILane.Name
			Get
				Return _Name
			End Get
		End Property

		<Core.CollectionItem(True, False)> Public ReadOnly Property Description() As Framework.DataModel.Types.MetaString Implements ILane.Description
			Get
				Return _Description
			End Get
		End Property

		<Core.CollectionItem(True, False)> Public ReadOnly Property Gradient() As DataTypes.IntNode Implements ILane.Gradient
			Get
				Return _Gradient
			End Get
		End Property

		<Core.CollectionItem(True, False)> Public ReadOnly Property Width() As DataTypes.DistanceNode Implements ILane.Width
			Get
				Return _Width
			End Get
		End Property

		<Core.CollectionItem(True, False)> Public ReadOnly Property ProportionThatTurn() As DataTypes.IntNode Implements ILane.ProportionThatTurn
			Get
				Return _ProportionThatTurn
			End Get
		End Property

		<Core.CollectionItem(True, False)> Public ReadOnly Property TurningRadius() As DataTypes.DistanceNode Implements ILane.TurningRadius
			Get
				Return _TurningRadius
			End Get
		End Property

		<Core.CollectionItem(True, False)> Public ReadOnly Property NearsideLane() As DataTypes.BoolDataItem Implements ILane.NearsideLane
			Get
				Return _NearsideLane
			End Get
		End Property

		<Core.CollectionItem(True, False)> Public ReadOnly Property SaturationFlow() As DataTypes.FlowPcuNode Implements ILane.SaturationFlow
			Get
				Return _SaturationFlow
			End Get
		End Property

		''' <summary>
		''' This exposes Netcon through ILane as IMovementSettings. The public Netcon property
		''' returns the same object typed as LinkLaneNetcon.
		''' </summary>
		Private ReadOnly Property ILane_Netcon() As IMovementSettings Implements ILane.Netcon
			Get
				' Returns the same object as the public Netcon property, typed for the ILane
				' interface.
				Return _Netcon
			End Get
		End Property

		''' <summary>
		''' Gives callers inside this model the concrete LinkLaneNetcon type, which ILane exposes
		''' only as IMovementSettings.
		''' </summary>
		<Core.CollectionItem(True, False)> Public ReadOnly Property Netcon() As LinkLaneNetcon
			Get
				Return _Netcon
			End Get
		End Property

		<Core.CollectionItem(True, False)> Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem Implements ILane.AnalysisSetDataGroup
			Get
				Return _AnalysisSetDataGroup
			End Get
		End Property

#End Region

	End Class
End Namespace
