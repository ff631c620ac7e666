' Holds the flare data for one path segment in two levels: a PathSegmentFlares list owned by a
' path segment, containing PathSegmentFlare items that each own eight typed field objects. Each
' level takes its schema from a child of its parent's schema. WriteXml fills it from an XML node,
' and Merge deep-copies it by building an empty shell with the cloning constructor and then
' filling it through AddChild. WriteText emits it as XML text unless PermittedTrafficChecker
' rejects its schema. Change events travel upward, from field to flare to list, and each level
' re-raises them. Dispose travels downward, releasing children before dropping the parent
' reference.
Imports System.Xml
Imports System.IO


Namespace TransytResults
''' <summary>
''' List node that sits between a path segment and its flares; it holds no values of its own, only
''' the collection and the links to its parent and schema.
''' </summary>
Public Class PathSegmentFlares
	Implements IDisposable
	Implements Core.IModelObject
	Implements IFlareList
#Region "Events"
	''' <summary>
	''' Re-raised from the collection's DataChangedEvent by OnChildDataChanged, so a listener on the
	''' list hears about edits to any flare field.
	''' </summary>
	Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
#End Region
#Region "Private members"
	Dim _Parent As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment
	Private ReadOnly _Schema As SchemaModel.SchemaElement
	''' <summary>
	''' WithEvents is what lets OnChildDataChanged subscribe through its Handles clause; the
	''' collection is passed Me as owner when it is created.
	''' </summary>
	Private WithEvents _Flares As Core.DataCollection(Of PathSegmentFlare)

	Private _isdisposed As Boolean = False
#End Region

#Region "Properties"
	Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment
		Get
			Return _Parent
		End Get
	End Property

	''' <summary>
	''' Private so callers of the class see the strongly typed Parent, while hierarchy code reaches
	''' the same object through the interface.
	''' </summary>
	Private ReadOnly Property Parent1() As Core.IModelObject Implements Core.IHierarchyNode.Parent
		Get
			Return _Parent
		End Get
	End Property 'Parent


	Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
		Get
			Return _Schema
		End Get
	End Property 'Schema

	''' <summary>
	''' Exposes the same collection as Flares, typed for IFlareList consumers as a sequence of
	''' IFlare.
	''' </summary>
	Private ReadOnly Property Flare() As Core.ISchemaEnumerable(Of IFlare) Implements IFlareList.Flare
		Get
			Return _Flares
		End Get
	End Property 'Flare

	<Core.CollectionItem(True, True)> _
	Public ReadOnly Property Flares() As Core.ISortableList(Of PathSegmentFlare)
		Get
			Return _Flares
		End Get
	End Property
#End Region

#Region "Constructor"
	''' <summary>
	''' Delegates with SetDefaults True; the list starts with no flares either way.
	''' </summary>
	Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment)
		Me.New(parentIn, True)
	End Sub

	Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment, SetDefaults As Boolean)
		_Parent = parentIn
		' Requires the parent to already have a schema with a "Flares" child, because the schema
		' is resolved here once and kept for the object's lifetime.
		_Schema = _Parent.Schema.Children("Flares")
		_Flares = New Core.DataCollection(Of PathSegmentFlare)(Me, "Flare")
	End Sub


	''' <summary>
	''' Copies only the schema references from itemToClone; the flares themselves are copied
	''' afterwards by AddChild, as Merge does.
	''' </summary>
	Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment, itemToClone As PathSegmentFlares)
		_Parent = parentIn
		_Schema = itemToClone.Schema
		_Flares = New Core.DataCollection(Of PathSegmentFlare)(Me, itemToClone._Flares.Schema)
	End Sub
#End Region

#Region "Methods"


#Region "IDisposable Support"

	Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
		Get
			Return _isdisposed
		End Get
	End Property


	''' <summary>
	''' Disposes each flare before clearing the collection, so every child releases its own fields
	''' and parent link before the list lets go of them.
	''' </summary>
	Protected Overridable Sub Dispose(fDisposing As Boolean)
		If Not _isdisposed Then

			If fDisposing Then
				For Each vChild In _Flares
					vChild.Dispose()
				Next

				_Flares.Clear()
				_Flares = Nothing

				_Parent = Nothing
			End If
		End If
		' Set outside the fDisposing check, so a call with False marks the object disposed without
		' touching its children, and any later call does nothing.
		_isdisposed = True
	End Sub 'Dispose


	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		' Because SuppressFinalize comes after Dispose(True), the runtime will not queue this
		' object for finalization once it has been disposed.
		System.GC.SuppressFinalize(Me)
	End Sub 'Dispose

#End Region

#Region "Property Methods"
	''' <summary>
	''' The target must be a path segment or CType throws. For example, merging a list of three
	''' flares into segment P gives a new list parented to P, holding three new flares, each
	''' parented to the new list.
	''' </summary>
	Public Function Merge(parentToCloneTo As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
		Dim parentAS = CType(parentToCloneTo, TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment)

		Dim copy As New PathSegmentFlares(parentAS, Me)
		' Passing Me copies this list's flares into the shell that the cloning constructor built.
		copy.AddChild(Me)
		Return copy
	End Function 'Merge

	Public Sub AddChild(fromItem As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
		Dim itemToCloneFrom As PathSegmentFlares = CType(fromItem, PathSegmentFlares)

		' Cleared first so the result matches the source exactly; calling this twice does not
		' double the flares.
		_Flares.Clear()
		For Each vChildToClone In itemToCloneFrom._Flares
			' Each flare builds its own copy, parented to this list, so the copies share no field
			' objects with the source.
			_Flares.Add(CType(vChildToClone.Merge(Me), PathSegmentFlare))
		Next

	End Sub 'AddChild
#End Region

	''' <summary>
	''' Reads rather than writes. It replaces the current flares with one flare for each direct
	''' child element named Flare, in document order; a node with no such children leaves the list
	''' empty.
	''' </summary>
	Public Sub WriteXml(nodeIn As XmlNode) Implements Core.IModelObject.WriteXml

		_Flares.Clear()
		For Each vChildNode As XmlNode In nodeIn.SelectNodes("Flare")
			' Built with SetDefaults False, so fields are not initialised before the XML values
			' are loaded; a field whose element is missing stays as the constructor left it.
			Dim newChild As New PathSegmentFlare(Me, False)
			newChild.WriteXml(vChildNode)
			_Flares.Add(newChild)
		Next

	End Sub 'WriteXml

	Public Sub WriteText(fileOut As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

		' When the schema is not permitted, nothing is written, not even the empty Flares wrapper.
		If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Return

		fileOut.WriteLine("<Flares>")

		' Flares that their own permission check rejects write nothing, so the wrapper can end up
		' with fewer entries than the collection holds.
		For Each vChild In _Flares
			vChild.WriteText(fileOut)
		Next

		fileOut.WriteLine("</Flares>")


	End Sub 'WriteText

	''' <summary>
	''' Passes along the original sender and arguments unchanged, so listeners further up can tell
	''' which field changed.
	''' </summary>
	Private Sub OnChildDataChanged(senderObj As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _Flares.DataChangedEvent
		RaiseEvent DataChangedEvent(senderObj, e)
	End Sub

#End Region

End Class 'Flares


''' <summary>
''' One flare: eight field objects, each created with this flare as owner, and events from all of
''' them funnel into a single handler.
''' </summary>
Public Class PathSegmentFlare
	Implements IDisposable
	Implements Core.IModelObject
	Implements Framework.DataModel.IHasIndex
	Implements Core.IMembershipItem
	Implements IFlare

#Region "Events"
	Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
#End Region

#Region "Private members"
	Dim _Parent As PathSegmentFlares
	Private ReadOnly _Schema As SchemaModel.SchemaElement
	''' <summary>
	''' Read and set only through IsInCollection; nothing in this class changes it.
	''' </summary>
	Private _InCollection As Boolean = False
	Private WithEvents _AttIndex As DataTypes.ResultIntField
	Private WithEvents _Description As Framework.DataModel.Types.MetaString
	Private WithEvents _SaturationFlow As DataTypes.FlowPcuNode
	Private WithEvents _UseQueProb As DataTypes.BoolDataItem
	Private WithEvents _MaximumVehicles As DataTypes.ScalarNode
	Private WithEvents _PercentageOfTraffic As DataTypes.IntNode
	Private WithEvents _EffectiveStorage As DataTypes.ScalarNode
	''' <summary>
	''' Unlike the seven other fields, this one is copied with AddChild, loaded with ReadXml and
	''' written with GetXmlText.
	''' </summary>
	Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem


	Private _isdisposed As Boolean = False
#End Region

#Region "Properties"
	Public ReadOnly Property Parent() As PathSegmentFlares
		Get
			Return _Parent
		End Get
	End Property

	Private ReadOnly Property Parent1() As Core.IModelObject Implements Core.IHierarchyNode.Parent
		Get
			Return _Parent
		End Get
	End Property 'Parent


	Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
		Get
			Return _Schema
		End Get
	End Property 'Schema

	Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
		Get
			Return _InCollection
		End Get
		Set(ByVal Value As Boolean)
			_InCollection = Value
		End Set
	End Property 'IsInCollection

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
		Get
			Return _AttIndex
		End Get
	End Property

	<Core.CollectionItem(True, False)> _
	Public ReadOnly Property Description() As Framework.DataModel.Types.MetaString Implements IFlare.Description
		Get
			Return _Description
		End Get
	End Property

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property SaturationFlow() As DataTypes.FlowPcuNode Implements IFlare.SaturationFlow
		Get
			Return _SaturationFlow
		End Get
	End Property

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property UseQueProb() As DataTypes.BoolDataItem Implements IFlare.UseQueProb
		Get
			Return _UseQueProb
		End Get
	End Property

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property MaximumVehicles() As DataTypes.ScalarNode Implements IFlare.MaximumVehicles
		Get
			Return _MaximumVehicles
		End Get
	End Property

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property PercentageOfTraffic() As DataTypes.IntNode Implements IFlare.PercentageOfTraffic
		Get
			Return _PercentageOfTraffic
		End Get
	End Property

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property EffectiveStorage() As DataTypes.ScalarNode Implements IFlare.EffectiveStorage
		Get
			Return _EffectiveStorage
		End Get
	End Property

	<Core.CollectionItem(True, False)> _
	Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem Implements IFlare.AnalysisSetDataGroup
		Get
			Return _AnalysisSetDataGroup
		End Get
	End Property
#End Region

#Region "Constructor"
	Public Sub New(parentIn As PathSegmentFlares)
		Me.New(parentIn, True)
	End Sub


	Public Sub New(parentIn As PathSegmentFlares, SetDefaults As Boolean)
		_Parent = parentIn
		' The schema is the "Flare" child of the list's schema, which is itself the "Flares" child
		' of the path segment's schema.
		_Schema = _Parent.Schema.Children("Flare")
		_AttIndex = New DataTypes.ResultIntField(Me, "Index")
		_Description = New Framework.DataModel.Types.MetaString(Me, "Description")
		_SaturationFlow = New DataTypes.FlowPcuNode(Me, "SaturationFlow")
		_UseQueProb = New DataTypes.BoolDataItem(Me, "UseQueProb")
		_MaximumVehicles = New DataTypes.ScalarNode(Me, "MaximumVehicles")
		_PercentageOfTraffic = New DataTypes.IntNode(Me, "PercentageOfTraffic")
		_EffectiveStorage = New DataTypes.ScalarNode(Me, "EffectiveStorage")
		_AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")

		' Only the first seven fields pass through InitializeFieldValue; AnalysisSetDataGroup
		' keeps whatever its constructor gave it.
		If SetDefaults Then
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SaturationFlow)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseQueProb)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaximumVehicles)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PercentageOfTraffic)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EffectiveStorage)
		End If

	End Sub 'New


	''' <summary>
	''' Each new field takes the matching source field's schema but none of its value; Merge copies
	''' the values afterwards through AddChild.
	''' </summary>
	Public Sub New(parentIn As PathSegmentFlares, itemToClone As PathSegmentFlare)
		_Parent = parentIn
		_Schema = itemToClone.Schema
		_AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
		_Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
		_SaturationFlow = New DataTypes.FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
		_UseQueProb = New DataTypes.BoolDataItem(Me, itemToClone._UseQueProb.Schema)
		_MaximumVehicles = New DataTypes.ScalarNode(Me, itemToClone._MaximumVehicles.Schema)
		_PercentageOfTraffic = New DataTypes.IntNode(Me, itemToClone._PercentageOfTraffic.Schema)
		_EffectiveStorage = New DataTypes.ScalarNode(Me, itemToClone._EffectiveStorage.Schema)
		_AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

	End Sub 'New
#End Region

#Region "Methods"


#Region "IDisposable Support"

	Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
		Get
			Return _isdisposed
		End Get
	End Property


	''' <summary>
	''' Each field is disposed and then set to Nothing, so no reference to the field objects or to
	''' the parent list remains after a full dispose.
	''' </summary>
	Protected Overridable Sub Dispose(fDisposing As Boolean)
		If Not _isdisposed Then
			If fDisposing Then

				_AttIndex.Dispose()
				_AttIndex = Nothing
				_Description.Dispose()
				_Description = Nothing
				_SaturationFlow.Dispose()
				_SaturationFlow = Nothing
				_UseQueProb.Dispose()
				_UseQueProb = Nothing
				_MaximumVehicles.Dispose()
				_MaximumVehicles = Nothing
				_PercentageOfTraffic.Dispose()
				_PercentageOfTraffic = Nothing
				_EffectiveStorage.Dispose()
				_EffectiveStorage = Nothing
				_AnalysisSetDataGroup.Dispose()
				_AnalysisSetDataGroup = Nothing

				_Parent = Nothing
			End If
		End If
		' As in the list class, the flag is set even when fDisposing is False, so any later
		' Dispose call skips the release steps.
		_isdisposed = True
	End Sub 'Dispose


	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		System.GC.SuppressFinalize(Me)
	End Sub 'Dispose

#End Region

#Region "Property Methods"
	''' <summary>
	''' The parent must be a PathSegmentFlares or CType throws; the copy belongs to that parent, not
	''' to this flare's parent.
	''' </summary>
	Public Function Merge(parentToCloneTo As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
		Dim parentAS = CType(parentToCloneTo, PathSegmentFlares)

		Dim copy As New PathSegmentFlare(parentAS, Me)
		copy.AddChild(Me)
		Return copy
	End Function 'Merge

	''' <summary>
	''' fromItem must be a PathSegmentFlare, or CType throws.
	''' </summary>
	Public Sub AddChild(fromItem As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
		Dim itemToCloneFrom As PathSegmentFlare = CType(fromItem, PathSegmentFlare)

		' Each of the first seven fields copies its own value in place, so the field objects built
		' by the cloning constructor stay the ones in use.
		_AttIndex.CopyFrom(itemToCloneFrom._AttIndex)
		_Description.CopyFrom(itemToCloneFrom._Description)
		_SaturationFlow.CopyFrom(itemToCloneFrom._SaturationFlow)
		_UseQueProb.CopyFrom(itemToCloneFrom._UseQueProb)
		_MaximumVehicles.CopyFrom(itemToCloneFrom._MaximumVehicles)
		_PercentageOfTraffic.CopyFrom(itemToCloneFrom._PercentageOfTraffic)
		_EffectiveStorage.CopyFrom(itemToCloneFrom._EffectiveStorage)
		_AnalysisSetDataGroup.AddChild(itemToCloneFrom._AnalysisSetDataGroup)

	End Sub 'AddChild
#End Region

	''' <summary>
	''' Loads the flare from XML. Index comes from an attribute and every other field from a child
	''' element of the same name. An absent node leaves that field unchanged, so partial XML updates
	''' only the fields it contains.
	''' </summary>
	Public Sub WriteXml(nodeIn As XmlNode) Implements Core.IModelObject.WriteXml

		Dim nodeAttIndex As XmlNode = nodeIn.SelectSingleNode("@Index")
		If nodeAttIndex IsNot Nothing Then
			_AttIndex.LoadFromXml(nodeAttIndex)
		End If

		Dim nodeDescription As XmlNode = nodeIn.SelectSingleNode("Description")
		If nodeDescription IsNot Nothing Then
			_Description.ReadXml(nodeDescription)
		End If

		Dim nodeSaturationFlow As XmlNode = nodeIn.SelectSingleNode("SaturationFlow")
		If nodeSaturationFlow IsNot Nothing Then
			_SaturationFlow.LoadFromXml(nodeSaturationFlow)
		End If

		Dim nodeUseQueProb As XmlNode = nodeIn.SelectSingleNode("UseQueProb")
		If nodeUseQueProb IsNot Nothing Then
			_UseQueProb.ReadXml(nodeUseQueProb)
		End If

		Dim nodeMaximumVehicles As XmlNode = nodeIn.SelectSingleNode("MaximumVehicles")
		If nodeMaximumVehicles IsNot Nothing Then
			_MaximumVehicles.LoadFromXml(nodeMaximumVehicles)
		End If

		Dim nodePercentageOfTraffic As XmlNode = nodeIn.SelectSingleNode("PercentageOfTraffic")
		If nodePercentageOfTraffic IsNot Nothing Then
			_PercentageOfTraffic.LoadFromXml(nodePercentageOfTraffic)
		End If

		Dim nodeEffectiveStorage As XmlNode = nodeIn.SelectSingleNode("EffectiveStorage")
		If nodeEffectiveStorage IsNot Nothing Then
			_EffectiveStorage.LoadFromXml(nodeEffectiveStorage)
		End If

		Dim nodeAnalysisSetDataGroup As XmlNode = nodeIn.SelectSingleNode("AnalysisSetDataGroup")
		If nodeAnalysisSetDataGroup IsNot Nothing Then
			_AnalysisSetDataGroup.ReadXml(nodeAnalysisSetDataGroup)
		End If

	End Sub 'WriteXml

	Public Sub WriteText(fileOut As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

		' A rejected flare writes nothing at all, not even its opening tag.
		If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Return

		' Reused for every field; each element is written from whatever text that field's own
		' serialiser returned.
		Dim vFieldContent As String
		fileOut.Write("<Flare")
		fileOut.Write(" Index=""")
		fileOut.Write(_AttIndex.ToXmlValue())
		fileOut.Write("""")

		' Only the opening tag ends with a newline; the field elements are written without one, so
		' they share one line that the closing tag ends.
		fileOut.WriteLine(">")

		vFieldContent = _Description.GetXmlText()
		' In Visual Basic, comparing with "" is also true when the string is Nothing, so a field
		' that returns no text is written as a self-closing tag. For example, an empty value gives
		' <Description/>, while "5" gives <Description>5</Description>.
		If vFieldContent = "" Then
			fileOut.Write("<Description/>")
		Else
			fileOut.Write("<Description>" & vFieldContent & "</Description>")
		End If

		vFieldContent = _SaturationFlow.ToXmlValue()
		If vFieldContent = "" Then
			fileOut.Write("<SaturationFlow/>")
		Else
			fileOut.Write("<SaturationFlow>" & vFieldContent & "</SaturationFlow>")
		End If

		vFieldContent = _UseQueProb.WriteXml()
		If vFieldContent = "" Then
			fileOut.Write("<UseQueProb/>")
		Else
			fileOut.Write("<UseQueProb>" & vFieldContent & "</UseQueProb>")
		End If

		vFieldContent = _MaximumVehicles.ToXmlValue()
		If vFieldContent = "" Then
			fileOut.Write("<MaximumVehicles/>")
		Else
			fileOut.Write("<MaximumVehicles>" & vFieldContent & "</MaximumVehicles>")
		End If

		' Uses SaveToXml, while the other numeric fields use ToXmlValue; the empty and non-empty
		' branches are the same for both.
		vFieldContent = _PercentageOfTraffic.SaveToXml()
		If vFieldContent = "" Then
			fileOut.Write("<PercentageOfTraffic/>")
		Else
			fileOut.Write("<PercentageOfTraffic>" & vFieldContent & "</PercentageOfTraffic>")
		End If

		vFieldContent = _EffectiveStorage.ToXmlValue()
		If vFieldContent = "" Then
			fileOut.Write("<EffectiveStorage/>")
		Else
			fileOut.Write("<EffectiveStorage>" & vFieldContent & "</EffectiveStorage>")
		End If
		vFieldContent = _AnalysisSetDataGroup.GetXmlText()
		If vFieldContent = "" Then
			fileOut.Write("<AnalysisSetDataGroup/>")
		Else
			fileOut.Write("<AnalysisSetDataGroup>" & vFieldContent & "</AnalysisSetDataGroup>")
		End If

		' Closes the element after all eight fields, so every written flare has the same elements
		' in a fixed order even when they are empty.
		fileOut.WriteLine("</Flare>")
	End Sub 'WriteText

	''' <summary>
	''' One handler covers all eight fields. A change to any field is reported with the field itself
	''' as sender and then re-raised by the list through its own handler.
	''' </summary>
	Private Sub OnChildDataChanged(senderObj As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Description.DataChangedEvent, _SaturationFlow.DataChangedEvent, _UseQueProb.DataChangedEvent, _MaximumVehicles.DataChangedEvent, _PercentageOfTraffic.DataChangedEvent, _EffectiveStorage.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
		RaiseEvent DataChangedEvent(senderObj, e)
	End Sub

#End Region

End Class

End Namespace
