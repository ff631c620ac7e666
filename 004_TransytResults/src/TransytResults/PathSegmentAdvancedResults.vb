' Holds the sixteen advanced result values for one path segment as child data nodes under a
' PathSegmentResults, and takes its own schema from the parent's "Advanced" child. Values come in
' through WriteXml, which reads each named child element, or through Merge and AddChild, which
' copy them from another instance. WriteText sends them out as an <Advanced> element when the
' schema is permitted. Changes in any field reach listeners through one handler as this object's
' DataChangedEvent. Dispose releases every field and detaches the parent, after which the field
' properties return Nothing.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
''' <summary>
''' Each instance is given one PathSegmentResults at construction and implements IResultsAdvanced by
''' exposing its sixteen fields as read-only properties.
''' </summary>
Public Class PathSegmentAdvancedResults
	Implements System.IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsAdvanced


#Region " Events "
	''' <summary>
	''' Raised for a change in any of the sixteen child fields; it carries the child that changed,
	''' not this object (see ChildItem_DataChangedEvent).
	''' </summary>
	Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region ' Events

#Region " Properties "
	''' <summary>
	''' Typed view of the owning results object; it is Nothing once Dispose has run with disposing
	''' True.
	''' </summary>
	Public ReadOnly Property Parent As PathSegmentResults
		Get
			Return m_ParentResults
		End Get
	End Property
	''' <summary>
	''' Private interface implementation, so code holding an IHierarchyNode sees the same parent as
	''' the public Parent property, typed as IModelObject.
	''' </summary>
	Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
		Get
			Return m_ParentResults
		End Get
	End Property

	Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
		Get
			Return m_Schema
		End Get
	End Property
#End Region ' Properties

#Region " Member Variables "
	''' <summary>
	''' Fixed at construction: it is either the parent's "Advanced" child schema or the schema of
	''' the object being cloned.
	''' </summary>
	Private ReadOnly m_Schema As SchemaElement
	''' <summary>
	''' Not ReadOnly because Dispose clears it to break the link back to the parent.
	''' </summary>
	Private m_ParentResults As PathSegmentResults
#End Region ' Member Variables

#Region " Constructors "
	''' <summary>
	''' Shortcut that always applies field defaults.
	''' </summary>
	Public Sub New(ByVal parentIn As PathSegmentResults)
		Me.New(parentIn, True)
	End Sub

	''' <summary>
	''' The schema is set first, so it is already in place when the fields are built; each field
	''' receives only Me and its element name. parentIn must not be Nothing, and its Schema must
	''' have an "Advanced" child. When SetDefaults is False, InitializeFieldValue is not called, so
	''' each field keeps whatever state its constructor gave it.
	''' </summary>
	Public Sub New(parentIn As PathSegmentResults, SetDefaults As Boolean)
		m_ParentResults = parentIn
		m_Schema = m_ParentResults.Schema.Children("Advanced")

		Me._DegreeOfSaturationPenalty = New DoubleField(Me, "DegreeOfSaturationPenalty")
		Me._PedGapAcceptingPenalty = New DoubleField(Me, "PedGapAcceptingPenalty")
		Me._WarmedUp = New BoolDataItem(Me, "WarmedUp")
		Me._WarmedUpError = New DoubleField(Me, "WarmedUpError")
		Me._Converged = New BoolDataItem(Me, "Converged")
		Me._ConvergenceMeasure = New DoubleField(Me, "ConvergenceMeasure")
		Me._MeanMaxQueueEoTS = New ScalarNode(Me, "MeanMaxQueueEoTS")
		Me._MaxEndOfGreenQueueEoTS = New ScalarNode(Me, "MaxEndOfGreenQueueEoTS")
		Me._MaxEndOfRedQueueEoTS = New ScalarNode(Me, "MaxEndOfRedQueueEoTS")
		Me._TxC = New IntNode(Me, "TxC")
		Me._TxCValid = New BoolDataItem(Me, "TxCValid")
		Me._PCUFactor = New DoubleField(Me, "PCUFactor")
		Me._CostOfPenalties = New DoubleField(Me, "CostOfPenalties")
		Me._ControllerStreamPenalties = New DoubleField(Me, "ControllerStreamPenalties")
		Me._UnweightedPerformanceIndex = New DoubleField(Me, "UnweightedPerformanceIndex")
		Me._PerformanceIndex = New DoubleField(Me, "PerformanceIndex")

		' InitializeFieldValue is applied to each of the sixteen fields. A field added to this
		' class must also be added here, in the clone constructor, AddChild, WriteXml, WriteText,
		' Dispose and the Handles list.
		If SetDefaults Then
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DegreeOfSaturationPenalty)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedGapAcceptingPenalty)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WarmedUp)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WarmedUpError)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Converged)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ConvergenceMeasure)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueueEoTS)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxEndOfGreenQueueEoTS)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxEndOfRedQueueEoTS)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TxC)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TxCValid)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PCUFactor)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CostOfPenalties)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllerStreamPenalties)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UnweightedPerformanceIndex)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PerformanceIndex)
		End If
	End Sub

	''' <summary>
	''' Builds fresh fields that reuse itemToClone's per-field schemas but copies no values; Merge
	''' follows it with AddChild to fill them. The WithEvents fields assigned here are hooked to
	''' this object's ChildItem_DataChangedEvent, so the clone raises its own events and not the
	''' source's.
	''' </summary>
	Public Sub New(ByVal parentIn As PathSegmentResults, ByVal itemToClone As PathSegmentAdvancedResults)
		m_ParentResults = parentIn
		m_Schema = itemToClone.Schema

		Me._DegreeOfSaturationPenalty = New DoubleField(Me, itemToClone._DegreeOfSaturationPenalty.Schema)
		Me._PedGapAcceptingPenalty = New DoubleField(Me, itemToClone._PedGapAcceptingPenalty.Schema)
		Me._WarmedUp = New BoolDataItem(Me, itemToClone._WarmedUp.Schema)
		Me._WarmedUpError = New DoubleField(Me, itemToClone._WarmedUpError.Schema)
		Me._Converged = New BoolDataItem(Me, itemToClone._Converged.Schema)
		Me._ConvergenceMeasure = New DoubleField(Me, itemToClone._ConvergenceMeasure.Schema)
		Me._MeanMaxQueueEoTS = New ScalarNode(Me, itemToClone._MeanMaxQueueEoTS.Schema)
		Me._MaxEndOfGreenQueueEoTS = New ScalarNode(Me, itemToClone._MaxEndOfGreenQueueEoTS.Schema)
		Me._MaxEndOfRedQueueEoTS = New ScalarNode(Me, itemToClone._MaxEndOfRedQueueEoTS.Schema)
		Me._TxC = New IntNode(Me, itemToClone._TxC.Schema)
		Me._TxCValid = New BoolDataItem(Me, itemToClone._TxCValid.Schema)
		Me._PCUFactor = New DoubleField(Me, itemToClone._PCUFactor.Schema)
		Me._CostOfPenalties = New DoubleField(Me, itemToClone._CostOfPenalties.Schema)
		Me._ControllerStreamPenalties = New DoubleField(Me, itemToClone._ControllerStreamPenalties.Schema)
		Me._UnweightedPerformanceIndex = New DoubleField(Me, itemToClone._UnweightedPerformanceIndex.Schema)
		Me._PerformanceIndex = New DoubleField(Me, itemToClone._PerformanceIndex.Schema)
	End Sub
#End Region ' Constructors

#Region " Disposal "
	''' <summary>
	''' Reflects m_Disposed; once it is True, the field properties return Nothing.
	''' </summary>
	Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
		Get
			Return m_Disposed
		End Get
	End Property
	''' <summary>
	''' Set by Dispose(Boolean) on every call, whatever the disposing flag.
	''' </summary>
	Private m_Disposed As Boolean
	'Implement IDisposable.
	'Do not make this method Overridable (virtual) because a derived
	'class should not be able to override this method.
	Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
		' Do not change this code.  Put clean-up code in Dispose(ByVal disposing As Boolean) below.
		Dispose(True)
		' Tells the runtime that no finalization is needed for this object, because Dispose(True)
		' has already done the clean-up.
		GC.SuppressFinalize(Me)
	End Sub

	'Dispose(ByVal disposing As Boolean) executes in two distinct scenarios.
	'If disposing equals true, the method has been called directly
	'or indirectly by a user's code. Managed and unmanaged resources
	'can be disposed.
	'If disposing equals false, the method has been called by the
	'runtime from inside the finalizer and you should not reference
	' other objects. Only unmanaged resources can be disposed.
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		'Add Me.Clean-up code here
		'Remember to call Dispose on your base class.
		If Not m_Disposed Then
			' Each field is disposed and then set to Nothing. Because the fields are WithEvents,
			' assigning Nothing also removes the ChildItem_DataChangedEvent handler from the old
			' field. The outer m_Disposed check makes a second Dispose call skip this block, so
			' Dispose is never called on Nothing.
			If disposing Then
				' Release all resources
				Me._DegreeOfSaturationPenalty.Dispose()
				Me._DegreeOfSaturationPenalty = Nothing
				Me._PedGapAcceptingPenalty.Dispose()
				Me._PedGapAcceptingPenalty = Nothing
				Me._WarmedUp.Dispose()
				Me._WarmedUp = Nothing
				Me._WarmedUpError.Dispose()
				Me._WarmedUpError = Nothing
				Me._Converged.Dispose()
				Me._Converged = Nothing
				Me._ConvergenceMeasure.Dispose()
				Me._ConvergenceMeasure = Nothing
				Me._MeanMaxQueueEoTS.Dispose()
				Me._MeanMaxQueueEoTS = Nothing
				Me._MaxEndOfGreenQueueEoTS.Dispose()
				Me._MaxEndOfGreenQueueEoTS = Nothing
				Me._MaxEndOfRedQueueEoTS.Dispose()
				Me._MaxEndOfRedQueueEoTS = Nothing
				Me._TxC.Dispose()
				Me._TxC = Nothing
				Me._TxCValid.Dispose()
				Me._TxCValid = Nothing
				Me._PCUFactor.Dispose()
				Me._PCUFactor = Nothing
				Me._CostOfPenalties.Dispose()
				Me._CostOfPenalties = Nothing
				Me._ControllerStreamPenalties.Dispose()
				Me._ControllerStreamPenalties = Nothing
				Me._UnweightedPerformanceIndex.Dispose()
				Me._UnweightedPerformanceIndex = Nothing
				Me._PerformanceIndex.Dispose()
				Me._PerformanceIndex = Nothing
				' Clearing the parent makes Parent and IHierarchyNode_Parent return Nothing from
				' here on.
				m_ParentResults = Nothing
			End If

			' Release unmanaged resources.
			' Set large fields to null.
			' Call Dispose on your base class.
		End If
		' Set even when disposing is False, so IsDisposed reports True after any call to
		' Dispose(Boolean).
		m_Disposed = True
	End Sub
#End Region ' Disposal

	''' <summary>
	''' Builds a copy under a new parent: the clone constructor gives it the same schemas, and
	''' AddChild then copies the values across. This object is not changed. An InvalidCastException
	''' is thrown if parent is not a PathSegmentResults.
	''' </summary>
	Public Function Merge(parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
		Dim parentCast As PathSegmentResults = DirectCast(parent, PathSegmentResults)
		' The clone constructor must run before AddChild so that newItem has fields to copy into.
		' It does not apply defaults, so every value in newItem comes from Me.
		Dim newItem As PathSegmentAdvancedResults = New PathSegmentAdvancedResults(parentCast, Me)
		newItem.AddChild(Me)
		Return newItem
	End Function

	''' <summary>
	''' Overwrites all sixteen values with those of item. It does not add or accumulate them. An
	''' InvalidCastException is thrown if item is not an PathSegmentAdvancedResults.
	''' </summary>
	Public Sub AddChild(item As IHierarchyNode) Implements IHierarchyNode.AddChild
		' Both objects must still hold their fields; on a disposed source or target the field
		' references are Nothing. Copies go field by field in the same order as the constructors.
		Dim itemCast As PathSegmentAdvancedResults = DirectCast(item, PathSegmentAdvancedResults)
		_DegreeOfSaturationPenalty.CopyFrom(itemCast._DegreeOfSaturationPenalty)
		_PedGapAcceptingPenalty.CopyFrom(itemCast._PedGapAcceptingPenalty)
		_WarmedUp.CopyFrom(itemCast._WarmedUp)
		_WarmedUpError.CopyFrom(itemCast._WarmedUpError)
		_Converged.CopyFrom(itemCast._Converged)
		_ConvergenceMeasure.CopyFrom(itemCast._ConvergenceMeasure)
		_MeanMaxQueueEoTS.CopyFrom(itemCast._MeanMaxQueueEoTS)
		_MaxEndOfGreenQueueEoTS.CopyFrom(itemCast._MaxEndOfGreenQueueEoTS)
		_MaxEndOfRedQueueEoTS.CopyFrom(itemCast._MaxEndOfRedQueueEoTS)
		_TxC.CopyFrom(itemCast._TxC)
		_TxCValid.CopyFrom(itemCast._TxCValid)
		_PCUFactor.CopyFrom(itemCast._PCUFactor)
		_CostOfPenalties.CopyFrom(itemCast._CostOfPenalties)
		_ControllerStreamPenalties.CopyFrom(itemCast._ControllerStreamPenalties)
		_UnweightedPerformanceIndex.CopyFrom(itemCast._UnweightedPerformanceIndex)
		_PerformanceIndex.CopyFrom(itemCast._PerformanceIndex)
	End Sub

	''' <summary>
	''' Reads values into the fields from the child elements of xmlNode. Each element is found by
	''' name with a relative XPath, which returns the first child element of that name. A missing
	''' element leaves that field as it was, so a partial node keeps earlier values or defaults.
	''' BoolDataItem fields use ReadXml and all others use LoadFromXml. The element names are the
	''' same ones WriteText emits.
	''' </summary>
	Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
		Dim itemNode As System.Xml.XmlNode
		' For example, if xmlNode is <Advanced><PCUFactor>1.5</PCUFactor></Advanced>, only the
		' PCUFactor lookup finds a node, and the other fifteen fields keep their current values.
		itemNode = xmlNode.SelectSingleNode("DegreeOfSaturationPenalty")
		If itemNode IsNot Nothing Then _DegreeOfSaturationPenalty.LoadFromXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("PedGapAcceptingPenalty")
		If itemNode IsNot Nothing Then _PedGapAcceptingPenalty.LoadFromXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("WarmedUp")
		If itemNode IsNot Nothing Then _WarmedUp.ReadXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("WarmedUpError")
		If itemNode IsNot Nothing Then _WarmedUpError.LoadFromXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("Converged")
		If itemNode IsNot Nothing Then _Converged.ReadXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("ConvergenceMeasure")
		If itemNode IsNot Nothing Then _ConvergenceMeasure.LoadFromXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("MeanMaxQueueEoTS")
		If itemNode IsNot Nothing Then _MeanMaxQueueEoTS.LoadFromXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("MaxEndOfGreenQueueEoTS")
		If itemNode IsNot Nothing Then _MaxEndOfGreenQueueEoTS.LoadFromXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("MaxEndOfRedQueueEoTS")
		If itemNode IsNot Nothing Then _MaxEndOfRedQueueEoTS.LoadFromXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("TxC")
		If itemNode IsNot Nothing Then _TxC.LoadFromXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("TxCValid")
		If itemNode IsNot Nothing Then _TxCValid.ReadXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("PCUFactor")
		If itemNode IsNot Nothing Then _PCUFactor.LoadFromXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("CostOfPenalties")
		If itemNode IsNot Nothing Then _CostOfPenalties.LoadFromXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("ControllerStreamPenalties")
		If itemNode IsNot Nothing Then _ControllerStreamPenalties.LoadFromXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("UnweightedPerformanceIndex")
		If itemNode IsNot Nothing Then _UnweightedPerformanceIndex.LoadFromXml(itemNode)
		itemNode = xmlNode.SelectSingleNode("PerformanceIndex")
		If itemNode IsNot Nothing Then _PerformanceIndex.LoadFromXml(itemNode)
	End Sub

	''' <summary>
	''' Writes an &lt;Advanced&gt; block only when PermittedTrafficChecker accepts this object and
	''' its schema; otherwise nothing is written, not even an empty element. The opening and closing
	''' tags end with a newline, while the sixteen field elements between them are written back to
	''' back on one line.
	''' </summary>
	Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
		If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
			streamWriter.WriteLine("<Advanced>")
			Dim xmlString As String
			xmlString = _DegreeOfSaturationPenalty.ToXmlValue()
			' An empty value string is written as a self-closing tag rather than an empty pair.
			' For example, an empty result gives <DegreeOfSaturationPenalty/>, while "0.5" gives
			' <DegreeOfSaturationPenalty>0.5</DegreeOfSaturationPenalty>. The string is inserted
			' exactly as the field returns it.
			If xmlString = "" Then
				streamWriter.Write("<DegreeOfSaturationPenalty/>")
			Else
				streamWriter.Write("<DegreeOfSaturationPenalty>" + xmlString + "</DegreeOfSaturationPenalty>")
			End If
			xmlString = _PedGapAcceptingPenalty.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<PedGapAcceptingPenalty/>")
			Else
				streamWriter.Write("<PedGapAcceptingPenalty>" + xmlString + "</PedGapAcceptingPenalty>")
			End If
			' BoolDataItem fields produce their text through WriteXml rather than ToXmlValue, and
			' the IntNode TxC below uses SaveToXml; the empty-string rule is the same for each.
			xmlString = _WarmedUp.WriteXml()
			If xmlString = "" Then
				streamWriter.Write("<WarmedUp/>")
			Else
				streamWriter.Write("<WarmedUp>" + xmlString + "</WarmedUp>")
			End If
			xmlString = _WarmedUpError.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<WarmedUpError/>")
			Else
				streamWriter.Write("<WarmedUpError>" + xmlString + "</WarmedUpError>")
			End If
			xmlString = _Converged.WriteXml()
			If xmlString = "" Then
				streamWriter.Write("<Converged/>")
			Else
				streamWriter.Write("<Converged>" + xmlString + "</Converged>")
			End If
			xmlString = _ConvergenceMeasure.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<ConvergenceMeasure/>")
			Else
				streamWriter.Write("<ConvergenceMeasure>" + xmlString + "</ConvergenceMeasure>")
			End If
			xmlString = _MeanMaxQueueEoTS.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<MeanMaxQueueEoTS/>")
			Else
				streamWriter.Write("<MeanMaxQueueEoTS>" + xmlString + "</MeanMaxQueueEoTS>")
			End If
			xmlString = _MaxEndOfGreenQueueEoTS.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<MaxEndOfGreenQueueEoTS/>")
			Else
				streamWriter.Write("<MaxEndOfGreenQueueEoTS>" + xmlString + "</MaxEndOfGreenQueueEoTS>")
			End If
			xmlString = _MaxEndOfRedQueueEoTS.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<MaxEndOfRedQueueEoTS/>")
			Else
				streamWriter.Write("<MaxEndOfRedQueueEoTS>" + xmlString + "</MaxEndOfRedQueueEoTS>")
			End If
			xmlString = _TxC.SaveToXml()
			If xmlString = "" Then
				streamWriter.Write("<TxC/>")
			Else
				streamWriter.Write("<TxC>" + xmlString + "</TxC>")
			End If
			xmlString = _TxCValid.WriteXml()
			If xmlString = "" Then
				streamWriter.Write("<TxCValid/>")
			Else
				streamWriter.Write("<TxCValid>" + xmlString + "</TxCValid>")
			End If
			xmlString = _PCUFactor.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<PCUFactor/>")
			Else
				streamWriter.Write("<PCUFactor>" + xmlString + "</PCUFactor>")
			End If
			xmlString = _CostOfPenalties.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<CostOfPenalties/>")
			Else
				streamWriter.Write("<CostOfPenalties>" + xmlString + "</CostOfPenalties>")
			End If
			xmlString = _ControllerStreamPenalties.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<ControllerStreamPenalties/>")
			Else
				streamWriter.Write("<ControllerStreamPenalties>" + xmlString + "</ControllerStreamPenalties>")
			End If
			xmlString = _UnweightedPerformanceIndex.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<UnweightedPerformanceIndex/>")
			Else
				streamWriter.Write("<UnweightedPerformanceIndex>" + xmlString + "</UnweightedPerformanceIndex>")
			End If
			xmlString = _PerformanceIndex.ToXmlValue()
			If xmlString = "" Then
				streamWriter.Write("<PerformanceIndex/>")
			Else
				streamWriter.Write("<PerformanceIndex>" + xmlString + "</PerformanceIndex>")
			End If
			' The closing tag is written with WriteLine, so whatever is written next to the stream
			' starts on a new line.
			streamWriter.WriteLine("</Advanced>")
		End If
	End Sub

	''' <summary>
	''' One handler serves all sixteen fields through the Handles list. It re-raises the event with
	''' the originating child as item, so listeners can tell which value changed. A new WithEvents
	''' field must be added to this list, or its changes will not be forwarded.
	''' </summary>
	Private Sub ChildItem_DataChangedEvent(item As IHierarchyNode, e As IDataChangeArgs) Handles _DegreeOfSaturationPenalty.DataChangedEvent,
			_PedGapAcceptingPenalty.DataChangedEvent, _WarmedUp.DataChangedEvent, _WarmedUpError.DataChangedEvent,
			_Converged.DataChangedEvent, _ConvergenceMeasure.DataChangedEvent, _MeanMaxQueueEoTS.DataChangedEvent,
			_MaxEndOfGreenQueueEoTS.DataChangedEvent, _MaxEndOfRedQueueEoTS.DataChangedEvent, _TxC.DataChangedEvent,
			_TxCValid.DataChangedEvent, _PCUFactor.DataChangedEvent, _CostOfPenalties.DataChangedEvent,
			_ControllerStreamPenalties.DataChangedEvent, _UnweightedPerformanceIndex.DataChangedEvent,
			_PerformanceIndex.DataChangedEvent
		' pass events from children to parent
		RaiseEvent DataChangedEvent(item, e)
	End Sub

#Region "Results values for each time step (EoTS)"

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property DegreeOfSaturationPenalty As DoubleField Implements IResultsAdvanced.DegreeOfSaturationPenalty
		Get
			Return Me._DegreeOfSaturationPenalty
		End Get
	End Property
	''' <summary>
	''' WithEvents, so the Handles clause on ChildItem_DataChangedEvent attaches to whatever field
	''' object is assigned here, in either constructor.
	''' </summary>
	Private WithEvents _DegreeOfSaturationPenalty As DoubleField

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property PedGapAcceptingPenalty As DoubleField Implements IResultsAdvanced.PedGapAcceptingPenalty
		Get
			Return Me._PedGapAcceptingPenalty
		End Get
	End Property
	Private WithEvents _PedGapAcceptingPenalty As DoubleField

	''' <summary>
	''' Boolean results are BoolDataItem fields, which WriteXml and WriteText handle through ReadXml
	''' and WriteXml instead of LoadFromXml and ToXmlValue.
	''' </summary>
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property WarmedUp As BoolDataItem Implements IResultsAdvanced.WarmedUp
		Get
			Return Me._WarmedUp
		End Get
	End Property
	Private WithEvents _WarmedUp As BoolDataItem

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property WarmedUpError As DoubleField Implements IResultsAdvanced.WarmedUpError
		Get
			Return Me._WarmedUpError
		End Get
	End Property
	Private WithEvents _WarmedUpError As DoubleField

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property Converged As BoolDataItem Implements IResultsAdvanced.Converged
		Get
			Return Me._Converged
		End Get
	End Property
	Private WithEvents _Converged As BoolDataItem

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property ConvergenceMeasure As DoubleField Implements IResultsAdvanced.ConvergenceMeasure
		Get
			Return Me._ConvergenceMeasure
		End Get
	End Property
	Private WithEvents _ConvergenceMeasure As DoubleField

	''' <summary>
	''' The three queue results are ScalarNode fields rather than DoubleField, but they are
	''' serialized with the same LoadFromXml and ToXmlValue calls.
	''' </summary>
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property MeanMaxQueueEoTS As ScalarNode Implements IResultsAdvanced.MeanMaxQueueEoTS
		Get
			Return Me._MeanMaxQueueEoTS
		End Get
	End Property
	Private WithEvents _MeanMaxQueueEoTS As ScalarNode

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property MaxEndOfGreenQueueEoTS As ScalarNode Implements IResultsAdvanced.MaxEndOfGreenQueueEoTS
		Get
			Return Me._MaxEndOfGreenQueueEoTS
		End Get
	End Property
	Private WithEvents _MaxEndOfGreenQueueEoTS As ScalarNode

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property MaxEndOfRedQueueEoTS As ScalarNode Implements IResultsAdvanced.MaxEndOfRedQueueEoTS
		Get
			Return Me._MaxEndOfRedQueueEoTS
		End Get
	End Property
	Private WithEvents _MaxEndOfRedQueueEoTS As ScalarNode

	''' <summary>
	''' The only integer result; WriteText gets its text from SaveToXml, and WriteXml loads it with
	''' LoadFromXml.
	''' </summary>
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TxC As IntNode Implements IResultsAdvanced.TxC
		Get
			Return Me._TxC
		End Get
	End Property
	Private WithEvents _TxC As IntNode

	''' <summary>
	''' TxCValid is stored, loaded, copied and written separately from TxC; nothing in this class
	''' keeps the two consistent.
	''' </summary>
	<Core.CollectionItem(True, False)>
	Public ReadOnly Property TxCValid As BoolDataItem Implements IResultsAdvanced.TxCValid
		Get
			Return Me._TxCValid
		End Get
	End Property
	Private WithEvents _TxCValid As BoolDataItem

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property PCUFactor As DoubleField Implements IResultsAdvanced.PCUFactor
		Get
			Return Me._PCUFactor
		End Get
	End Property
	Private WithEvents _PCUFactor As DoubleField

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property CostOfPenalties As DoubleField Implements IResultsAdvanced.CostOfPenalties
		Get
			Return Me._CostOfPenalties
		End Get
	End Property
	Private WithEvents _CostOfPenalties As DoubleField

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property ControllerStreamPenalties As DoubleField Implements IResultsAdvanced.ControllerStreamPenalties
		Get
			Return Me._ControllerStreamPenalties
		End Get
	End Property
	Private WithEvents _ControllerStreamPenalties As DoubleField

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property UnweightedPerformanceIndex As DoubleField Implements IResultsAdvanced.UnweightedPerformanceIndex
		Get
			Return Me._UnweightedPerformanceIndex
		End Get
	End Property
	Private WithEvents _UnweightedPerformanceIndex As DoubleField

	<Core.CollectionItem(True, False)>
	Public ReadOnly Property PerformanceIndex As DoubleField Implements IResultsAdvanced.PerformanceIndex
		Get
			Return Me._PerformanceIndex
		End Get
	End Property
	''' <summary>
	''' Last of the sixteen fields. The declaration order here matches the order used by the
	''' constructors, AddChild, WriteXml, WriteText and Dispose.
	''' </summary>
	Private WithEvents _PerformanceIndex As DoubleField

#End Region

End Class
End Namespace
