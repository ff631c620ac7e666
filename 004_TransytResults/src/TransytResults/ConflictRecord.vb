' Holds one walk-on-red conflict result as a set of typed field objects owned by the record, and
' moves it between three forms: an XmlNode read through WriteXml, a text stream written through
' WriteText, and a copy under another parent built by Merge. Each field is created in a
' constructor, and its change event is relayed outward through DataChangedEvent, so a listener on
' the record hears every field change. Merge relies on the cloning constructor to build the fields
' and on AddChild to fill their values, so both must list the same fields. After Dispose every
' field reference is Nothing, so calling any other member on a disposed record fails.
Option Strict

Imports System.Xml

Imports Framework.DataModel

Imports Core
Imports Utilities
Imports DataTypes

Imports SchemaModel

Namespace TransytResults
	''' <summary>
	''' One conflict record held under a FeederPathSegmentWalkOnRedData parent. Its schema is the parent schema's
	''' "Conflict" child, and every field is created with this record as owner.
	''' </summary>
	Public Class ConflictRecord
		Implements IDisposable
		Implements IModelObject
		Implements IHasIndex
		Implements IMembershipItem
		Implements IWalkOnRedConflict


#Region "Private Members"

		Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

		''' <summary>
		''' Cleared on dispose, so Parent returns Nothing afterwards.
		''' </summary>
		Private m_Parent As FeederPathSegmentWalkOnRedData
		''' <summary>
		''' Set once in either constructor: looked up from the parent's schema in the normal path,
		''' or taken from the record being cloned.
		''' </summary>
		Private ReadOnly m_Schema As SchemaElement
		Private m_InCollection As Boolean = False

#End Region ' Private Members

#Region "Attribute Data Items"

		Public ReadOnly Property Parent() As FeederPathSegmentWalkOnRedData
			Get
				Return m_Parent
			End Get
		End Property
		Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
			Get
				Return Parent
			End Get
		End Property
		Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
			Get
				Return m_Schema
			End Get
		End Property
		''' <summary>
		''' Only stored here; nothing in this class reads the flag, so its meaning comes from
		''' whichever collection sets it.
		''' </summary>
		Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
			Get
				Return m_InCollection
			End Get
			Set(ByVal value As Boolean)
				m_InCollection = value
			End Set
		End Property

		Private WithEvents _AttIndex As ResultIntField
		<CollectionItem(True, False)> _
		Public ReadOnly Property Index() As ResultIntField Implements IHasIndex.Index
			Get
				Return _AttIndex
			End Get
		End Property

		Private WithEvents _Description As Types.MetaString
		<CollectionItem(True, False)> _
		Public ReadOnly Property Description() As Types.MetaString Implements IWalkOnRedConflict.Description
			Get
				Return _Description
			End Get
		End Property

		Private WithEvents _ControllingType As ControllingTypeSetting
		<CollectionItem(True, False)> _
		Public ReadOnly Property ControllingType() As ControllingTypeSetting Implements IWalkOnRedConflict.ControllingType
			Get
				Return _ControllingType
			End Get
		End Property

		Private WithEvents _ControllingLink As Types.MetaString
		<CollectionItem(True, False)> _
		Public ReadOnly Property ControllingLink() As Types.MetaString Implements IWalkOnRedConflict.ControllingLink
			Get
				Return _ControllingLink
			End Get
		End Property

		Private WithEvents _ControllingTrafficStream As Types.MetaString
		<CollectionItem(True, False)> _
		Public ReadOnly Property ControllingTrafficStream() As Types.MetaString Implements IWalkOnRedConflict.ControllingTrafficStream
			Get
				Return _ControllingTrafficStream
			End Get
		End Property

		Private WithEvents _PedestrianTrafficDirection As FirstVehicleDirectionSetting
		<CollectionItem(True, False)> _
		Public ReadOnly Property PedestrianTrafficDirection() As FirstVehicleDirectionSetting Implements IWalkOnRedConflict.PedestrianTrafficDirection
			Get
				Return _PedestrianTrafficDirection
			End Get
		End Property

		Private WithEvents _VehicleSaturationFlow As FlowPcuNode
		<CollectionItem(True, False)> _
		Public ReadOnly Property VehicleSaturationFlow() As FlowPcuNode Implements IWalkOnRedConflict.VehicleSaturationFlow
			Get
				Return _VehicleSaturationFlow
			End Get
		End Property

		Private WithEvents _VehicleClearanceTime As DoubleField
		<CollectionItem(True, False)> _
		Public ReadOnly Property VehicleClearanceTime() As DoubleField Implements IWalkOnRedConflict.VehicleClearanceTime
			Get
				Return _VehicleClearanceTime
			End Get
		End Property

		''' <summary>
		''' Unlike the other items this group is not part of IWalkOnRedConflict, and it is copied
		''' with AddChild rather than CopyFrom.
		''' </summary>
		Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
		<CollectionItem(True, False)> _
		Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem
			Get
				Return _AnalysisSetDataGroup
			End Get
		End Property

#End Region ' Attribute Data Items

#Region "Construction"

		''' <summary>
		''' Default path: builds the record and initializes its value fields.
		''' </summary>
		Public Sub New(ByVal parentIn As FeederPathSegmentWalkOnRedData)
			Me.New(parentIn, True)
		End Sub
		''' <summary>
		''' Each string name given to a field is the same name WriteXml looks up and WriteText
		''' writes. m_Parent must be set before the schema lookup because the lookup goes through
		''' the parent, so a Nothing parentIn throws there.
		''' </summary>
		Public Sub New(ByVal parentIn As FeederPathSegmentWalkOnRedData, ByVal SetDefaults As Boolean)

			' parent constructor variables
			m_Parent = parentIn
			m_Schema = m_Parent.Schema.Children("Conflict")

			' attribute variables and objects
			Me._AttIndex = New ResultIntField(Me, "Index")
			Me._Description = New Types.MetaString(Me, "Description")
			Me._ControllingType = New ControllingTypeSetting(Me, "ControllingType")
			Me._ControllingLink = New Types.MetaString(Me, "ControllingLink")
			Me._ControllingTrafficStream = New Types.MetaString(Me, "ControllingTrafficStream")
			Me._PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, "PedestrianTrafficDirection")
			Me._VehicleSaturationFlow = New FlowPcuNode(Me, "VehicleSaturationFlow")
			Me._VehicleClearanceTime = New DoubleField(Me, "VehicleClearanceTime")
			Me._AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

			' attribute defaults
			If SetDefaults Then
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingType)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingLink)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingTrafficStream)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianTrafficDirection)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleSaturationFlow)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleClearanceTime)
			End If

		End Sub
		''' <summary>
		''' Cloning constructor: builds empty fields from the source record's field schemas instead
		''' of looking them up under the new parent, so the new parent's schema is never consulted.
		''' Values are not copied here; Merge fills them with AddChild afterwards.
		''' </summary>
		Public Sub New(ByVal parentIn As FeederPathSegmentWalkOnRedData, ByVal itemToClone As ConflictRecord)

			' parent constructor variables
			m_Parent = parentIn
			Me.m_Schema = itemToClone.Schema

			' attribute variables and objects
			Me._AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
			Me._Description = New Types.MetaString(Me, itemToClone._Description.Schema)
			Me._ControllingType = New ControllingTypeSetting(Me, itemToClone._ControllingType.Schema)
			Me._ControllingLink = New Types.MetaString(Me, itemToClone._ControllingLink.Schema)
			Me._ControllingTrafficStream = New Types.MetaString(Me, itemToClone._ControllingTrafficStream.Schema)
			Me._PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, itemToClone._PedestrianTrafficDirection.Schema)
			Me._VehicleSaturationFlow = New FlowPcuNode(Me, itemToClone._VehicleSaturationFlow.Schema)
			Me._VehicleClearanceTime = New DoubleField(Me, itemToClone._VehicleClearanceTime.Schema)
			Me._AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

		End Sub

#End Region ' Construction

#Region "IDisposable Implementation"

		Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
			Get
				Return Me.m_IsDisposed
			End Get
		End Property
		''' <summary>
		''' Each field is disposed before its reference is dropped. m_IsDisposed is set even when
		''' bDisposing is False, and a second call does nothing because the outer test skips the
		''' body.
		''' </summary>
		Protected Overridable Sub Dispose(ByVal bDisposing As Boolean)
			If Not m_IsDisposed Then
				If bDisposing Then

					' data item disposal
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

					' parent disposal
					m_Parent = Nothing

				End If
			End If
			m_IsDisposed = True
		End Sub
		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

		Private m_IsDisposed As Boolean = False

#End Region ' IDisposable Implementation

#Region "Copy To"

		''' <summary>
		''' Builds the copy in two steps, structure under the new parent first, then values from
		''' this record. parentIn must be a FeederPathSegmentWalkOnRedData, or DirectCast throws
		''' InvalidCastException.
		''' </summary>
		Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
			Dim newParent As FeederPathSegmentWalkOnRedData = DirectCast(parentIn, FeederPathSegmentWalkOnRedData)
			Dim newClone As New ConflictRecord(newParent, Me)
			newClone.AddChild(Me)
			Return newClone
		End Function
		''' <summary>
		''' Copies values, not structure: objectIn must be a ConflictRecord, and each field of this
		''' record is overwritten from the matching field of objectIn. Parent, schema and the
		''' IsInCollection flag are left as they are.
		''' </summary>
		Public Sub AddChild(ByVal objectIn As IHierarchyNode) Implements IHierarchyNode.AddChild
			Dim typedObjectIn As ConflictRecord = DirectCast(objectIn, ConflictRecord)

			_AttIndex.CopyFrom(typedObjectIn._AttIndex)
			_Description.CopyFrom(typedObjectIn._Description)
			_ControllingType.CopyFrom(typedObjectIn._ControllingType)
			_ControllingLink.CopyFrom(typedObjectIn._ControllingLink)
			_ControllingTrafficStream.CopyFrom(typedObjectIn._ControllingTrafficStream)
			_PedestrianTrafficDirection.CopyFrom(typedObjectIn._PedestrianTrafficDirection)
			_VehicleSaturationFlow.CopyFrom(typedObjectIn._VehicleSaturationFlow)
			_VehicleClearanceTime.CopyFrom(typedObjectIn._VehicleClearanceTime)
			' The group is copied through its own AddChild, so it follows that item's merge rules
			' rather than a plain value copy.
			_AnalysisSetDataGroup.AddChild(typedObjectIn._AnalysisSetDataGroup)

		End Sub

#End Region ' Copy To

#Region "Reading Data"

		''' <summary>
		''' Loads values from the XML node into the existing fields. Each missing node is skipped,
		''' so its field keeps its current value; for example a node holding only Index="3" and a
		''' Description element changes those two and leaves the other seven as they were.
		''' </summary>
		Public Sub WriteXml(ByVal nodeIn As System.Xml.XmlNode) Implements IModelObject.WriteXml

			Dim attIndex As XmlNode = nodeIn.SelectSingleNode("@" + "Index")
			If (attIndex IsNot Nothing) Then
				_AttIndex.LoadFromXml(attIndex)
			End If
			' Fields are read with LoadFromXml or ReadXml according to their type: the MetaString
			' and group items use ReadXml, the setting and numeric fields use LoadFromXml.
			Dim elem_Description As XmlNode = nodeIn.SelectSingleNode("Description")
			If (elem_Description IsNot Nothing) Then
				_Description.ReadXml(elem_Description)
			End If
			Dim elem_ControllingType As XmlNode = nodeIn.SelectSingleNode("ControllingType")
			If (elem_ControllingType IsNot Nothing) Then
				_ControllingType.LoadFromXml(elem_ControllingType)
			End If
			Dim elem_ControllingLink As XmlNode = nodeIn.SelectSingleNode("ControllingLink")
			If (elem_ControllingLink IsNot Nothing) Then
				_ControllingLink.ReadXml(elem_ControllingLink)
			End If
			Dim elem_ControllingTrafficStream As XmlNode = nodeIn.SelectSingleNode("ControllingTrafficStream")
			If (elem_ControllingTrafficStream IsNot Nothing) Then
				_ControllingTrafficStream.ReadXml(elem_ControllingTrafficStream)
			End If
			Dim elem_PedestrianTrafficDirection As XmlNode = nodeIn.SelectSingleNode("PedestrianTrafficDirection")
			If (elem_PedestrianTrafficDirection IsNot Nothing) Then
				_PedestrianTrafficDirection.LoadFromXml(elem_PedestrianTrafficDirection)
			End If
			Dim elem_VehicleSaturationFlow As XmlNode = nodeIn.SelectSingleNode("VehicleSaturationFlow")
			If (elem_VehicleSaturationFlow IsNot Nothing) Then
				_VehicleSaturationFlow.LoadFromXml(elem_VehicleSaturationFlow)
			End If
			Dim elem_VehicleClearanceTime As XmlNode = nodeIn.SelectSingleNode("VehicleClearanceTime")
			If (elem_VehicleClearanceTime IsNot Nothing) Then
				_VehicleClearanceTime.LoadFromXml(elem_VehicleClearanceTime)
			End If
			Dim elem_AnalysisSetDataGroup As XmlNode = nodeIn.SelectSingleNode("AnalysisSetDataGroup")
			If (elem_AnalysisSetDataGroup IsNot Nothing) Then
				_AnalysisSetDataGroup.ReadXml(elem_AnalysisSetDataGroup)
			End If

		End Sub

#End Region ' Reading Data

#Region "Writing Data"

		Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText

			' When the schema is not permitted the whole element, start tag included, is left out
			' rather than written empty.
			If (PermittedTrafficChecker.IsSchemaPermitted(Me, Schema)) Then
				writer.Write("<Conflict")

				writer.Write(" " + "Index" + "=""" + _AttIndex.ToXmlValue() + """")

				writer.WriteLine(">")

				' An empty value string gives a self-closing element, so an empty Description is
				' written as <Description/> and a value abc as <Description>abc</Description>;
				' either form is found again by the matching SelectSingleNode in WriteXml.
				Dim elementValue As String
				elementValue = _Description.GetXmlText()
				If (elementValue = "") Then
					writer.Write("<Description/>")
				Else
					writer.Write("<Description>" + elementValue + "</Description>")
				End If
				elementValue = _ControllingType.SaveToXml()
				If (elementValue = "") Then
					writer.Write("<ControllingType/>")
				Else
					writer.Write("<ControllingType>" + elementValue + "</ControllingType>")
				End If
				elementValue = _ControllingLink.GetXmlText()
				If (elementValue = "") Then
					writer.Write("<ControllingLink/>")
				Else
					writer.Write("<ControllingLink>" + elementValue + "</ControllingLink>")
				End If
				elementValue = _ControllingTrafficStream.GetXmlText()
				If (elementValue = "") Then
					writer.Write("<ControllingTrafficStream/>")
				Else
					writer.Write("<ControllingTrafficStream>" + elementValue + "</ControllingTrafficStream>")
				End If
				elementValue = _PedestrianTrafficDirection.SaveToXml()
				If (elementValue = "") Then
					writer.Write("<PedestrianTrafficDirection/>")
				Else
					writer.Write("<PedestrianTrafficDirection>" + elementValue + "</PedestrianTrafficDirection>")
				End If
				elementValue = _VehicleSaturationFlow.ToXmlValue()
				If (elementValue = "") Then
					writer.Write("<VehicleSaturationFlow/>")
				Else
					writer.Write("<VehicleSaturationFlow>" + elementValue + "</VehicleSaturationFlow>")
				End If
				elementValue = _VehicleClearanceTime.ToXmlValue()
				If (elementValue = "") Then
					writer.Write("<VehicleClearanceTime/>")
				Else
					writer.Write("<VehicleClearanceTime>" + elementValue + "</VehicleClearanceTime>")
				End If
				elementValue = _AnalysisSetDataGroup.GetXmlText()
				If (elementValue = "") Then
					writer.Write("<AnalysisSetDataGroup/>")
				Else
					writer.Write("<AnalysisSetDataGroup>" + elementValue + "</AnalysisSetDataGroup>")
				End If

				writer.WriteLine("</Conflict>")
			End If

		End Sub

#End Region ' Writing Data

#Region "Events"

		''' <summary>
		''' Forwards the field's own sender and arguments, so listeners see which field changed
		''' rather than this record.
		''' </summary>
		Private Sub DataItem_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Description.DataChangedEvent, _ControllingType.DataChangedEvent, _ControllingLink.DataChangedEvent, _ControllingTrafficStream.DataChangedEvent, _PedestrianTrafficDirection.DataChangedEvent, _VehicleSaturationFlow.DataChangedEvent, _VehicleClearanceTime.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
			RaiseEvent DataChangedEvent(sender, e)
		End Sub

#End Region ' Events

	End Class ' ConflictRecord
End Namespace
