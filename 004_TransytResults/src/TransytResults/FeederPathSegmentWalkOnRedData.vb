' Holds the walk-on-red pedestrian crossing data that belongs to one FeederPathSegment: nine value
' nodes, a collection of ConflictRecord children and a demand set node, each created with this
' object as owner. The constructors either build fresh nodes bound by name to the "WalkOnRedData"
' schema under the parent, optionally with defaults, or build empty nodes that reuse another
' instance's schemas. Merge pairs the cloning constructor with AddChild to give a deep copy under
' a new parent. WriteXml loads values from an XmlNode, and WriteText emits them as XML text in the
' same element order, but only when the schema is permitted. Change events from every child are
' re-raised as this object's DataChangedEvent, and Dispose tears down all children and drops the
' parent reference.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes

Namespace TransytResults

''' <summary>
''' Container for Walk on Red Data for a node
''' </summary>
Public Class FeederPathSegmentWalkOnRedData
	Implements IDisposable, IModelObject, IConflictOwner

	''' <summary>
	''' Set once by a constructor and cleared in Dispose, so both Parent and the
	''' IHierarchyNode.Parent view return Nothing after disposal.
	''' </summary>
	Private _parent As FeederPathSegment

	''' <summary>
	''' Parent of this object
	''' </summary>
	Public ReadOnly Property Parent As FeederPathSegment
		Get
			Return _parent
		End Get
	End Property

	''' <summary>
	''' Explicit private implementation exposes the same parent to IHierarchyNode as an
	''' IModelObject, while the public Parent property stays typed as FeederPathSegment.
	''' </summary>
	Private ReadOnly Property HierarchyParent As IModelObject Implements IHierarchyNode.Parent
		Get
			Return _parent
		End Get
	End Property

	''' <summary>Record the schema for this class</summary>
	Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema

	''' <summary>Pedestrian Traffic Direction</summary>
	Private WithEvents _PedestrianTrafficDirection As FirstVehicleDirectionSetting
	''' <summary>
	''' The backing fields are declared WithEvents so ChangedEventHandler can subscribe through its
	''' Handles clause; assigning Nothing to a field in Dispose also detaches that handler.
	''' </summary>
	<CollectionItem(True, False)>
	Public ReadOnly Property PedestrianTrafficDirection As FirstVehicleDirectionSetting Implements IConflictOwner.PedestrianTrafficDirection
		Get
			Return _PedestrianTrafficDirection
		End Get
	End Property

	''' <summary>Look Direction</summary>
	Private WithEvents _PedestrianLookDirection As PedestrianLookSetting
	<CollectionItem(True, False)>
	Public ReadOnly Property PedestrianLookDirection As PedestrianLookSetting Implements IConflictOwner.PedestrianLookDirection
		Get
			Return _PedestrianLookDirection
		End Get
	End Property

	''' <summary>Pedestrian Crossing Style</summary>
	Private WithEvents _PedestrianCrossingStyle As PedestrianCrossingSetting
	<CollectionItem(True, False)>
	Public ReadOnly Property PedestrianCrossingStyle As PedestrianCrossingSetting Implements IConflictOwner.PedestrianCrossingStyle
		Get
			Return _PedestrianCrossingStyle
		End Get
	End Property

	''' <summary>Number Of Lanes</summary>
	Private WithEvents _NumberOfLanes As IntNode
	<CollectionItem(True, False)>
	Public ReadOnly Property NumberOfLanes As IntNode Implements IConflictOwner.NumberOfLanes
		Get
			Return _NumberOfLanes
		End Get
	End Property

	''' <summary>Crossing Width</summary>
	Private WithEvents _CrossingWidth As DistanceNode
	<CollectionItem(True, False)>
	Public ReadOnly Property CrossingWidth As DistanceNode Implements IConflictOwner.CrossingWidth
		Get
			Return _CrossingWidth
		End Get
	End Property

	''' <summary>Vehicle Bunching Scaling Factor</summary>
	Private WithEvents _VehicleBunchingScalingFactor As IntNode
	<CollectionItem(True, False)>
	Public ReadOnly Property VehicleBunchingScalingFactor As IntNode Implements IConflictOwner.VehicleBunchingScalingFactor
		Get
			Return _VehicleBunchingScalingFactor
		End Get
	End Property

	''' <summary>Pedestrian Under 18s</summary>
	Private WithEvents _PedestrianUnder18s As DoubleField
	<CollectionItem(True, False)>
	Public ReadOnly Property PedestrianUnder18s As DoubleField Implements IConflictOwner.PedestrianUnder18s
		Get
			Return _PedestrianUnder18s
		End Get
	End Property

	''' <summary>Pedestrian Over 60s</summary>
	Private WithEvents _PedestrianOver60 As DoubleField
	<CollectionItem(True, False)>
	Public ReadOnly Property PedestrianOver60 As DoubleField Implements IConflictOwner.PedestrianOver60
		Get
			Return _PedestrianOver60
		End Get
	End Property

	''' <summary>Pedestrian Impaired</summary>
	Private WithEvents _PedestrianImpaired As DoubleField
	<CollectionItem(True, False)>
	Public ReadOnly Property PedestrianImpaired As DoubleField Implements IConflictOwner.PedestrianImpaired
		Get
			Return _PedestrianImpaired
		End Get
	End Property

	''' <summary>Collection of child objects of type Conflicts</summary>
	Private WithEvents _Conflicts As DataCollection(Of ConflictRecord)
	''' <summary>
	''' IConflictOwner sees the conflicts as an ISchemaEnumerable of IWalkOnRedConflict, while the
	''' public Conflicts property returns the same DataCollection instance as an ISortableList, so
	''' edits through either view are visible through the other.
	''' </summary>
	Private ReadOnly Property ConflictOwner_Conflict As ISchemaEnumerable(Of IWalkOnRedConflict) Implements IConflictOwner.Conflict
		Get
			Return _Conflicts
		End Get
	End Property

	<CollectionItem(True, True)>
	Public ReadOnly Property Conflicts As ISortableList(Of ConflictRecord)
		Get
			Return _Conflicts
		End Get
	End Property

	''' <summary>Demand Set Data</summary>
	Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
	<CollectionItem(True, False)>
	Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode
		Get
			Return _DemandSetDataGroup
		End Get
	End Property

	''' <summary>
	''' Delegates with SetDefaults True, so data built this way starts with one default conflict and
	''' initialised field values.
	''' </summary>
	Public Sub New(parentIn As FeederPathSegment)
		Me.New(parentIn, True)
	End Sub

	Public Sub New(parentIn As FeederPathSegment, SetDefaults As Boolean)
		_parent = parentIn

		' Parent must not be Nothing here, or reading Parent.Schema throws NullReferenceException;
		' the schema is the parent's child named "WalkOnRedData".
		Schema = Parent.Schema.Children("WalkOnRedData")

		' Each node is named with the same string that WriteXml looks up and WriteText emits, so
		' that a written element can be read back into the matching node.
		_PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, "PedestrianTrafficDirection")
		_PedestrianLookDirection = New PedestrianLookSetting(Me, "PedestrianLookDirection")
		_PedestrianCrossingStyle = New PedestrianCrossingSetting(Me, "PedestrianCrossingStyle")
		_NumberOfLanes = New IntNode(Me, "NumberOfLanes")
		_CrossingWidth = New DistanceNode(Me, "CrossingWidth")
		_VehicleBunchingScalingFactor = New IntNode(Me, "VehicleBunchingScalingFactor")
		_PedestrianUnder18s = New DoubleField(Me, "PedestrianUnder18s")
		_PedestrianOver60 = New DoubleField(Me, "PedestrianOver60")
		_PedestrianImpaired = New DoubleField(Me, "PedestrianImpaired")
		_Conflicts = New DataCollection(Of ConflictRecord)(Me, "Conflict")
		_DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

		' With SetDefaults False the conflict collection stays empty and the fields are not
		' initialised, for callers that fill the object from another source afterwards.
		If SetDefaults Then
			' The default ConflictRecord receives the same flag, which is always True inside this
			' branch.
			_Conflicts.Add(New ConflictRecord(Me, SetDefaults))

			' Only the nine value nodes are passed to InitializeFieldValue; the conflict
			' collection and the demand set node are not.
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianTrafficDirection)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianLookDirection)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianCrossingStyle)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_NumberOfLanes)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_CrossingWidth)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleBunchingScalingFactor)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianUnder18s)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianOver60)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianImpaired)
		End If
	End Sub

	''' <summary>
	''' Copies only each node's schema from itemToClone, not its values, and adds no conflicts;
	''' Merge calls AddChild afterwards to copy the data.
	''' </summary>
	Public Sub New(parentIn As FeederPathSegment, itemToClone As FeederPathSegmentWalkOnRedData)
		_parent = parentIn

		Schema = itemToClone.Schema

		_PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, itemToClone._PedestrianTrafficDirection.Schema)
		_PedestrianLookDirection = New PedestrianLookSetting(Me, itemToClone._PedestrianLookDirection.Schema)
		_PedestrianCrossingStyle = New PedestrianCrossingSetting(Me, itemToClone._PedestrianCrossingStyle.Schema)
		_NumberOfLanes = New IntNode(Me, itemToClone._NumberOfLanes.Schema)
		_CrossingWidth = New DistanceNode(Me, itemToClone._CrossingWidth.Schema)
		_VehicleBunchingScalingFactor = New IntNode(Me, itemToClone._VehicleBunchingScalingFactor.Schema)
		_PedestrianUnder18s = New DoubleField(Me, itemToClone._PedestrianUnder18s.Schema)
		_PedestrianOver60 = New DoubleField(Me, itemToClone._PedestrianOver60.Schema)
		_PedestrianImpaired = New DoubleField(Me, itemToClone._PedestrianImpaired.Schema)
		_Conflicts = New DataCollection(Of ConflictRecord)(Me, itemToClone._Conflicts.Schema)
		_DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)

	End Sub

	#Region " IDisposable Support "

		''' <summary>
		''' Stays False until the first Dispose call, and IsDisposed reports it.
		''' </summary>
		Private disposedValue As Boolean

		Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
			Get
				Return disposedValue
			End Get
		End Property

		''' <summary>
		''' The IsDisposed guard makes repeated calls no-ops. disposedValue becomes True even when
		''' disposing is False, in which case the children are left untouched.
		''' </summary>
		Protected Overridable Sub Dispose(disposing As Boolean)
			If Not IsDisposed Then
				If disposing Then

					_PedestrianTrafficDirection.Dispose()
					_PedestrianTrafficDirection = Nothing
					_PedestrianLookDirection.Dispose()
					_PedestrianLookDirection = Nothing
					_PedestrianCrossingStyle.Dispose()
					_PedestrianCrossingStyle = Nothing
					_NumberOfLanes.Dispose()
					_NumberOfLanes = Nothing
					_CrossingWidth.Dispose()
					_CrossingWidth = Nothing
					_VehicleBunchingScalingFactor.Dispose()
					_VehicleBunchingScalingFactor = Nothing
					_PedestrianUnder18s.Dispose()
					_PedestrianUnder18s = Nothing
					_PedestrianOver60.Dispose()
					_PedestrianOver60 = Nothing
					_PedestrianImpaired.Dispose()
					_PedestrianImpaired = Nothing

					' Each ConflictRecord is disposed before the collection itself.
					For Each thisConflicts In _Conflicts
						thisConflicts.Dispose()
					Next
					_Conflicts.Dispose()
					_Conflicts = Nothing
					_DemandSetDataGroup.Dispose()
					_DemandSetDataGroup = Nothing

					_parent = Nothing

				End If
			End If
			disposedValue = True
		End Sub

		''' <summary>
		''' Dispose of this instance
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			' Dispose(True) releases the children, and SuppressFinalize then tells the garbage
			' collector that no finalization is needed.
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

	#End Region

	#Region "Duplicating Methods"

		''' <summary>
		''' Create a copy of this object under a new parent
		''' </summary>
		Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
			' DirectCast throws InvalidCastException if newParent is not a FeederPathSegment. The
			' new object takes its schemas from this one, and AddChild(Me) then fills in its
			' values.
			Dim n = New FeederPathSegmentWalkOnRedData(DirectCast(newParent, FeederPathSegment), Me)
			n.AddChild(Me)
			Return n
		End Function

		''' <summary>
		''' Copy all properties from another object to this one
		''' </summary>
		Public Sub AddChild(Source As IHierarchyNode) Implements IHierarchyNode.AddChild
			' Source must be a FeederPathSegmentWalkOnRedData, or DirectCast throws InvalidCastException.
			Dim nDataforPedestrianCrossing As FeederPathSegmentWalkOnRedData = DirectCast(Source, FeederPathSegmentWalkOnRedData)

			' Each value node copies from its counterpart in the source, in the same order the
			' constructors build them.
			_PedestrianTrafficDirection.CopyFrom(nDataforPedestrianCrossing._PedestrianTrafficDirection)
			_PedestrianLookDirection.CopyFrom(nDataforPedestrianCrossing._PedestrianLookDirection)
			_PedestrianCrossingStyle.CopyFrom(nDataforPedestrianCrossing._PedestrianCrossingStyle)
			_NumberOfLanes.CopyFrom(nDataforPedestrianCrossing._NumberOfLanes)
			_CrossingWidth.CopyFrom(nDataforPedestrianCrossing._CrossingWidth)
			_VehicleBunchingScalingFactor.CopyFrom(nDataforPedestrianCrossing._VehicleBunchingScalingFactor)
			_PedestrianUnder18s.CopyFrom(nDataforPedestrianCrossing._PedestrianUnder18s)
			_PedestrianOver60.CopyFrom(nDataforPedestrianCrossing._PedestrianOver60)
			_PedestrianImpaired.CopyFrom(nDataforPedestrianCrossing._PedestrianImpaired)
			' The conflicts are replaced rather than appended. Each source record is merged under
			' this object, so the copies are owned by Me; for example, a target holding one
			' default conflict and a source holding two ends with two new records.
			_Conflicts.Clear()
			For Each thisConflictIn In nDataforPedestrianCrossing._Conflicts
				_Conflicts.Add(DirectCast(thisConflictIn.Merge(Me), ConflictRecord))
			Next

			' The demand set is copied through its own AddChild rather than CopyFrom.
			_DemandSetDataGroup.AddChild(nDataforPedestrianCrossing._DemandSetDataGroup)
		End Sub

	#End Region

	#Region "Import Export in native TRANSYT format"

		''' <summary>
		''' Each value element is looked up as a direct child by name, and a missing element leaves
		''' that node's current value as it was.
		''' </summary>
		Public Sub WriteXml(sourceNode As XmlNode) Implements IModelObject.WriteXml

		Dim thisNode As XmlNode

		thisNode = sourceNode.SelectSingleNode("PedestrianTrafficDirection")
			If thisNode IsNot Nothing Then _PedestrianTrafficDirection.LoadFromXml(thisNode)

			thisNode = sourceNode.SelectSingleNode("PedestrianLookDirection")
			If thisNode IsNot Nothing Then _PedestrianLookDirection.LoadFromXml(thisNode)

			thisNode = sourceNode.SelectSingleNode("PedestrianCrossingStyle")
			If thisNode IsNot Nothing Then _PedestrianCrossingStyle.LoadFromXml(thisNode)

			thisNode = sourceNode.SelectSingleNode("NumberOfLanes")
			If thisNode IsNot Nothing Then _NumberOfLanes.LoadFromXml(thisNode)

			thisNode = sourceNode.SelectSingleNode("CrossingWidth")
			If thisNode IsNot Nothing Then _CrossingWidth.LoadFromXml(thisNode)

			thisNode = sourceNode.SelectSingleNode("VehicleBunchingScalingFactor")
			If thisNode IsNot Nothing Then _VehicleBunchingScalingFactor.LoadFromXml(thisNode)

			thisNode = sourceNode.SelectSingleNode("PedestrianUnder18s")
			If thisNode IsNot Nothing Then _PedestrianUnder18s.LoadFromXml(thisNode)

			thisNode = sourceNode.SelectSingleNode("PedestrianOver60")
			If thisNode IsNot Nothing Then _PedestrianOver60.LoadFromXml(thisNode)

			thisNode = sourceNode.SelectSingleNode("PedestrianImpaired")
			If thisNode IsNot Nothing Then _PedestrianImpaired.LoadFromXml(thisNode)

			' The conflicts are always rebuilt: a source with no Conflict elements leaves the
			' collection empty, even if it held a default record.
			_Conflicts.Clear()
			' thisNode is reused as the loop variable; each Conflict element gives a
			' ConflictRecord built without defaults, which is loaded before it is added.
			For Each thisNode In sourceNode.SelectNodes("Conflict")
				Dim item As New ConflictRecord(Me, False)
				item.WriteXml(thisNode)
				_Conflicts.Add(item)
			Next

			thisNode = sourceNode.SelectSingleNode("DemandSetDataGroup")
			' The demand set is read with ReadXml, unlike the value nodes, which use LoadFromXml.
			If thisNode IsNot Nothing Then _DemandSetDataGroup.ReadXml(thisNode)

		End Sub

		''' <summary>
		''' Writes nothing at all when PermittedTrafficChecker rejects this schema. Elements are
		''' written in the same order that WriteXml reads them.
		''' </summary>
		Public Sub WriteText(writer As System.IO.StreamWriter) Implements IModelObject.WriteText

			If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then

				' Only the opening and closing tags use WriteLine, so the inner elements run
				' together on one line.
				writer.WriteLine("<WalkOnRedData>")

				Dim Element = _PedestrianTrafficDirection.SaveToXml()
				' An empty value gives a self-closing tag. For example, a result of "" writes
				' <PedestrianTrafficDirection/>, while "1" writes
				' <PedestrianTrafficDirection>1</PedestrianTrafficDirection>.
				If Element = "" Then
					writer.Write("<PedestrianTrafficDirection/>")
				Else
					writer.Write("<PedestrianTrafficDirection>" + Element + "</PedestrianTrafficDirection>")
				End If

				Element = _PedestrianLookDirection.SaveToXml()
				If Element = "" Then
					writer.Write("<PedestrianLookDirection/>")
				Else
					writer.Write("<PedestrianLookDirection>" + Element + "</PedestrianLookDirection>")
				End If

				Element = _PedestrianCrossingStyle.SaveToXml()
				If Element = "" Then
					writer.Write("<PedestrianCrossingStyle/>")
				Else
					writer.Write("<PedestrianCrossingStyle>" + Element + "</PedestrianCrossingStyle>")
				End If

				Element = _NumberOfLanes.SaveToXml()
				If Element = "" Then
					writer.Write("<NumberOfLanes/>")
				Else
					writer.Write("<NumberOfLanes>" + Element + "</NumberOfLanes>")
				End If

				' Distance and double nodes use ToXmlValue, while the setting and integer nodes
				' use SaveToXml; either result is concatenated directly into the markup.
				Element = _CrossingWidth.ToXmlValue()
				If Element = "" Then
					writer.Write("<CrossingWidth/>")
				Else
					writer.Write("<CrossingWidth>" + Element + "</CrossingWidth>")
				End If

				Element = _VehicleBunchingScalingFactor.SaveToXml()
				If Element = "" Then
					writer.Write("<VehicleBunchingScalingFactor/>")
				Else
					writer.Write("<VehicleBunchingScalingFactor>" + Element + "</VehicleBunchingScalingFactor>")
				End If

				Element = _PedestrianUnder18s.ToXmlValue()
				If Element = "" Then
					writer.Write("<PedestrianUnder18s/>")
				Else
					writer.Write("<PedestrianUnder18s>" + Element + "</PedestrianUnder18s>")
				End If

				Element = _PedestrianOver60.ToXmlValue()
				If Element = "" Then
					writer.Write("<PedestrianOver60/>")
				Else
					writer.Write("<PedestrianOver60>" + Element + "</PedestrianOver60>")
				End If

				Element = _PedestrianImpaired.ToXmlValue()
				If Element = "" Then
					writer.Write("<PedestrianImpaired/>")
				Else
					writer.Write("<PedestrianImpaired>" + Element + "</PedestrianImpaired>")
				End If

				' Each conflict writes its own element text, so zero conflicts write nothing
				' between PedestrianImpaired and DemandSetDataGroup.
				For Each thisConflict In _Conflicts
					thisConflict.WriteText(writer)
				Next

				' The demand set provides its text through GetXmlText, and the same empty-string
				' rule gives a self-closing tag.
				Element = _DemandSetDataGroup.GetXmlText()
				If Element = "" Then
					writer.Write("<DemandSetDataGroup/>")
				Else
					writer.Write("<DemandSetDataGroup>" + Element + "</DemandSetDataGroup>")
				End If

				writer.WriteLine("</WalkOnRedData>")

		End If

	End Sub

	#End Region

	#Region "Event Propogation"

		''' <summary>Forward changed event from child to any listener of this class</summary>
		Private Sub ChangedEventHandler(d0 As IHierarchyNode, e0 As IDataChangeArgs) Handles _PedestrianTrafficDirection.DataChangedEvent,
			_PedestrianLookDirection.DataChangedEvent, _PedestrianCrossingStyle.DataChangedEvent, _NumberOfLanes.DataChangedEvent, _CrossingWidth.DataChangedEvent, _VehicleBunchingScalingFactor.DataChangedEvent,
			_PedestrianUnder18s.DataChangedEvent, _PedestrianOver60.DataChangedEvent, _PedestrianImpaired.DataChangedEvent,
			_Conflicts.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
			' The original sender d0 is passed on unchanged, so listeners see which child node
			' changed rather than this container.
			RaiseEvent DataChangedEvent(d0, e0)
		End Sub

		''' <summary>Event raised when data changes</summary>
		Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

	#End Region

End Class


End Namespace
