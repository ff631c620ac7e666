' Holds the flow and signal results for one path segment as seventeen typed value fields, built
' under a PathSegmentResults parent and its "FlowsAndSignals" schema element. The constructors
' create every field with this object as owner; the default path also initialises each value,
' while the cloning constructor only builds empty fields on the same schemas, which Merge then
' fills through AddChild. WriteXml loads values from matching child XML elements, and WriteText
' streams them back out as XML text when the schema is permitted. Every field's change event is
' forwarded through DataChangedEvent, and Dispose tears the fields down and releases the parent.
Option Explicit On
Option Strict On

Imports System.Xml

Namespace TransytResults
''' <summary>
''' One results node in the model hierarchy. Its parent is always a PathSegmentResults, and its
''' seventeen children are the value fields below, each created with this object as owner.
''' </summary>
Public Class FlowsAndSignalsData
	Implements IDisposable
	Implements Core.IModelObject
	Implements Core.IHierarchyNode
	Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals
	''' <summary>
	''' Re-raised by DataChange whenever any of the seventeen fields reports a change, so listeners
	''' on this node hear about edits to any of its values.
	''' </summary>
	Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

	''' <summary>
	''' Set by each constructor and cleared to Nothing during managed disposal, so Parent returns
	''' Nothing once Dispose has run.
	''' </summary>
	Private m_Parent As PathSegmentResults
	Public ReadOnly Property Parent() As PathSegmentResults
		Get
			Return m_Parent
		End Get
	End Property

	''' <summary>
	''' Exposes the same parent through IHierarchyNode, typed as IModelObject. It is private so that
	''' the public Parent keeps its PathSegmentResults type.
	''' </summary>
	Private Overloads ReadOnly Property Parent1() As Core.IModelObject Implements Core.IHierarchyNode.Parent
		Get
			Return m_Parent
		End Get
	End Property

	''' <summary>
	''' Fixed at construction. It is either looked up under the parent's schema or taken from the
	''' object being cloned, and it is the schema WriteText checks before writing anything.
	''' </summary>
	Private ReadOnly m_Schema As SchemaModel.SchemaElement
	Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
		Get
			Return m_Schema
		End Get
	End Property

	''' <summary>
	''' Declared WithEvents so that assigning a field attaches DataChange through its Handles
	''' clause, and assigning Nothing in Dispose detaches it again. A new field added here also
	''' needs an entry in both constructors, Dispose, AddChild, WriteXml, WriteText and the Handles
	''' list, or it will be skipped by that step.
	''' </summary>
	Private WithEvents _CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode
	Private WithEvents _CalculatedFlowOutOfLTS As DataTypes.FlowPcuNode
	Private WithEvents _FlowDiscrepancy As DataTypes.FlowPcuNode
	Private WithEvents _AdjustedFlowWarning As DataTypes.BoolDataItem
	Private WithEvents _CalculatedSatFlow As DataTypes.FlowPcuNode
	Private WithEvents _CalculatedCapacity As DataTypes.FlowPcuNode
	Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField
	Private WithEvents _DOSThresholdExceeded As DataTypes.BoolDataItem
	Private WithEvents _PracticalReserveCapacity As DataTypes.DoubleField
	Private WithEvents _MeanModulusOfError As DataTypes.DoubleField
	Private WithEvents _FlowOnRed As DataTypes.ScalarNode
	Private WithEvents _FlowDuringGreen As DataTypes.FlowPcuNode
	Private WithEvents _FlowDuringAfterGreen As DataTypes.FlowPcuNode
	Private WithEvents _FlowDuringGapAccepting As DataTypes.FlowPcuNode
	Private WithEvents _FlowDuringBeforeGreen As DataTypes.FlowPcuNode
	Private WithEvents _ActualGreen As DataTypes.DoubleField
	Private WithEvents _EffectiveGreen As DataTypes.DoubleField

	''' <summary>
	''' Each of these read-only properties returns its backing field directly, so callers change the
	''' shared field object itself, and those changes come back through DataChangedEvent. After
	''' Dispose they return Nothing.
	''' </summary>
	<Core.CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedFlowEnteringLTS
		Get
			Return _CalculatedFlowEnteringLTS
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowOutOfLTS As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedFlowOutOfLTS
		Get
			Return _CalculatedFlowOutOfLTS
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property FlowDiscrepancy As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDiscrepancy
		Get
			Return _FlowDiscrepancy
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property AdjustedFlowWarning As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.AdjustedFlowWarning
		Get
			Return _AdjustedFlowWarning
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property CalculatedSatFlow As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedSatFlow
		Get
			Return _CalculatedSatFlow
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property CalculatedCapacity As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedCapacity
		Get
			Return _CalculatedCapacity
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.DegreeOfSaturation
		Get
			Return _DegreeOfSaturation
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property DOSThresholdExceeded As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.DOSThresholdExceeded
		Get
			Return _DOSThresholdExceeded
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property PracticalReserveCapacity As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.PracticalReserveCapacity
		Get
			Return _PracticalReserveCapacity
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property MeanModulusOfError As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.MeanModulusOfError
		Get
			Return _MeanModulusOfError
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property FlowOnRed As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowOnRed
		Get
			Return _FlowOnRed
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property FlowDuringGreen As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringGreen
		Get
			Return _FlowDuringGreen
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property FlowDuringAfterGreen As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringAfterGreen
		Get
			Return _FlowDuringAfterGreen
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property FlowDuringGapAccepting As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringGapAccepting
		Get
			Return _FlowDuringGapAccepting
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property FlowDuringBeforeGreen As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringBeforeGreen
		Get
			Return _FlowDuringBeforeGreen
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property ActualGreen As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.ActualGreen
		Get
			Return _ActualGreen
		End Get
	End Property

	<Core.CollectionItem(True, False)> Public ReadOnly Property EffectiveGreen As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.EffectiveGreen
		Get
			Return _EffectiveGreen
		End Get
	End Property

	''' <summary>
	''' Standard construction path: delegates with SetDefaults = True, so every field starts from
	''' its initialised value.
	''' </summary>
	Public Sub New(parentIn As PathSegmentResults)
		Me.New(parentIn, True)
	End Sub

	''' <summary>
	''' Pass SetDefaults = False to leave the fields as their constructors made them, for example
	''' when the values will be loaded straight afterwards.
	''' </summary>
	Public Sub New(parentIn As PathSegmentResults, SetDefaults As Boolean)
		m_Parent = parentIn
		' The schema is found by name under the parent's schema, so parentIn must already have its
		' own schema set. A Nothing parent fails here before any field is created.
		m_Schema = m_Parent.Schema.Children("FlowsAndSignals")

		' Each field is given this object as owner and its element name. These names match the
		' element names WriteXml looks up and WriteText emits.
		_CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
		_CalculatedFlowOutOfLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowOutOfLTS")
		_FlowDiscrepancy = New DataTypes.FlowPcuNode(Me, "FlowDiscrepancy")
		_AdjustedFlowWarning = New DataTypes.BoolDataItem(Me, "AdjustedFlowWarning")
		_CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, "CalculatedSatFlow")
		_CalculatedCapacity = New DataTypes.FlowPcuNode(Me, "CalculatedCapacity")
		_DegreeOfSaturation = New DataTypes.DoubleField(Me, "DegreeOfSaturation")
		_DOSThresholdExceeded = New DataTypes.BoolDataItem(Me, "DOSThresholdExceeded")
		_PracticalReserveCapacity = New DataTypes.DoubleField(Me, "PracticalReserveCapacity")
		_MeanModulusOfError = New DataTypes.DoubleField(Me, "MeanModulusOfError")
		_FlowOnRed = New DataTypes.ScalarNode(Me, "FlowOnRed")
		_FlowDuringGreen = New DataTypes.FlowPcuNode(Me, "FlowDuringGreen")
		_FlowDuringAfterGreen = New DataTypes.FlowPcuNode(Me, "FlowDuringAfterGreen")
		_FlowDuringGapAccepting = New DataTypes.FlowPcuNode(Me, "FlowDuringGapAccepting")
		_FlowDuringBeforeGreen = New DataTypes.FlowPcuNode(Me, "FlowDuringBeforeGreen")
		_ActualGreen = New DataTypes.DoubleField(Me, "ActualGreen")
		_EffectiveGreen = New DataTypes.DoubleField(Me, "EffectiveGreen")

		' Initialisation runs only after all seventeen fields exist, in declaration order, one
		' call per field.
		If SetDefaults Then
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowOutOfLTS)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDiscrepancy)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AdjustedFlowWarning)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedCapacity)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DOSThresholdExceeded)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanModulusOfError)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowOnRed)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGreen)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringAfterGreen)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGapAccepting)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringBeforeGreen)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EffectiveGreen)
		End If
	End Sub

	''' <summary>
	''' Used by Merge. It rebuilds the field structure of itemToClone under a new parent but copies
	''' no values and applies no defaults; the values arrive afterwards through AddChild.
	''' </summary>
	Public Sub New(parentIn As PathSegmentResults, itemToClone As FlowsAndSignalsData)
		m_Parent = parentIn
		' The schema comes from the source object rather than from parentIn, so a clone keeps the
		' source's schema even if the new parent's schema differs.
		m_Schema = itemToClone.Schema


		' Each new field reuses the schema object of the matching source field instead of
		' resolving a name, so the clone mirrors the source field for field.
		_CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
		_CalculatedFlowOutOfLTS = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedFlowOutOfLTS.Schema)
		_FlowDiscrepancy = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDiscrepancy.Schema)
		_AdjustedFlowWarning = New DataTypes.BoolDataItem(Me, itemToClone._AdjustedFlowWarning.Schema)
		_CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
		_CalculatedCapacity = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
		_DegreeOfSaturation = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
		_DOSThresholdExceeded = New DataTypes.BoolDataItem(Me, itemToClone._DOSThresholdExceeded.Schema)
		_PracticalReserveCapacity = New DataTypes.DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
		_MeanModulusOfError = New DataTypes.DoubleField(Me, itemToClone._MeanModulusOfError.Schema)
		_FlowOnRed = New DataTypes.ScalarNode(Me, itemToClone._FlowOnRed.Schema)
		_FlowDuringGreen = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringGreen.Schema)
		_FlowDuringAfterGreen = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringAfterGreen.Schema)
		_FlowDuringGapAccepting = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
		_FlowDuringBeforeGreen = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringBeforeGreen.Schema)
		_ActualGreen = New DataTypes.DoubleField(Me, itemToClone._ActualGreen.Schema)
		_EffectiveGreen = New DataTypes.DoubleField(Me, itemToClone._EffectiveGreen.Schema)
	End Sub

	''' <summary>
	''' Becomes True on the first Dispose call and is never reset.
	''' </summary>
	Private _isDisposed As Boolean
	Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
		Get
			Return _isDisposed
		End Get
	End Property

	''' <summary>
	''' With isDisposing True, disposes every field and drops the field and parent references.
	''' Assigning Nothing to a WithEvents field also removes the DataChange handler. With
	''' isDisposing False, only the flag is set.
	''' </summary>
	Protected Overridable Sub Dispose(isDisposing As Boolean)
		' Repeated calls do nothing beyond setting the flag again, so the fields are never
		' disposed twice.
		If Not _isDisposed Then
			If isDisposing Then
				' After this block the fields are Nothing, so AddChild, WriteXml and WriteText
				' must not be called on a disposed object; each of them dereferences the fields
				' without a check.
				_CalculatedFlowEnteringLTS.Dispose()
				_CalculatedFlowEnteringLTS = Nothing
				_CalculatedFlowOutOfLTS.Dispose()
				_CalculatedFlowOutOfLTS = Nothing
				_FlowDiscrepancy.Dispose()
				_FlowDiscrepancy = Nothing
				_AdjustedFlowWarning.Dispose()
				_AdjustedFlowWarning = Nothing
				_CalculatedSatFlow.Dispose()
				_CalculatedSatFlow = Nothing
				_CalculatedCapacity.Dispose()
				_CalculatedCapacity = Nothing
				_DegreeOfSaturation.Dispose()
				_DegreeOfSaturation = Nothing
				_DOSThresholdExceeded.Dispose()
				_DOSThresholdExceeded = Nothing
				_PracticalReserveCapacity.Dispose()
				_PracticalReserveCapacity = Nothing
				_MeanModulusOfError.Dispose()
				_MeanModulusOfError = Nothing
				_FlowOnRed.Dispose()
				_FlowOnRed = Nothing
				_FlowDuringGreen.Dispose()
				_FlowDuringGreen = Nothing
				_FlowDuringAfterGreen.Dispose()
				_FlowDuringAfterGreen = Nothing
				_FlowDuringGapAccepting.Dispose()
				_FlowDuringGapAccepting = Nothing
				_FlowDuringBeforeGreen.Dispose()
				_FlowDuringBeforeGreen = Nothing
				_ActualGreen.Dispose()
				_ActualGreen = Nothing
				_EffectiveGreen.Dispose()
				_EffectiveGreen = Nothing

				' The parent reference is released last. Parent and the IHierarchyNode parent then
				' both return Nothing.
				m_Parent = Nothing
			End If
		End If
		' Set outside both checks, so even the non-managed path marks the object as disposed.
		_isDisposed = True
	End Sub

	''' <summary>
	''' Public entry point: runs the managed path and tells the garbage collector that no finalizer
	''' needs to run for this object.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' Produces a copy of this node attached to parentIn. The copy has new field objects on the
	''' same schemas, holding the same values.
	''' </summary>
	Public Function Merge(parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
		' DirectCast throws InvalidCastException if parentIn is not a PathSegmentResults, so only
		' a path segment can receive a merged copy.
		Dim newItem As FlowsAndSignalsData = New FlowsAndSignalsData(DirectCast(parentIn, PathSegmentResults), Me)
		' Order matters: the cloning constructor must create the fields before AddChild can copy
		' values into them, because AddChild calls CopyFrom on each existing field.
		newItem.AddChild(Me)
		Return newItem
	End Function

	''' <summary>
	''' Copies all seventeen values from another FlowsAndSignalsData into this object's existing
	''' fields. It creates no new child nodes. A node of any other type makes DirectCast throw
	''' before anything is copied.
	''' </summary>
	Public Sub AddChild(itemToCloneIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
		Dim itemToClone As FlowsAndSignalsData = DirectCast(itemToCloneIn, FlowsAndSignalsData)

		' Copying goes field by field in declaration order. If one CopyFrom throws, the fields
		' before it have already been overwritten.
		_CalculatedFlowEnteringLTS.CopyFrom(itemToClone._CalculatedFlowEnteringLTS)
		_CalculatedFlowOutOfLTS.CopyFrom(itemToClone._CalculatedFlowOutOfLTS)
		_FlowDiscrepancy.CopyFrom(itemToClone._FlowDiscrepancy)
		_AdjustedFlowWarning.CopyFrom(itemToClone._AdjustedFlowWarning)
		_CalculatedSatFlow.CopyFrom(itemToClone._CalculatedSatFlow)
		_CalculatedCapacity.CopyFrom(itemToClone._CalculatedCapacity)
		_DegreeOfSaturation.CopyFrom(itemToClone._DegreeOfSaturation)
		_DOSThresholdExceeded.CopyFrom(itemToClone._DOSThresholdExceeded)
		_PracticalReserveCapacity.CopyFrom(itemToClone._PracticalReserveCapacity)
		_MeanModulusOfError.CopyFrom(itemToClone._MeanModulusOfError)
		_FlowOnRed.CopyFrom(itemToClone._FlowOnRed)
		_FlowDuringGreen.CopyFrom(itemToClone._FlowDuringGreen)
		_FlowDuringAfterGreen.CopyFrom(itemToClone._FlowDuringAfterGreen)
		_FlowDuringGapAccepting.CopyFrom(itemToClone._FlowDuringGapAccepting)
		_FlowDuringBeforeGreen.CopyFrom(itemToClone._FlowDuringBeforeGreen)
		_ActualGreen.CopyFrom(itemToClone._ActualGreen)
		_EffectiveGreen.CopyFrom(itemToClone._EffectiveGreen)
	End Sub

	''' <summary>
	''' Reads values into the fields from the child elements of sourceNode, one lookup per field by
	''' element name. A missing element leaves that field's current value untouched, so partial XML
	''' updates only the fields it contains.
	''' </summary>
	Public Sub WriteXml(sourceNode As XmlNode) Implements Core.IModelObject.WriteXml
		Dim itemNode As XmlNode

		' SelectSingleNode with a bare name matches only a direct child element of that name; if
		' several share the name, the first one wins.
		itemNode = sourceNode.SelectSingleNode("CalculatedFlowEnteringLTS")
		If Not (itemNode Is Nothing) Then _CalculatedFlowEnteringLTS.LoadFromXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("CalculatedFlowOutOfLTS")
		If Not (itemNode Is Nothing) Then _CalculatedFlowOutOfLTS.LoadFromXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("FlowDiscrepancy")
		If Not (itemNode Is Nothing) Then _FlowDiscrepancy.LoadFromXml(itemNode)

		' The two Boolean fields use ReadXml where the others use LoadFromXml, matching the
		' WriteXml call WriteText uses for them.
		itemNode = sourceNode.SelectSingleNode("AdjustedFlowWarning")
		If Not (itemNode Is Nothing) Then _AdjustedFlowWarning.ReadXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("CalculatedSatFlow")
		If Not (itemNode Is Nothing) Then _CalculatedSatFlow.LoadFromXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("CalculatedCapacity")
		If Not (itemNode Is Nothing) Then _CalculatedCapacity.LoadFromXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("DegreeOfSaturation")
		If Not (itemNode Is Nothing) Then _DegreeOfSaturation.LoadFromXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("DOSThresholdExceeded")
		If Not (itemNode Is Nothing) Then _DOSThresholdExceeded.ReadXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("PracticalReserveCapacity")
		If Not (itemNode Is Nothing) Then _PracticalReserveCapacity.LoadFromXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("MeanModulusOfError")
		If Not (itemNode Is Nothing) Then _MeanModulusOfError.LoadFromXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("FlowOnRed")
		If Not (itemNode Is Nothing) Then _FlowOnRed.LoadFromXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("FlowDuringGreen")
		If Not (itemNode Is Nothing) Then _FlowDuringGreen.LoadFromXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("FlowDuringAfterGreen")
		If Not (itemNode Is Nothing) Then _FlowDuringAfterGreen.LoadFromXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("FlowDuringGapAccepting")
		If Not (itemNode Is Nothing) Then _FlowDuringGapAccepting.LoadFromXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("FlowDuringBeforeGreen")
		If Not (itemNode Is Nothing) Then _FlowDuringBeforeGreen.LoadFromXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("ActualGreen")
		If Not (itemNode Is Nothing) Then _ActualGreen.LoadFromXml(itemNode)

		itemNode = sourceNode.SelectSingleNode("EffectiveGreen")
		If Not (itemNode Is Nothing) Then _EffectiveGreen.LoadFromXml(itemNode)

	End Sub

	''' <summary>
	''' Writes this node as XML text, with the element names WriteXml reads back in the same order.
	''' Values are inserted into the tags exactly as the field methods return them.
	''' </summary>
	Public Sub WriteText(streamWriter As IO.StreamWriter) Implements Core.IModelObject.WriteText
		Dim txtOut As String

		' If the schema is not permitted for this object, nothing at all is written, not even the
		' wrapper element.
		If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
			' Only the wrapper tags end with a line break. The seventeen child elements are
			' written on one line between them.
			streamWriter.WriteLine("<FlowsAndSignals>")
			' Each field renders its own value text. An empty string selects a self-closing tag;
			' for example, a field returning "" gives <CalculatedFlowEnteringLTS/>, and one
			' returning "12" gives <CalculatedFlowEnteringLTS>12</CalculatedFlowEnteringLTS>.
			txtOut = _CalculatedFlowEnteringLTS.ToXmlValue()
			' Only an exact empty string counts as no value; whitespace text is still wrapped in
			' open and close tags.
			If txtOut = "" Then
				streamWriter.Write("<CalculatedFlowEnteringLTS/>")
			Else
				streamWriter.Write("<CalculatedFlowEnteringLTS>" & txtOut & "</CalculatedFlowEnteringLTS>")
			End If

			txtOut = _CalculatedFlowOutOfLTS.ToXmlValue()
			If txtOut = "" Then
				streamWriter.Write("<CalculatedFlowOutOfLTS/>")
			Else
				streamWriter.Write("<CalculatedFlowOutOfLTS>" & txtOut & "</CalculatedFlowOutOfLTS>")
			End If

			txtOut = _FlowDiscrepancy.ToXmlValue()
			If txtOut = "" Then
				streamWriter.Write("<FlowDiscrepancy/>")
			Else
				streamWriter.Write("<FlowDiscrepancy>" & txtOut & "</FlowDiscrepancy>")
			End If

			' The Boolean fields produce their text through WriteXml rather than ToXmlValue, but
			' the empty-string and wrapping rule is the same.
			txtOut = _AdjustedFlowWarning.WriteXml()
			If txtOut = "" Then
				streamWriter.Write("<AdjustedFlowWarning/>")
			Else
				streamWriter.Write("<AdjustedFlowWarning>" & txtOut & "</AdjustedFlowWarning>")
			End If

			txtOut = _CalculatedSatFlow.ToXmlValue()
			If txtOut = "" Then
				streamWriter.Write("<CalculatedSatFlow/>")
			Else
				streamWriter.Write("<CalculatedSatFlow>" & txtOut & "</CalculatedSatFlow>")
			End If

			txtOut = _CalculatedCapacity.ToXmlValue()
			If txtOut = "" Then
				streamWriter.Write("<CalculatedCapacity/>")
			Else
				streamWriter.Write("<CalculatedCapacity>" & txtOut & "</CalculatedCapacity>")
			End If

			txtOut = _DegreeOfSaturation.ToXmlValue()
			If txtOut = "" Then
				streamWriter.Write("<DegreeOfSaturation/>")
			Else
				streamWriter.Write("<DegreeOfSaturation>" & txtOut & "</DegreeOfSaturation>")
			End If

			txtOut = _DOSThresholdExceeded.WriteXml()
			If txtOut = "" Then
				streamWriter.Write("<DOSThresholdExceeded/>")
			Else
				streamWriter.Write("<DOSThresholdExceeded>" & txtOut & "</DOSThresholdExceeded>")
			End If

			txtOut = _PracticalReserveCapacity.ToXmlValue()
			If txtOut = "" Then
				streamWriter.Write("<PracticalReserveCapacity/>")
			Else
				streamWriter.Write("<PracticalReserveCapacity>" & txtOut & "</PracticalReserveCapacity>")
			End If

			txtOut = _MeanModulusOfError.ToXmlValue()
			If txtOut = "" Then
				streamWriter.Write("<MeanModulusOfError/>")
			Else
				streamWriter.Write("<MeanModulusOfError>" & txtOut & "</MeanModulusOfError>")
			End If

			txtOut = _FlowOnRed.ToXmlValue()
			If txtOut = "" Then
				streamWriter.Write("<FlowOnRed/>")
			Else
				streamWriter.Write("<FlowOnRed>" & txtOut & "</FlowOnRed>")
			End If

			txtOut = _FlowDuringGreen.ToXmlValue()
			If txtOut = "" Then
				streamWriter.Write("<FlowDuringGreen/>")
			Else
				streamWriter.Write("<FlowDuringGreen>" & txtOut & "</FlowDuringGreen>")
			End If

			txtOut = _FlowDuringAfterGreen.ToXmlValue()
			If txtOut = "" Then
				streamWriter.Write("<FlowDuringAfterGreen/>")
			Else
				streamWriter.Write("<FlowDuringAfterGreen>" & txtOut & "</FlowDuringAfterGreen>")
			End If

			txtOut = _FlowDuringGapAccepting.ToXmlValue()
			If txtOut = "" Then
				streamWriter.Write("<FlowDuringGapAccepting/>")
			Else
				streamWriter.Write("<FlowDuringGapAccepting>" & txtOut & "</FlowDuringGapAccepting>")
			End If

			txtOut = _FlowDuringBeforeGreen.ToXmlValue()
			If txtOut = "" Then
				streamWriter.Write("<FlowDuringBeforeGreen/>")
			Else
				streamWriter.Write("<FlowDuringBeforeGreen>" & txtOut & "</FlowDuringBeforeGreen>")
			End If

			txtOut = _ActualGreen.ToXmlValue()
			If txtOut = "" Then
				streamWriter.Write("<ActualGreen/>")
			Else
				streamWriter.Write("<ActualGreen>" & txtOut & "</ActualGreen>")
			End If

			txtOut = _EffectiveGreen.ToXmlValue()
			If txtOut = "" Then
				streamWriter.Write("<EffectiveGreen/>")
			Else
				streamWriter.Write("<EffectiveGreen>" & txtOut & "</EffectiveGreen>")
			End If

			' Closes the wrapper opened above, so the output is always one complete
			' FlowsAndSignals element or nothing.
			streamWriter.WriteLine("</FlowsAndSignals>")
		End If
	End Sub

	''' <summary>
	''' A single handler for all seventeen fields, attached through their WithEvents declarations.
	''' It stops receiving events for a field once Dispose sets that field to Nothing.
	''' </summary>
	Private Sub DataChange(itemChanged As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _CalculatedFlowEnteringLTS.DataChangedEvent, _
		_CalculatedFlowOutOfLTS.DataChangedEvent, _
		_FlowDiscrepancy.DataChangedEvent, _
		_AdjustedFlowWarning.DataChangedEvent, _
		_CalculatedSatFlow.DataChangedEvent, _
		_CalculatedCapacity.DataChangedEvent, _
		_DegreeOfSaturation.DataChangedEvent, _
		_DOSThresholdExceeded.DataChangedEvent, _
		_PracticalReserveCapacity.DataChangedEvent, _
		_MeanModulusOfError.DataChangedEvent, _
		_FlowOnRed.DataChangedEvent, _
		_FlowDuringGreen.DataChangedEvent, _
		_FlowDuringAfterGreen.DataChangedEvent, _
		_FlowDuringGapAccepting.DataChangedEvent, _
		_FlowDuringBeforeGreen.DataChangedEvent, _
		_ActualGreen.DataChangedEvent, _
		_EffectiveGreen.DataChangedEvent
		' Passes the original arguments on unchanged, so listeners receive the field that changed,
		' not this node, as itemChanged.
		RaiseEvent DataChangedEvent(itemChanged, e)
	End Sub


End Class
End Namespace
