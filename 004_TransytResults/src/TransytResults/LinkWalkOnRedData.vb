' Holds one link's walk-on-red settings as nine schema-bound value nodes, a list of conflicts and
' a demand set group, and keeps them in the link's data tree. One constructor builds the children
' from the link's "WalkOnRedData" schema, with or without defaults. Another copies only another
' instance's schemas, and Merge pairs it with AddChild to copy the values under a new link.
' WriteXml loads values from an XML node and WriteText writes them to a stream as XML text. All
' child change events pass up through one handler, and Dispose tears the children down.
Namespace TransytResults

	Public Class LinkWalkOnRedData
		Implements System.IDisposable, Core.IModelObject, IConflictOwner

		''' <summary>
		''' Raised only by ChildDataChanged when a child reports a change; no state held directly by
		''' this object raises it.
		''' </summary>
		Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

		''' <summary>
		''' The owning link, returned by both Parent properties and set to Nothing on disposal.
		''' </summary>
		Private m_Link As TRANSYTDataModel.TRANSYTData.Link
		''' <summary>
		''' Set once in a constructor, either looked up by name in the link's schema or taken from
		''' the instance being cloned.
		''' </summary>
		Private ReadOnly m_Schema As SchemaModel.SchemaElement
		''' <summary>
		''' The children are WithEvents, so ChildDataChanged is attached to each node as it is
		''' assigned, and assigning Nothing in Dispose detaches it again.
		''' </summary>
		Private WithEvents _PedestrianTrafficDirection As FirstVehicleDirectionSetting
		Private WithEvents _PedestrianLookDirection As PedestrianLookSetting
		Private WithEvents _PedestrianCrossingStyle As PedestrianCrossingSetting
		Private WithEvents _NumberOfLanes As DataTypes.IntNode
		Private WithEvents _CrossingWidth As DataTypes.DistanceNode
		Private WithEvents _VehicleBunchingScalingFactor As DataTypes.IntNode
		Private WithEvents _PedestrianUnder18s As DataTypes.DoubleField
		Private WithEvents _PedestrianOver60 As DataTypes.DoubleField
		Private WithEvents _PedestrianImpaired As DataTypes.DoubleField
		Private WithEvents _Conflicts As Core.DataCollection(Of LinkWalkOnRedConflict)
		Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
		''' <summary>
		''' Set by Dispose(Boolean) whichever argument it gets, so a second call skips the teardown.
		''' </summary>
		Private m_IsDisposed As Boolean

		Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.Link
			Get
				Return m_Link
			End Get
		End Property

		''' <summary>
		''' Returns the same link as Parent, typed as IModelObject for the hierarchy interface.
		''' </summary>
		Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
			Get
				Return m_Link
			End Get
		End Property

		Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
			Get
				Return m_Schema
			End Get
		End Property

		''' <summary>
		''' Each of the nine setting properties also implements the matching IConflictOwner member
		''' by returning the same node.
		''' </summary>
		<Core.CollectionItem(True, False)>
		Public ReadOnly Property PedestrianTrafficDirection() As FirstVehicleDirectionSetting Implements IConflictOwner.PedestrianTrafficDirection
			Get
				Return _PedestrianTrafficDirection
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property PedestrianLookDirection() As PedestrianLookSetting Implements IConflictOwner.PedestrianLookDirection
			Get
				Return _PedestrianLookDirection
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property PedestrianCrossingStyle() As PedestrianCrossingSetting Implements IConflictOwner.PedestrianCrossingStyle
			Get
				Return _PedestrianCrossingStyle
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property NumberOfLanes() As DataTypes.IntNode Implements IConflictOwner.NumberOfLanes
			Get
				Return _NumberOfLanes
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property CrossingWidth() As DataTypes.DistanceNode Implements IConflictOwner.CrossingWidth
			Get
				Return _CrossingWidth
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property VehicleBunchingScalingFactor() As DataTypes.IntNode Implements IConflictOwner.VehicleBunchingScalingFactor
			Get
				Return _VehicleBunchingScalingFactor
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property PedestrianUnder18s() As DataTypes.DoubleField Implements IConflictOwner.PedestrianUnder18s
			Get
				Return _PedestrianUnder18s
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property PedestrianOver60() As DataTypes.DoubleField Implements IConflictOwner.PedestrianOver60
			Get
				Return _PedestrianOver60
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property PedestrianImpaired() As DataTypes.DoubleField Implements IConflictOwner.PedestrianImpaired
			Get
				Return _PedestrianImpaired
			End Get
		End Property

		''' <summary>
		''' Exposes the same list object as Conflicts, seen through the interface as an enumerable
		''' of IWalkOnRedConflict.
		''' </summary>
		Private ReadOnly Property IConflictOwner_Conflict() As Core.ISchemaEnumerable(Of IWalkOnRedConflict) Implements IConflictOwner.Conflict
			Get
				Return _Conflicts
			End Get
		End Property

		<Core.CollectionItem(True, True)>
		Public ReadOnly Property Conflicts() As Core.ISortableList(Of LinkWalkOnRedConflict)
			Get
				Return _Conflicts
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
			Get
				Return _DemandSetDataGroup
			End Get
		End Property

		''' <summary>
		''' Builds a fully defaulted instance, the same as passing SetDefaults as True.
		''' </summary>
		Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Link)
			Me.New(parentIn, True)
		End Sub

		''' <summary>
		''' Each child node is named after its schema element, and this object's schema is the
		''' "WalkOnRedData" child of the link's schema. With SetDefaults False, the object starts
		''' with no conflicts, and each field keeps whatever its node constructor leaves, which
		''' suits loading from XML afterwards.
		''' </summary>
		Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Link, ByVal SetDefaults As Boolean)
			m_Link = parentIn
			m_Schema = m_Link.Schema.Children("WalkOnRedData")

			_PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, "PedestrianTrafficDirection")
			_PedestrianLookDirection = New PedestrianLookSetting(Me, "PedestrianLookDirection")
			_PedestrianCrossingStyle = New PedestrianCrossingSetting(Me, "PedestrianCrossingStyle")
			_NumberOfLanes = New DataTypes.IntNode(Me, "NumberOfLanes")
			_CrossingWidth = New DataTypes.DistanceNode(Me, "CrossingWidth")
			_VehicleBunchingScalingFactor = New DataTypes.IntNode(Me, "VehicleBunchingScalingFactor")
			_PedestrianUnder18s = New DataTypes.DoubleField(Me, "PedestrianUnder18s")
			_PedestrianOver60 = New DataTypes.DoubleField(Me, "PedestrianOver60")
			_PedestrianImpaired = New DataTypes.DoubleField(Me, "PedestrianImpaired")
			_Conflicts = New Core.DataCollection(Of LinkWalkOnRedConflict)(Me, "Conflict")
			_DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

			' Defaults mean one conflict, itself built with defaults, plus an initial value for
			' each of the nine scalar settings; the demand set group is not initialized here.
			If SetDefaults Then
				_Conflicts.Add(New LinkWalkOnRedConflict(Me, SetDefaults))

				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianTrafficDirection)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianLookDirection)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianCrossingStyle)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NumberOfLanes)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CrossingWidth)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleBunchingScalingFactor)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianUnder18s)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianOver60)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianImpaired)
			End If

		End Sub

		''' <summary>
		''' Copies structure only: each child is built against the same schema element as the
		''' matching child of itemToClone, but no values are copied and the conflict list starts
		''' empty. Merge follows this with AddChild to fill in the values.
		''' </summary>
		Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Link, ByVal itemToClone As LinkWalkOnRedData)
			m_Link = parentIn
			m_Schema = itemToClone.Schema
			_PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, itemToClone._PedestrianTrafficDirection.Schema)
			_PedestrianLookDirection = New PedestrianLookSetting(Me, itemToClone._PedestrianLookDirection.Schema)
			_PedestrianCrossingStyle = New PedestrianCrossingSetting(Me, itemToClone._PedestrianCrossingStyle.Schema)
			_NumberOfLanes = New DataTypes.IntNode(Me, itemToClone._NumberOfLanes.Schema)
			_CrossingWidth = New DataTypes.DistanceNode(Me, itemToClone._CrossingWidth.Schema)
			_VehicleBunchingScalingFactor = New DataTypes.IntNode(Me, itemToClone._VehicleBunchingScalingFactor.Schema)
			_PedestrianUnder18s = New DataTypes.DoubleField(Me, itemToClone._PedestrianUnder18s.Schema)
			_PedestrianOver60 = New DataTypes.DoubleField(Me, itemToClone._PedestrianOver60.Schema)
			_PedestrianImpaired = New DataTypes.DoubleField(Me, itemToClone._PedestrianImpaired.Schema)
			_Conflicts = New Core.DataCollection(Of LinkWalkOnRedConflict)(Me, itemToClone._Conflicts.Schema)
			_DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)

		End Sub

		Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
			Get
				Return m_IsDisposed
			End Get
		End Property

		''' <summary>
		''' With disposing False nothing is released, but the object is still marked disposed. With
		''' True, each child is disposed and its field set to Nothing, so afterwards Parent and the
		''' child properties return Nothing.
		''' </summary>
		Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
			If m_IsDisposed = False Then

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
					' Each conflict is disposed before the list itself is cleared and dropped.
					For Each WalkOnRedDataConflict In _Conflicts
						WalkOnRedDataConflict.Dispose()
					Next
					_Conflicts.Clear()
					_Conflicts = Nothing
					_DemandSetDataGroup.Dispose()
					_DemandSetDataGroup = Nothing

					m_Link = Nothing
				End If
			End If
			m_IsDisposed = True
		End Sub

		''' <summary>
		''' The usual dispose pattern: release the children, then suppress finalization for this
		''' object.
		''' </summary>
		Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

		''' <summary>
		''' Returns a new instance owned by parent that carries this object's schemas and values;
		''' parent must be a Link or the cast throws. In AddChild each conflict is merged with the
		''' clone as owner, so the copy holds new conflict objects rather than sharing this
		''' object's.
		''' </summary>
		Public Function Merge(ByVal parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
			Dim clone As New LinkWalkOnRedData(CType(parent, TRANSYTDataModel.TRANSYTData.Link), Me)
			clone.AddChild(Me)
			Return clone
		End Function

		''' <summary>
		''' itemToCopy must be a LinkWalkOnRedData, or the cast throws. Conflicts are replaced, not
		''' appended: the list is cleared and each source conflict is merged with this object as its
		''' owner.
		''' </summary>
		Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
			Dim copySource = CType(itemToCopy, LinkWalkOnRedData)

			' Scalar settings are copied value by value into the existing nodes, so each node
			' keeps its own parent and schema.
			_PedestrianTrafficDirection.CopyFrom(copySource._PedestrianTrafficDirection)
			_PedestrianLookDirection.CopyFrom(copySource._PedestrianLookDirection)
			_PedestrianCrossingStyle.CopyFrom(copySource._PedestrianCrossingStyle)
			_NumberOfLanes.CopyFrom(copySource._NumberOfLanes)
			_CrossingWidth.CopyFrom(copySource._CrossingWidth)
			_VehicleBunchingScalingFactor.CopyFrom(copySource._VehicleBunchingScalingFactor)
			_PedestrianUnder18s.CopyFrom(copySource._PedestrianUnder18s)
			_PedestrianOver60.CopyFrom(copySource._PedestrianOver60)
			_PedestrianImpaired.CopyFrom(copySource._PedestrianImpaired)
			_Conflicts.Clear()
			For Each WalkOnRedDataConflict In copySource._Conflicts
				_Conflicts.Add(CType(WalkOnRedDataConflict.Merge(Me), LinkWalkOnRedConflict))
			Next
			' The demand set group is copied through its own AddChild rather than through
			' CopyFrom.
			_DemandSetDataGroup.AddChild(copySource._DemandSetDataGroup)

		End Sub

		''' <summary>
		''' Loads each setting from the child element of the same name; a missing element leaves
		''' that setting's current value untouched. Conflicts work differently: the list is always
		''' cleared and rebuilt from every Conflict element, so a node with none leaves the object
		''' with no conflicts.
		''' </summary>
		Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
			Dim Node = xmlNode.SelectSingleNode("PedestrianTrafficDirection")
			If (Node IsNot Nothing) Then _PedestrianTrafficDirection.LoadFromXml(Node)
			Node = xmlNode.SelectSingleNode("PedestrianLookDirection")
			If (Node IsNot Nothing) Then _PedestrianLookDirection.LoadFromXml(Node)
			Node = xmlNode.SelectSingleNode("PedestrianCrossingStyle")
			If (Node IsNot Nothing) Then _PedestrianCrossingStyle.LoadFromXml(Node)
			Node = xmlNode.SelectSingleNode("NumberOfLanes")
			If (Node IsNot Nothing) Then _NumberOfLanes.LoadFromXml(Node)
			Node = xmlNode.SelectSingleNode("CrossingWidth")
			If (Node IsNot Nothing) Then _CrossingWidth.LoadFromXml(Node)
			Node = xmlNode.SelectSingleNode("VehicleBunchingScalingFactor")
			If (Node IsNot Nothing) Then _VehicleBunchingScalingFactor.LoadFromXml(Node)
			Node = xmlNode.SelectSingleNode("PedestrianUnder18s")
			If (Node IsNot Nothing) Then _PedestrianUnder18s.LoadFromXml(Node)
			Node = xmlNode.SelectSingleNode("PedestrianOver60")
			If (Node IsNot Nothing) Then _PedestrianOver60.LoadFromXml(Node)
			Node = xmlNode.SelectSingleNode("PedestrianImpaired")
			If (Node IsNot Nothing) Then _PedestrianImpaired.LoadFromXml(Node)
			_Conflicts.Clear()
			For Each WalkOnRedDataConflictNode As System.Xml.XmlNode In xmlNode.SelectNodes("Conflict")
				' Built without defaults, so the conflict holds only what its element supplies.
				Dim WalkOnRedDataConflict As New LinkWalkOnRedConflict(Me, False)
				WalkOnRedDataConflict.WriteXml(WalkOnRedDataConflictNode)
				_Conflicts.Add(WalkOnRedDataConflict)
			Next
			' The demand set group loads through ReadXml, while the other settings use
			' LoadFromXml.
			Node = xmlNode.SelectSingleNode("DemandSetDataGroup")
			If (Node IsNot Nothing) Then _DemandSetDataGroup.ReadXml(Node)

		End Sub

		''' <summary>
		''' Writes a WalkOnRedData element with children in a fixed order: the nine settings, then
		''' each conflict's own output, then the demand set group. Nothing at all is written when
		''' the permitted-traffic check rejects this object's schema.
		''' </summary>
		Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
			If Not PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
				Return
			End If
			Dim xmlString As String
			streamWriter.WriteLine("<WalkOnRedData>")
			xmlString = _PedestrianTrafficDirection.SaveToXml()
			' An empty value string gives a self-closing element. For example, if SaveToXml
			' returns "" the output is <PedestrianTrafficDirection/>; otherwise the returned text
			' is placed between the open and close tags as it stands.
			If xmlString = "" Then
				streamWriter.Write("<PedestrianTrafficDirection/>")
			Else
				streamWriter.Write("<PedestrianTrafficDirection>" & xmlString & "</PedestrianTrafficDirection>")
			End If
			xmlString = _PedestrianLookDirection.SaveToXml()
			If xmlString = "" Then
				streamWriter.Write("<PedestrianLookDirection/>")
			Else
				streamWriter.Write("<PedestrianLookDirection>" & xmlString & "</PedestrianLookDirection>")
			End If
			xmlString = _PedestrianCrossingStyle.SaveToXml()
			If xmlString = "" Then
				streamWriter.Write("<PedestrianCrossingStyle/>")
			Else
				streamWriter.Write("<PedestrianCrossingStyle>" & xmlString & "</PedestrianCrossingStyle>")
			End If
			xmlString = _NumberOfLanes.SaveToXml()
			If xmlString = "" Then
				streamWriter.Write("<NumberOfLanes/>")
			Else
				streamWriter.Write("<NumberOfLanes>" & xmlString & "</NumberOfLanes>")
			End If
			' Distance and double fields supply their text through ToXmlValue, while the integer
			' and setting nodes use SaveToXml; the empty-string rule is the same.
			xmlString = _CrossingWidth.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<CrossingWidth/>")
			Else
				streamWriter.Write("<CrossingWidth>" & xmlString & "</CrossingWidth>")
			End If
			xmlString = _VehicleBunchingScalingFactor.SaveToXml()
			If xmlString = "" Then
				streamWriter.Write("<VehicleBunchingScalingFactor/>")
			Else
				streamWriter.Write("<VehicleBunchingScalingFactor>" & xmlString & "</VehicleBunchingScalingFactor>")
			End If
			xmlString = _PedestrianUnder18s.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<PedestrianUnder18s/>")
			Else
				streamWriter.Write("<PedestrianUnder18s>" & xmlString & "</PedestrianUnder18s>")
			End If
			xmlString = _PedestrianOver60.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<PedestrianOver60/>")
			Else
				streamWriter.Write("<PedestrianOver60>" & xmlString & "</PedestrianOver60>")
			End If
			xmlString = _PedestrianImpaired.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<PedestrianImpaired/>")
			Else
				streamWriter.Write("<PedestrianImpaired>" & xmlString & "</PedestrianImpaired>")
			End If
			' Each conflict writes its own element, so conflicts sit between the scalar settings
			' and the demand set group.
			For Each WalkOnRedDataConflict In _Conflicts
				WalkOnRedDataConflict.WriteText(streamWriter)
			Next
			' The demand set group's text comes from GetXmlText, with the same empty-string rule.
			xmlString = _DemandSetDataGroup.GetXmlText()
			If xmlString = "" Then
				streamWriter.Write("<DemandSetDataGroup/>")
			Else
				streamWriter.Write("<DemandSetDataGroup>" & xmlString & "</DemandSetDataGroup>")
			End If
			' Only the opening and closing tags end with a line break; the child elements, written
			' with Write, run together on one line.
			streamWriter.WriteLine("</WalkOnRedData>")
		End Sub

		''' <summary>
		''' Re-raises the change events of all eleven children unchanged, so listeners receive the
		''' child node, not this object, as sender.
		''' </summary>
		Private Sub ChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _PedestrianTrafficDirection.DataChangedEvent, _PedestrianLookDirection.DataChangedEvent, _PedestrianCrossingStyle.DataChangedEvent, _NumberOfLanes.DataChangedEvent, _CrossingWidth.DataChangedEvent, _VehicleBunchingScalingFactor.DataChangedEvent, _PedestrianUnder18s.DataChangedEvent, _PedestrianOver60.DataChangedEvent, _PedestrianImpaired.DataChangedEvent, _Conflicts.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
			RaiseEvent DataChangedEvent(sender, args)
		End Sub

	End Class

End Namespace
