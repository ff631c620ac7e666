' Holds one walk-on-red conflict record under a LinkWalkOnRedData parent, as nine data fields that
' each take this item as their owner. The constructors create the fields, either from names with
' optional defaults or from the schemas of an existing item; Merge pairs the second constructor
' with AddChild to clone the item under another parent. WriteXml loads values from an XML node,
' and WriteText streams the same values back out as a Conflict element, but only when the schema
' is permitted. A change in any field comes back through OnDataChanged and is raised again as this
' item's own DataChangedEvent, and Dispose releases every field and drops the parent.
Imports System.Xml

Namespace TransytResults
Public Class LinkWalkOnRedConflict
	Implements IDisposable
	Implements Core.IModelObject
	Implements Framework.DataModel.IHasIndex
	Implements Core.IMembershipItem
	Implements IWalkOnRedConflict


#Region "Core.IMembershipItem implementation"

	''' <summary>
	''' OnDataChanged raises this event again with the original sender and arguments, so one
	''' listener on this item sees changes to any of its nine fields.
	''' </summary>
	Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

	''' <summary>
	''' Assigned only by the constructors and reset to Nothing by Dispose.
	''' </summary>
	Public ReadOnly Property Parent() As LinkWalkOnRedData
		Get
			Return _Parent
		End Get
	End Property
	Private _Parent As LinkWalkOnRedData

	''' <summary>
	''' Gives the interface the same parent typed as IModelObject, while callers of the class use
	''' the strongly typed Parent.
	''' </summary>
	Private ReadOnly Property HierarchyParent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
		Get
			Return _Parent
		End Get
	End Property

	''' <summary>
	''' Taken from the parent's "Conflict" child schema, or shared with the item being cloned;
	''' WriteText checks it before writing anything.
	''' </summary>
	Private ReadOnly _Schema As SchemaModel.SchemaElement
	Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
		Get
			Return _Schema
		End Get
	End Property

	''' <summary>
	''' Only stored here; this class never reads the flag itself.
	''' </summary>
	Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
		Set(value As Boolean)
			m_IsInCollection = value
		End Set
		Get
			Return m_IsInCollection
		End Get
	End Property
	Private m_IsInCollection As Boolean = False

	''' <summary>
	''' Every field is declared WithEvents so the Handles clause on OnDataChanged can attach to it;
	''' setting a field to Nothing, as Dispose does, detaches the handler.
	''' </summary>
	Private WithEvents _AttIndex As DataTypes.ResultIntField
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
		Get
			Return _AttIndex
		End Get
	End Property

	Private WithEvents _Description As Framework.DataModel.Types.MetaString
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property Description() As Framework.DataModel.Types.MetaString Implements IWalkOnRedConflict.Description
		Get
			Return _Description
		End Get
	End Property

	Private WithEvents _ControllingType As ControllingTypeSetting
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property ControllingType() As ControllingTypeSetting Implements IWalkOnRedConflict.ControllingType
		Get
			Return _ControllingType
		End Get
	End Property

	Private WithEvents _ControllingLink As Framework.DataModel.Types.MetaString
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property ControllingLink() As Framework.DataModel.Types.MetaString Implements IWalkOnRedConflict.ControllingLink
		Get
			Return _ControllingLink
		End Get
	End Property

	Private WithEvents _ControllingTrafficStream As Framework.DataModel.Types.MetaString
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property ControllingTrafficStream() As Framework.DataModel.Types.MetaString Implements IWalkOnRedConflict.ControllingTrafficStream
		Get
			Return _ControllingTrafficStream
		End Get
	End Property

	Private WithEvents _PedestrianTrafficDirection As FirstVehicleDirectionSetting
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property PedestrianTrafficDirection() As FirstVehicleDirectionSetting Implements IWalkOnRedConflict.PedestrianTrafficDirection
		Get
			Return _PedestrianTrafficDirection
		End Get
	End Property

	Private WithEvents _VehicleSaturationFlow As DataTypes.FlowPcuNode
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property VehicleSaturationFlow() As DataTypes.FlowPcuNode Implements IWalkOnRedConflict.VehicleSaturationFlow
		Get
			Return _VehicleSaturationFlow
		End Get
	End Property

	Private WithEvents _VehicleClearanceTime As DataTypes.DoubleField
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property VehicleClearanceTime() As DataTypes.DoubleField Implements IWalkOnRedConflict.VehicleClearanceTime
		Get
			Return _VehicleClearanceTime
		End Get
	End Property

	''' <summary>
	''' Unlike the other fields, it is not part of IWalkOnRedConflict, gets no default in the
	''' constructor and is copied with AddChild rather than CopyFrom.
	''' </summary>
	Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem
		Get
			Return _AnalysisSetDataGroup
		End Get
	End Property

#End Region

	''' <summary>
	''' Delegates with SetDefaults True, so every field except AnalysisSetDataGroup gets its initial
	''' value.
	''' </summary>
	Public Sub New(parentIn As LinkWalkOnRedData)
		Me.New(parentIn, True)
	End Sub

	''' <summary>
	''' With SetDefaults False the fields keep whatever their own constructors gave them, ready for
	''' values loaded later through WriteXml or AddChild.
	''' </summary>
	Public Sub New(parentIn As LinkWalkOnRedData, SetDefaults As Boolean)

		' Set the parent object.
		_Parent = parentIn

		' Get the schema.
		_Schema = _Parent.Schema.Children("Conflict")

		' Create the attributes and children.
		_AttIndex = New DataTypes.ResultIntField(Me, "Index")
		' Each field gets this item as owner and its name; the clone constructor passes the source
		' field's schema instead of a name.
		_Description = New Framework.DataModel.Types.MetaString(Me, "Description")
		_ControllingType = New ControllingTypeSetting(Me, "ControllingType")
		_ControllingLink = New Framework.DataModel.Types.MetaString(Me, "ControllingLink")
		_ControllingTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingTrafficStream")
		_PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, "PedestrianTrafficDirection")
		_VehicleSaturationFlow = New DataTypes.FlowPcuNode(Me, "VehicleSaturationFlow")
		_VehicleClearanceTime = New DataTypes.DoubleField(Me, "VehicleClearanceTime")
		_AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")

		' Set the defaults.
		If SetDefaults Then
			' Eight fields are initialised here; _AnalysisSetDataGroup is left as created.
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingType)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingLink)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingTrafficStream)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianTrafficDirection)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleSaturationFlow)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleClearanceTime)
		End If

	End Sub

	''' <summary>
	''' Builds empty fields that share the source item's schemas but copies no values; Merge calls
	''' AddChild afterwards to fill them. The new parent may differ from the source's parent.
	''' </summary>
	Public Sub New(parentIn As LinkWalkOnRedData, itemToClone As LinkWalkOnRedConflict)

		' Set the parent object.
		_Parent = parentIn

		' Get the schema.
		_Schema = itemToClone.Schema

		' Create the attributes and children.
		_AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
		_Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
		_ControllingType = New ControllingTypeSetting(Me, itemToClone._ControllingType.Schema)
		_ControllingLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingLink.Schema)
		_ControllingTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingTrafficStream.Schema)
		_PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, itemToClone._PedestrianTrafficDirection.Schema)
		_VehicleSaturationFlow = New DataTypes.FlowPcuNode(Me, itemToClone._VehicleSaturationFlow.Schema)
		_VehicleClearanceTime = New DataTypes.DoubleField(Me, itemToClone._VehicleClearanceTime.Schema)
		_AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

	End Sub

#Region "Dispose."

	''' <summary>
	''' True once either Dispose overload has run.
	''' </summary>
	Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
		Get
			Return m_Disposed
		End Get
	End Property
	Private m_Disposed As Boolean

	''' <summary>
	''' With disposing True each field is disposed and released, and the parent link is dropped; a
	''' second call finds m_Disposed already set and touches nothing.
	''' </summary>
	Protected Overridable Overloads Sub Dispose(disposing As Boolean)
		If Not m_Disposed Then
			If disposing Then

				_AttIndex.Dispose()
				_AttIndex = Nothing

				_Description.Dispose()
				_Description = Nothing

				_ControllingType.Dispose()
				_ControllingType = Nothing

				_ControllingLink.Dispose()
				_ControllingLink = Nothing

				_ControllingTrafficStream.Dispose()
				_ControllingTrafficStream = Nothing

				_PedestrianTrafficDirection.Dispose()
				_PedestrianTrafficDirection = Nothing

				_VehicleSaturationFlow.Dispose()
				_VehicleSaturationFlow = Nothing

				_VehicleClearanceTime.Dispose()
				_VehicleClearanceTime = Nothing

				_AnalysisSetDataGroup.Dispose()
				_AnalysisSetDataGroup = Nothing

				_Parent = Nothing
			End If

		End If
		' Set outside the If, so a call with disposing False also marks the item disposed without
		' releasing its fields.
		m_Disposed = True
	End Sub

	''' <summary>
	''' Runs the full release path, then stops the runtime from finalizing this object.
	''' </summary>
	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		'  Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

#End Region

#Region "Copy Function - Creates a clone of this object."

	''' <summary>
	''' Throws InvalidCastException if parentObject is not a LinkWalkOnRedData.
	''' </summary>
	Public Function Merge(parentObject As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge

		' Create the new object.
		Dim objCopy As New LinkWalkOnRedConflict(CType(parentObject, LinkWalkOnRedData), Me)

		' Copy the data to the new object.
		objCopy.AddChild(Me)

		' Return the new object.
		Return objCopy

	End Function

	''' <summary>
	''' The argument must be a LinkWalkOnRedConflict or the cast throws. The values are copied into this
	''' item's existing fields, so the constructor must have created them first.
	''' </summary>
	Public Sub AddChild(objectToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

		' Fields are read directly from the other instance, which is allowed because both are the
		' same class.
		Dim itemToClone As LinkWalkOnRedConflict = CType(objectToCopy, LinkWalkOnRedConflict)

		' Each value field copies from its counterpart in the same order as the constructors
		' create them, so both items must already have all nine fields.
		_AttIndex.CopyFrom(itemToClone._AttIndex)
		_Description.CopyFrom(itemToClone._Description)
		_ControllingType.CopyFrom(itemToClone._ControllingType)
		_ControllingLink.CopyFrom(itemToClone._ControllingLink)
		_ControllingTrafficStream.CopyFrom(itemToClone._ControllingTrafficStream)
		_PedestrianTrafficDirection.CopyFrom(itemToClone._PedestrianTrafficDirection)
		_VehicleSaturationFlow.CopyFrom(itemToClone._VehicleSaturationFlow)
		_VehicleClearanceTime.CopyFrom(itemToClone._VehicleClearanceTime)
		' The data group is copied through its own AddChild, matching how this class copies
		' itself.
		_AnalysisSetDataGroup.AddChild(itemToClone._AnalysisSetDataGroup)

	End Sub

#End Region

#Region "Read Function - Set the properties using data from the XML document."

	''' <summary>
	''' Despite its name this method reads: each value is located with XPath relative to xmlNode,
	''' and a missing node leaves that field unchanged. For example, &lt;Conflict
	''' Index="3"&gt;&lt;Description&gt;A&lt;/Description&gt;&lt;/Conflict&gt; sets only Index and
	''' Description.
	''' </summary>
	Public Sub WriteXml(xmlNode As XmlNode) Implements Core.IModelObject.WriteXml

		Dim nodeX As XmlNode

		' Index is read as an attribute, matching the attribute WriteText writes; all other values
		' are child elements.
		nodeX = xmlNode.SelectSingleNode("@Index")
		If nodeX IsNot Nothing Then _AttIndex.LoadFromXml(nodeX)

		' MetaString fields and the data group load through ReadXml, while the other typed fields
		' use LoadFromXml.
		nodeX = xmlNode.SelectSingleNode("Description")
		If nodeX IsNot Nothing Then _Description.ReadXml(nodeX)

		nodeX = xmlNode.SelectSingleNode("ControllingType")
		If nodeX IsNot Nothing Then _ControllingType.LoadFromXml(nodeX)

		nodeX = xmlNode.SelectSingleNode("ControllingLink")
		If nodeX IsNot Nothing Then _ControllingLink.ReadXml(nodeX)

		nodeX = xmlNode.SelectSingleNode("ControllingTrafficStream")
		If nodeX IsNot Nothing Then _ControllingTrafficStream.ReadXml(nodeX)

		nodeX = xmlNode.SelectSingleNode("PedestrianTrafficDirection")
		If nodeX IsNot Nothing Then _PedestrianTrafficDirection.LoadFromXml(nodeX)

		nodeX = xmlNode.SelectSingleNode("VehicleSaturationFlow")
		If nodeX IsNot Nothing Then _VehicleSaturationFlow.LoadFromXml(nodeX)

		nodeX = xmlNode.SelectSingleNode("VehicleClearanceTime")
		If nodeX IsNot Nothing Then _VehicleClearanceTime.LoadFromXml(nodeX)

		nodeX = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
		If nodeX IsNot Nothing Then _AnalysisSetDataGroup.ReadXml(nodeX)

	End Sub

#End Region

#Region "Write Function - Writes the properties to the XML file."

	''' <summary>
	''' Writes nothing at all when PermittedTrafficChecker rejects this item's schema; otherwise it
	''' writes one Conflict element with the children in the same order WriteXml reads them.
	''' </summary>
	Public Sub WriteText(streamWriter As IO.StreamWriter) Implements Core.IModelObject.WriteText

		If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then

			streamWriter.Write("<Conflict")

			' The attribute is written even when ToXmlValue returns an empty string, giving
			' Index="".
			streamWriter.Write(" Index=""" & _AttIndex.ToXmlValue() & """")

			streamWriter.WriteLine(">")

			Dim strValue As String

			strValue = _Description.GetXmlText()
			' An empty value still produces an empty element such as <Description/>, so every
			' child element always appears in the output.
			If strValue = "" Then
				streamWriter.Write("<Description/>")
			Else
				streamWriter.Write("<Description>" & strValue & "</Description>")
			End If

			' The two setting fields are cast to StringNodeBase to reach SaveToXml; the cast
			' throws at run time if a setting type is not one.
			strValue = CType(_ControllingType, DataTypes.StringNodeBase).SaveToXml()
			If strValue = "" Then
				streamWriter.Write("<ControllingType/>")
			Else
				streamWriter.Write("<ControllingType>" & strValue & "</ControllingType>")
			End If

			strValue = _ControllingLink.GetXmlText()
			If strValue = "" Then
				streamWriter.Write("<ControllingLink/>")
			Else
				streamWriter.Write("<ControllingLink>" & strValue & "</ControllingLink>")
			End If

			strValue = _ControllingTrafficStream.GetXmlText()
			If strValue = "" Then
				streamWriter.Write("<ControllingTrafficStream/>")
			Else
				streamWriter.Write("<ControllingTrafficStream>" & strValue & "</ControllingTrafficStream>")
			End If

			strValue = CType(_PedestrianTrafficDirection, DataTypes.StringNodeBase).SaveToXml()
			If strValue = "" Then
				streamWriter.Write("<PedestrianTrafficDirection/>")
			Else
				streamWriter.Write("<PedestrianTrafficDirection>" & strValue & "</PedestrianTrafficDirection>")
			End If

			' The two numeric fields format themselves through ToXmlValue, as Index does.
			strValue = _VehicleSaturationFlow.ToXmlValue()
			If strValue = "" Then
				streamWriter.Write("<VehicleSaturationFlow/>")
			Else
				streamWriter.Write("<VehicleSaturationFlow>" & strValue & "</VehicleSaturationFlow>")
			End If

			strValue = _VehicleClearanceTime.ToXmlValue()
			If strValue = "" Then
				streamWriter.Write("<VehicleClearanceTime/>")
			Else
				streamWriter.Write("<VehicleClearanceTime>" & strValue & "</VehicleClearanceTime>")
			End If

			strValue = _AnalysisSetDataGroup.GetXmlText()
			If strValue = "" Then
				streamWriter.Write("<AnalysisSetDataGroup/>")
			Else
				streamWriter.Write("<AnalysisSetDataGroup>" & strValue & "</AnalysisSetDataGroup>")
			End If

			' The child elements are written without line breaks, so each conflict takes two
			' lines: the opening tag, then all children followed by the closing tag.
			streamWriter.WriteLine("</Conflict>")

		End If

	End Sub

#End Region

	''' <summary>
	''' Single handler for all nine fields' change events; it adds nothing to the arguments, so
	''' listeners can tell which field changed only from sender.
	''' </summary>
	Private Sub OnDataChanged(sender As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Description.DataChangedEvent, _ControllingType.DataChangedEvent, _ControllingLink.DataChangedEvent, _ControllingTrafficStream.DataChangedEvent, _PedestrianTrafficDirection.DataChangedEvent, _VehicleSaturationFlow.DataChangedEvent, _VehicleClearanceTime.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
		RaiseEvent DataChangedEvent(sender, e)
	End Sub

End Class

End Namespace
