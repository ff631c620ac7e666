' Holds the seventeen flow and signal result values of one NormalResults parent, each as a child
' data object (FlowPcuNode, DoubleField, BoolDataItem or ScalarNode), and moves them between
' memory, XML and a text stream. The constructors create every child with this object as its
' owner. Merge builds a copy under a new parent in two steps: the cloning constructor supplies the
' structure and AddChild supplies the values. WriteXml loads values from matching child elements
' of an XmlNode, and WriteText emits them inside a FlowsAndSignals element when the schema is
' permitted. Change events from any child are relayed through DataChangedEvent, and Dispose
' releases every child and the parent link.
Imports System.IO
Imports System.Xml
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
	Public Class NormalFlowsAndSignals
		Implements IDisposable
		Implements IModelObject
		Implements IResultsFlowsAndSignals


#Region " Public event to notify when a child object has changed some data."

		''' <summary>
		''' Raised only by DataObject_DataChanged, which passes on the child's own sender and
		''' arguments unchanged, so a listener here learns which of the seventeen children changed.
		''' </summary>
		Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#End Region

#Region " Private variable to store parent object "

		''' <summary>
		''' Set by every constructor and cleared by Dispose, so Parent and IHierarchyNode.Parent
		''' return Nothing once the object is disposed.
		''' </summary>
		Private _Parent As NormalResults

#End Region
#Region " Property to access parent object "

		Public ReadOnly Property Parent() As NormalResults
			Get
				Return _Parent
			End Get
		End Property
#End Region

		''' <summary>
		''' Gives generic hierarchy code the same NormalResults object as Parent, typed as
		''' IModelObject, so a walk up the tree needs no knowledge of this class.
		''' </summary>
		Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
			Get
				Return _Parent
			End Get
		End Property

#Region " Property to access schema object "

		''' <summary>
		''' The default constructor looks this up as the "FlowsAndSignals" child of the parent's
		''' schema, while the cloning constructor reuses the source's schema object. WriteText
		''' passes it to PermittedTrafficChecker to decide whether anything is written.
		''' </summary>
		Private ReadOnly _Schema As SchemaElement

		Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
			Get
				Return _Schema
			End Get
		End Property

#End Region
#Region " NormalFlowsAndSignals data objects "


#Region " Data object - CalculatedFlowEnteringLTS "

		''' <summary>
		''' Declaring the children WithEvents means each assignment in a constructor hooks
		''' DataObject_DataChanged to the new object, and each assignment of Nothing in Dispose
		''' unhooks it. A new value field must be added to the fields, both constructors, AddChild,
		''' WriteXml, WriteText, the Handles list and Dispose, or it will be silently skipped in
		''' that step.
		''' </summary>
		Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode

		''' <summary>
		''' Like every child getter below, this returns the same owned instance on each call, so
		''' callers change values in place; it returns Nothing after Dispose.
		''' </summary>
		<CollectionItem(True, False)> _
		Public ReadOnly Property CalculatedFlowEnteringLTS() As FlowPcuNode Implements IResultsFlowsAndSignals _
			.CalculatedFlowEnteringLTS
			Get
				Return _CalculatedFlowEnteringLTS
			End Get
		End Property

#End Region
#Region " Data object - CalculatedFlowOutOfLTS "

		Private WithEvents _CalculatedFlowOutOfLTS As FlowPcuNode

		<CollectionItem(True, False)> _
		Public ReadOnly Property CalculatedFlowOutOfLTS() As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowOutOfLTS
			Get
				Return _CalculatedFlowOutOfLTS
			End Get
		End Property

#End Region
#Region " Data object - FlowDiscrepancy "

		Private WithEvents _FlowDiscrepancy As FlowPcuNode

		<CollectionItem(True, False)> _
		Public ReadOnly Property FlowDiscrepancy() As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDiscrepancy
			Get
				Return _FlowDiscrepancy
			End Get
		End Property

#End Region
#Region " Data object - AdjustedFlowWarning "

		Private WithEvents _AdjustedFlowWarning As BoolDataItem

		<CollectionItem(True, False)> _
		Public ReadOnly Property AdjustedFlowWarning() As BoolDataItem Implements IResultsFlowsAndSignals.AdjustedFlowWarning
			Get
				Return _AdjustedFlowWarning
			End Get
		End Property

#End Region
#Region " Data object - CalculatedSatFlow "

		Private WithEvents _CalculatedSatFlow As FlowPcuNode

		<CollectionItem(True, False)> _
		Public ReadOnly Property CalculatedSatFlow() As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedSatFlow
			Get
				Return _CalculatedSatFlow
			End Get
		End Property

#End Region
#Region " Data object - CalculatedCapacity "

		Private WithEvents _CalculatedCapacity As FlowPcuNode

		<CollectionItem(True, False)> _
		Public ReadOnly Property CalculatedCapacity() As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedCapacity
			Get
				Return _CalculatedCapacity
			End Get
		End Property

#End Region
#Region " Data object - DegreeOfSaturation "

		Private WithEvents _DegreeOfSaturation As DoubleField

		<CollectionItem(True, False)> _
		Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements IResultsFlowsAndSignals.DegreeOfSaturation
			Get
				Return _DegreeOfSaturation
			End Get
		End Property

#End Region
#Region " Data object - DOSThresholdExceeded "

		Private WithEvents _DOSThresholdExceeded As BoolDataItem

		<CollectionItem(True, False)> _
		Public ReadOnly Property DOSThresholdExceeded() As BoolDataItem Implements IResultsFlowsAndSignals.DOSThresholdExceeded
			Get
				Return _DOSThresholdExceeded
			End Get
		End Property

#End Region
#Region " Data object - PracticalReserveCapacity "

		Private WithEvents _PracticalReserveCapacity As DoubleField

		<CollectionItem(True, False)> _
		Public ReadOnly Property PracticalReserveCapacity() As DoubleField Implements IResultsFlowsAndSignals _
			.PracticalReserveCapacity
			Get
				Return _PracticalReserveCapacity
			End Get
		End Property

#End Region
#Region " Data object - MeanModulusOfError "

		Private WithEvents _MeanModulusOfError As DoubleField

		<CollectionItem(True, False)> _
		Public ReadOnly Property MeanModulusOfError() As DoubleField Implements IResultsFlowsAndSignals.MeanModulusOfError
			Get
				Return _MeanModulusOfError
			End Get
		End Property

#End Region
#Region " Data object - FlowOnRed "

		''' <summary>
		''' The only ScalarNode child, so its copying, loading and text value go through
		''' ScalarNode's own CopyFrom, LoadFromXml and ToXmlValue rather than those of the flow or
		''' double types.
		''' </summary>
		Private WithEvents _FlowOnRed As ScalarNode

		<CollectionItem(True, False)> _
		Public ReadOnly Property FlowOnRed() As ScalarNode Implements IResultsFlowsAndSignals.FlowOnRed
			Get
				Return _FlowOnRed
			End Get
		End Property

#End Region
#Region " Data object - FlowDuringGreen "

		Private WithEvents _FlowDuringGreen As FlowPcuNode

		<CollectionItem(True, False)> _
		Public ReadOnly Property FlowDuringGreen() As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGreen
			Get
				Return _FlowDuringGreen
			End Get
		End Property

#End Region
#Region " Data object - FlowDuringAfterGreen "

		Private WithEvents _FlowDuringAfterGreen As FlowPcuNode

		<CollectionItem(True, False)> _
		Public ReadOnly Property FlowDuringAfterGreen() As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringAfterGreen
			Get
				Return _FlowDuringAfterGreen
			End Get
		End Property

#End Region
#Region " Data object - FlowDuringGapAccepting "

		Private WithEvents _FlowDuringGapAccepting As FlowPcuNode

		<CollectionItem(True, False)> _
		Public ReadOnly Property FlowDuringGapAccepting() As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGapAccepting
			Get
				Return _FlowDuringGapAccepting
			End Get
		End Property

#End Region
#Region " Data object - FlowDuringBeforeGreen "

		Private WithEvents _FlowDuringBeforeGreen As FlowPcuNode

		<CollectionItem(True, False)> _
		Public ReadOnly Property FlowDuringBeforeGreen() As FlowPcuNode Implements IResultsFlowsAndSignals. _
			FlowDuringBeforeGreen
			Get
				Return _FlowDuringBeforeGreen
			End Get
		End Property

#End Region
#Region " Data object - ActualGreen "

		Private WithEvents _ActualGreen As DoubleField

		<CollectionItem(True, False)> _
		Public ReadOnly Property ActualGreen() As DoubleField Implements IResultsFlowsAndSignals.ActualGreen
			Get
				Return _ActualGreen
			End Get
		End Property

#End Region
#Region " Data object - EffectiveGreen "

		Private WithEvents _EffectiveGreen As DoubleField

		<CollectionItem(True, False)> _
		Public ReadOnly Property EffectiveGreen() As DoubleField Implements IResultsFlowsAndSignals.EffectiveGreen
			Get
				Return _EffectiveGreen
			End Get
		End Property

#End Region

#End Region
#Region " Constructor with defaults "

		''' <summary>
		''' Equivalent to the two-argument constructor with SetDefaults True, so every child gets
		''' its initialised value.
		''' </summary>
		Public Sub New(ByVal parentIn As NormalResults)
			Me.New(parentIn, True)
		End Sub

		''' <summary>
		''' parentIn must not be Nothing, since its Schema is read at once; reading it on Nothing
		''' throws a NullReferenceException before any child exists.
		''' </summary>
		Public Sub New(ByVal parentIn As NormalResults, ByVal SetDefaults As Boolean)
			_Parent = parentIn

			' Each child below is then created from this object and its own name, in the same
			' order the other per-field methods use.
			_Schema = _Parent.Schema.Children("FlowsAndSignals")
			'Initialise the data objects for the constructor with default values
			Me._CalculatedFlowEnteringLTS = New FlowPcuNode( _
				Me, "CalculatedFlowEnteringLTS")
			Me._CalculatedFlowOutOfLTS = New FlowPcuNode( _
				Me, "CalculatedFlowOutOfLTS")
			Me._FlowDiscrepancy = New FlowPcuNode(Me, "FlowDiscrepancy")
			Me._AdjustedFlowWarning = New BoolDataItem(Me, "AdjustedFlowWarning")
			Me._CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")
			Me._CalculatedCapacity = New FlowPcuNode(Me, "CalculatedCapacity")
			Me._DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
			Me._DOSThresholdExceeded = New BoolDataItem(Me, "DOSThresholdExceeded")
			Me._PracticalReserveCapacity = New DoubleField(Me, _
				"PracticalReserveCapacity")
			Me._MeanModulusOfError = New DoubleField(Me, "MeanModulusOfError")
			Me._FlowOnRed = New ScalarNode(Me, "FlowOnRed")
			Me._FlowDuringGreen = New FlowPcuNode(Me, "FlowDuringGreen")
			Me._FlowDuringAfterGreen = New FlowPcuNode(Me, "FlowDuringAfterGreen")
			Me._FlowDuringGapAccepting = New FlowPcuNode(Me, "FlowDuringGapAccepting")
			Me._FlowDuringBeforeGreen = New FlowPcuNode(Me, "FlowDuringBeforeGreen")
			Me._ActualGreen = New DoubleField(Me, "ActualGreen")
			Me._EffectiveGreen = New DoubleField(Me, "EffectiveGreen")

			' With False the children exist but InitializeFieldValue is not run on them, so their
			' values come only from later calls such as WriteXml or AddChild.
			If SetDefaults Then
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowOutOfLTS)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDiscrepancy)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_AdjustedFlowWarning)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedCapacity)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_DOSThresholdExceeded)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanModulusOfError)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowOnRed)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGreen)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringAfterGreen)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGapAccepting)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringBeforeGreen)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_EffectiveGreen)

			End If
		End Sub

#End Region
#Region " ICloneableWithParent Implementation "

#Region " Constructor to clone this object to the new parent "

		''' <summary>
		''' Builds the same seventeen children with the source's schema objects but copies no
		''' values; Merge follows this with AddChild to fill them. A disposed itemToClone has
		''' Nothing fields, so reading their Schema throws.
		''' </summary>
		Public Sub New(ByVal parentIn As NormalResults, _
				ByVal itemToClone As NormalFlowsAndSignals)

			_Parent = parentIn
			' The schema object is shared with the source rather than looked up again from
			' parentIn's schema.
			_Schema = itemToClone.Schema

			Me._CalculatedFlowEnteringLTS = New FlowPcuNode( _
				Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
			Me._CalculatedFlowOutOfLTS = New FlowPcuNode( _
				Me, itemToClone._CalculatedFlowOutOfLTS.Schema)
			Me._FlowDiscrepancy = New FlowPcuNode( _
				Me, itemToClone._FlowDiscrepancy.Schema)
			Me._AdjustedFlowWarning = New BoolDataItem( _
				Me, itemToClone._AdjustedFlowWarning.Schema)
			Me._CalculatedSatFlow = New FlowPcuNode( _
				Me, itemToClone._CalculatedSatFlow.Schema)
			Me._CalculatedCapacity = New FlowPcuNode( _
				Me, itemToClone._CalculatedCapacity.Schema)
			Me._DegreeOfSaturation = New DoubleField( _
				Me, itemToClone._DegreeOfSaturation.Schema)
			Me._DOSThresholdExceeded = New BoolDataItem( _
				Me, itemToClone._DOSThresholdExceeded.Schema)
			Me._PracticalReserveCapacity = New DoubleField( _
				Me, itemToClone._PracticalReserveCapacity.Schema)
			Me._MeanModulusOfError = New DoubleField( _
				Me, itemToClone._MeanModulusOfError.Schema)
			Me._FlowOnRed = New ScalarNode( _
				Me, itemToClone._FlowOnRed.Schema)
			Me._FlowDuringGreen = New FlowPcuNode( _
				Me, itemToClone._FlowDuringGreen.Schema)
			Me._FlowDuringAfterGreen = New FlowPcuNode( _
				Me, itemToClone._FlowDuringAfterGreen.Schema)
			Me._FlowDuringGapAccepting = New FlowPcuNode( _
				Me, itemToClone._FlowDuringGapAccepting.Schema)
			Me._FlowDuringBeforeGreen = New FlowPcuNode( _
				Me, itemToClone._FlowDuringBeforeGreen.Schema)
			Me._ActualGreen = New DoubleField( _
				Me, itemToClone._ActualGreen.Schema)
			Me._EffectiveGreen = New DoubleField( _
				Me, itemToClone._EffectiveGreen.Schema)

		End Sub


#End Region
#Region " Public method to clone this object to the new parent "

		''' <summary>
		''' Returns a new, independent NormalFlowsAndSignals under parentIn whose values equal this
		''' object's; Me keeps its own children and is left unchanged.
		''' </summary>
		Public Function Merge(ByVal parentIn As IModelObject) As _
		IModelObject Implements IModelObject.Merge
			' CType throws an InvalidCastException when parentIn is not a NormalResults, so
			' nothing is created in that case.
			Dim parentData As NormalResults = CType(parentIn, NormalResults)
			Dim result As New NormalFlowsAndSignals(parentData, Me)
			' AddChild copies from its argument into the object it is called on, so here the
			' values flow from Me into result, not the other way round.
			result.AddChild(Me)
			Return result
		End Function

#End Region
#Region " Shallow copy the objects from me into another object "

		''' <summary>
		''' The data flows from the argument into Me, whatever the parameter name suggests. The
		''' argument must be a NormalFlowsAndSignals, or CType throws before anything is copied.
		''' </summary>
		Public Sub AddChild(ByVal itemToCopyTo As _
			IHierarchyNode) _
				 Implements IHierarchyNode.AddChild

			' Deal with the Data Objects
			With CType(itemToCopyTo, NormalFlowsAndSignals)
				' Each child copies from the same-named child of the argument; the pairs must
				' match in type, since FlowPcuNode, DoubleField, BoolDataItem and ScalarNode each
				' use their own CopyFrom.
				Me._CalculatedFlowEnteringLTS.CopyFrom(._CalculatedFlowEnteringLTS)
				Me._CalculatedFlowOutOfLTS.CopyFrom(._CalculatedFlowOutOfLTS)
				Me._FlowDiscrepancy.CopyFrom(._FlowDiscrepancy)
				Me._AdjustedFlowWarning.CopyFrom(._AdjustedFlowWarning)
				Me._CalculatedSatFlow.CopyFrom(._CalculatedSatFlow)
				Me._CalculatedCapacity.CopyFrom(._CalculatedCapacity)
				Me._DegreeOfSaturation.CopyFrom(._DegreeOfSaturation)
				Me._DOSThresholdExceeded.CopyFrom(._DOSThresholdExceeded)
				Me._PracticalReserveCapacity.CopyFrom( _
					._PracticalReserveCapacity)
				Me._MeanModulusOfError.CopyFrom(._MeanModulusOfError)
				Me._FlowOnRed.CopyFrom(._FlowOnRed)
				Me._FlowDuringGreen.CopyFrom(._FlowDuringGreen)
				Me._FlowDuringAfterGreen.CopyFrom(._FlowDuringAfterGreen)
				Me._FlowDuringGapAccepting.CopyFrom( _
					._FlowDuringGapAccepting)
				Me._FlowDuringBeforeGreen.CopyFrom( _
					._FlowDuringBeforeGreen)
				Me._ActualGreen.CopyFrom(._ActualGreen)
				Me._EffectiveGreen.CopyFrom(._EffectiveGreen)

			End With
		End Sub

#End Region
#End Region
#Region " IWriteableAsXml Implementation "

#Region " Read the attributes of this object from the given XmlNode "

		''' <summary>
		''' Despite the name, this reads values into the children. SelectSingleNode with a bare name
		''' finds a direct child element of node, so element order in the XML does not matter and
		''' only the first element of a duplicated name is used. A missing element leaves that
		''' child's current value, whether a default or an earlier load.
		''' </summary>
		Public Sub WriteXml(ByVal node As XmlNode) _
				Implements IModelObject.WriteXml

			Dim elem As XmlNode
			'Attempt to read the data object CalculatedFlowEnteringLTS
			elem = node.SelectSingleNode("CalculatedFlowEnteringLTS")
			' This Nothing check applies to every element below, so partial XML loads without
			' error and fills only the values present.
			If Not elem Is Nothing Then
				_CalculatedFlowEnteringLTS.LoadFromXml(elem)
			End If

			'Attempt to read the data object CalculatedFlowOutOfLTS
			elem = node.SelectSingleNode("CalculatedFlowOutOfLTS")
			If Not elem Is Nothing Then
				_CalculatedFlowOutOfLTS.LoadFromXml(elem)
			End If

			'Attempt to read the data object FlowDiscrepancy
			elem = node.SelectSingleNode("FlowDiscrepancy")
			If Not elem Is Nothing Then
				_FlowDiscrepancy.LoadFromXml(elem)
			End If

			'Attempt to read the data object AdjustedFlowWarning
			elem = node.SelectSingleNode("AdjustedFlowWarning")
			If Not elem Is Nothing Then
				' BoolDataItem children load through ReadXml, while the other child types use
				' LoadFromXml; the same split appears for DOSThresholdExceeded and in WriteText.
				_AdjustedFlowWarning.ReadXml(elem)
			End If

			'Attempt to read the data object CalculatedSatFlow
			elem = node.SelectSingleNode("CalculatedSatFlow")
			If Not elem Is Nothing Then
				_CalculatedSatFlow.LoadFromXml(elem)
			End If

			'Attempt to read the data object CalculatedCapacity
			elem = node.SelectSingleNode("CalculatedCapacity")
			If Not elem Is Nothing Then
				_CalculatedCapacity.LoadFromXml(elem)
			End If

			'Attempt to read the data object DegreeOfSaturation
			elem = node.SelectSingleNode("DegreeOfSaturation")
			If Not elem Is Nothing Then
				_DegreeOfSaturation.LoadFromXml(elem)
			End If

			'Attempt to read the data object DOSThresholdExceeded
			elem = node.SelectSingleNode("DOSThresholdExceeded")
			If Not elem Is Nothing Then
				_DOSThresholdExceeded.ReadXml(elem)
			End If

			'Attempt to read the data object PracticalReserveCapacity
			elem = node.SelectSingleNode("PracticalReserveCapacity")
			If Not elem Is Nothing Then
				_PracticalReserveCapacity.LoadFromXml(elem)
			End If

			'Attempt to read the data object MeanModulusOfError
			elem = node.SelectSingleNode("MeanModulusOfError")
			If Not elem Is Nothing Then
				_MeanModulusOfError.LoadFromXml(elem)
			End If

			'Attempt to read the data object FlowOnRed
			elem = node.SelectSingleNode("FlowOnRed")
			If Not elem Is Nothing Then
				_FlowOnRed.LoadFromXml(elem)
			End If

			'Attempt to read the data object FlowDuringGreen
			elem = node.SelectSingleNode("FlowDuringGreen")
			If Not elem Is Nothing Then
				_FlowDuringGreen.LoadFromXml(elem)
			End If

			'Attempt to read the data object FlowDuringAfterGreen
			elem = node.SelectSingleNode("FlowDuringAfterGreen")
			If Not elem Is Nothing Then
				_FlowDuringAfterGreen.LoadFromXml(elem)
			End If

			'Attempt to read the data object FlowDuringGapAccepting
			elem = node.SelectSingleNode("FlowDuringGapAccepting")
			If Not elem Is Nothing Then
				_FlowDuringGapAccepting.LoadFromXml(elem)
			End If

			'Attempt to read the data object FlowDuringBeforeGreen
			elem = node.SelectSingleNode("FlowDuringBeforeGreen")
			If Not elem Is Nothing Then
				_FlowDuringBeforeGreen.LoadFromXml(elem)
			End If

			'Attempt to read the data object ActualGreen
			elem = node.SelectSingleNode("ActualGreen")
			If Not elem Is Nothing Then
				_ActualGreen.LoadFromXml(elem)
			End If

			'Attempt to read the data object EffectiveGreen
			elem = node.SelectSingleNode("EffectiveGreen")
			If Not elem Is Nothing Then
				_EffectiveGreen.LoadFromXml(elem)
			End If

		End Sub

#End Region
#Region " Write the attributes of this object to the given streamWriter "

		Public Sub WriteText(ByVal writer As StreamWriter) _
				Implements IModelObject.WriteText

			' When the schema is not permitted nothing is written at all, not even the wrapper
			' element.
			If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
				' The opening tag ends its line, then every child element is written on one line
				' with no separators, and the closing tag ends that line. The element names match
				' those WriteXml looks for, so a written block can be read back.
				writer.WriteLine("<" & "FlowsAndSignals" & ">")

				'Write the data objects
				Dim val As String = _CalculatedFlowEnteringLTS.ToXmlValue
				' An empty value becomes a self-closing element. For example, a ToXmlValue of
				' "12.5" gives <CalculatedFlowEnteringLTS>12.5</CalculatedFlowEnteringLTS>, and ""
				' gives <CalculatedFlowEnteringLTS/>. The returned text is inserted exactly as it
				' comes back.
				If val = "" Then
					writer.Write("<CalculatedFlowEnteringLTS/>")
				Else
					writer.Write("<CalculatedFlowEnteringLTS>" & val & _
						"</CalculatedFlowEnteringLTS>")
				End If

				val = _CalculatedFlowOutOfLTS.ToXmlValue
				If val = "" Then
					writer.Write("<CalculatedFlowOutOfLTS/>")
				Else
					writer.Write("<CalculatedFlowOutOfLTS>" & val & _
						"</CalculatedFlowOutOfLTS>")
				End If

				val = _FlowDiscrepancy.ToXmlValue
				If val = "" Then
					writer.Write("<FlowDiscrepancy/>")
				Else
					writer.Write("<FlowDiscrepancy>" & val & _
						"</FlowDiscrepancy>")
				End If

				' Boolean children provide their text through WriteXml, which returns a string
				' here, instead of ToXmlValue.
				val = _AdjustedFlowWarning.WriteXml
				If val = "" Then
					writer.Write("<AdjustedFlowWarning/>")
				Else
					writer.Write("<AdjustedFlowWarning>" & val & _
						"</AdjustedFlowWarning>")
				End If

				val = _CalculatedSatFlow.ToXmlValue
				If val = "" Then
					writer.Write("<CalculatedSatFlow/>")
				Else
					writer.Write("<CalculatedSatFlow>" & val & _
						"</CalculatedSatFlow>")
				End If

				val = _CalculatedCapacity.ToXmlValue
				If val = "" Then
					writer.Write("<CalculatedCapacity/>")
				Else
					writer.Write("<CalculatedCapacity>" & val & _
						"</CalculatedCapacity>")
				End If

				val = _DegreeOfSaturation.ToXmlValue
				If val = "" Then
					writer.Write("<DegreeOfSaturation/>")
				Else
					writer.Write("<DegreeOfSaturation>" & val & _
						"</DegreeOfSaturation>")
				End If

				val = _DOSThresholdExceeded.WriteXml
				If val = "" Then
					writer.Write("<DOSThresholdExceeded/>")
				Else
					writer.Write("<DOSThresholdExceeded>" & val & _
						"</DOSThresholdExceeded>")
				End If

				val = _PracticalReserveCapacity.ToXmlValue
				If val = "" Then
					writer.Write("<PracticalReserveCapacity/>")
				Else
					writer.Write("<PracticalReserveCapacity>" & val & _
						"</PracticalReserveCapacity>")
				End If

				val = _MeanModulusOfError.ToXmlValue
				If val = "" Then
					writer.Write("<MeanModulusOfError/>")
				Else
					writer.Write("<MeanModulusOfError>" & val & _
						"</MeanModulusOfError>")
				End If

				' FlowOnRed's text comes from ScalarNode.ToXmlValue, handled with the same
				' empty-or-wrapped rule as the other children.
				val = _FlowOnRed.ToXmlValue
				If val = "" Then
					writer.Write("<FlowOnRed/>")
				Else
					writer.Write("<FlowOnRed>" & val & "</FlowOnRed>")
				End If

				val = _FlowDuringGreen.ToXmlValue
				If val = "" Then
					writer.Write("<FlowDuringGreen/>")
				Else
					writer.Write("<FlowDuringGreen>" & val & _
						"</FlowDuringGreen>")
				End If

				val = _FlowDuringAfterGreen.ToXmlValue
				If val = "" Then
					writer.Write("<FlowDuringAfterGreen/>")
				Else
					writer.Write("<FlowDuringAfterGreen>" & val & _
						"</FlowDuringAfterGreen>")
				End If

				val = _FlowDuringGapAccepting.ToXmlValue
				If val = "" Then
					writer.Write("<FlowDuringGapAccepting/>")
				Else
					writer.Write("<FlowDuringGapAccepting>" & val & _
						"</FlowDuringGapAccepting>")
				End If

				val = _FlowDuringBeforeGreen.ToXmlValue
				If val = "" Then
					writer.Write("<FlowDuringBeforeGreen/>")
				Else
					writer.Write( _
						"<FlowDuringBeforeGreen>" & val & _
						"</FlowDuringBeforeGreen>")
				End If

				val = _ActualGreen.ToXmlValue
				If val = "" Then
					writer.Write("<ActualGreen/>")
				Else
					writer.Write("<ActualGreen>" & val & _
						"</ActualGreen>")
				End If

				val = _EffectiveGreen.ToXmlValue
				If val = "" Then
					writer.Write("<EffectiveGreen/>")
				Else
					writer.Write("<EffectiveGreen>" & val & _
						"</EffectiveGreen>")
				End If

				' Closing the wrapper completes the block that began with the opening tag, so the
				' whole section is either fully written or, when not permitted, absent.
				writer.WriteLine("</" & "FlowsAndSignals" & ">")
			End If
		End Sub

#End Region
#End Region
#Region " Child data changed handling "

		''' <summary>
		''' One handler serves all seventeen children through the Handles list, so a child left out
		''' of the list still works but its changes are not relayed.
		''' </summary>
		Private Sub DataObject_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) _
				Handles _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedFlowOutOfLTS.DataChangedEvent, _
					_FlowDiscrepancy.DataChangedEvent, _AdjustedFlowWarning.DataChangedEvent, _
					_CalculatedSatFlow.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _
					_DegreeOfSaturation.DataChangedEvent, _DOSThresholdExceeded.DataChangedEvent, _
					_PracticalReserveCapacity.DataChangedEvent, _MeanModulusOfError.DataChangedEvent, _
					_FlowOnRed.DataChangedEvent, _FlowDuringGreen.DataChangedEvent, _
					_FlowDuringAfterGreen.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _
					_FlowDuringBeforeGreen.DataChangedEvent, _ActualGreen.DataChangedEvent, _
					_EffectiveGreen.DataChangedEvent
			' Passing the original sender lets listeners further up tell exactly which child
			' raised the change, rather than seeing this object as the source.
			RaiseEvent DataChangedEvent(sender, e)
		End Sub

#End Region
#Region " IDisposable implementation "

		''' <summary>
		''' Becomes True on the first call to Dispose(Boolean) and stays True; it is exposed through
		''' IsDisposed.
		''' </summary>
		Private _IsDisposed As Boolean = False 'To detect redundant calls

		''' <summary>
		''' Lets holders check before touching the children, which are Nothing after disposal.
		''' </summary>
		Public ReadOnly Property IsDisposed() As Boolean _
		Implements IModelObject.IsDisposed
			Get
				Return _IsDisposed
			End Get
		End Property
		' IDisposable
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			' The children are disposed only once and only when disposing is True; a repeated call
			' skips this block entirely.
			If Not _IsDisposed Then
				If disposing Then
					'Call our own dispose method on all disposable data objects
					_CalculatedFlowEnteringLTS.Dispose()
					' Setting a WithEvents field to Nothing also unhooks DataObject_DataChanged,
					' so a disposed child can no longer forward events through this object.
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

					' remove the parent reference
					_Parent = Nothing
				End If
			End If
			' Set outside both checks, so a call with disposing False also marks the object
			' disposed, and a later call with True will not dispose the children.
			_IsDisposed = True
		End Sub
		' This code added by Visual Basic to correctly implement the disposable pattern.
		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
			Dispose(True)
			' Tells the garbage collector not to finalize this object, since Dispose(True) has
			' already released the children.
			GC.SuppressFinalize(Me)
		End Sub
#End Region
	End Class

End Namespace
