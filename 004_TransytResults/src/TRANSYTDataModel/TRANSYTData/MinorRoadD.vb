' Holds one MinorRoadD record owned by a CrossRoad. The record has four DistanceNode values and an
' AnalysisSetDataGroup, each built against a child of the schema element named MinorRoadD. The
' constructor can apply defaults, WriteXml loads values from an XML node, and AddChild copies them
' from another instance. Merge uses the clone constructor and then AddChild to copy the record
' under a new parent. WriteText serialises the same children as XML text, and Item_DataChanged
' forwards child changes through DataChangedEvent.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData

Public Class MinorRoadD
	Implements IDisposable
	Implements IModelObject
	Implements IMembershipItem

	''' <summary>
	''' The CrossRoad holding this record; set to Nothing by Dispose.
	''' </summary>
	Private m_Parent As CrossRoad
	''' <summary>
	''' Fixed when the object is built, either from the parent's schema children or taken from the
	''' instance being cloned.
	''' </summary>
	Private ReadOnly m_Schema As SchemaElement
	Private m_IsInCollection As Boolean = False
	''' <summary>
	''' WithEvents hooks Item_DataChanged to the node on assignment, and releases the hook when
	''' Dispose assigns Nothing.
	''' </summary>
	Private WithEvents _crjWDA As DistanceNode
	Private WithEvents _crjWDC As DistanceNode
	Private WithEvents _crjVDA As DistanceNode
	Private WithEvents _crjVDC As DistanceNode
	Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
	''' <summary>
	''' Guard flag written by Dispose(Boolean) so the children are released at most once.
	''' </summary>
	Private m_Disposed As Boolean


	''' <summary>
	''' Event which can hook to get notified of change to this item
	''' </summary>
	Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent


	''' <summary>
	''' Reference back to the parents CrossRoad object which holds this item
	''' </summary>
	Public ReadOnly Property Parent() As CrossRoad
		Get
			Return m_Parent
		End Get
	End Property


	''' <summary>
	''' Reference back to the parents CrossRoad object which holds this item
	''' </summary>
	Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
		Get
			Return m_Parent
		End Get
	End Property


	''' <summary>
	''' The TRANSYT Schema item that describes this object
	''' </summary>
	Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
		Get
			Return m_Schema
		End Get
	End Property


	''' <summary>
	''' Indicates this element is a member of a collection
	''' </summary>
	Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
		Get
			Return m_IsInCollection
		End Get
		Set(ByVal value As Boolean)
			m_IsInCollection = value
		End Set
	End Property


	<CollectionItem(True, False)> Public ReadOnly Property crjWDA() As DistanceNode
		Get
			Return _crjWDA
		End Get
	End Property

	<CollectionItem(True, False)> Public ReadOnly Property crjWDC() As DistanceNode
		Get
			Return _crjWDC
		End Get
	End Property

	<CollectionItem(True, False)> Public ReadOnly Property crjVDA() As DistanceNode
		Get
			Return _crjVDA
		End Get
	End Property

	<CollectionItem(True, False)> Public ReadOnly Property crjVDC() As DistanceNode
		Get
			Return _crjVDC
		End Get
	End Property

	<CollectionItem(True, False)> Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem
		Get
			Return _AnalysisSetDataGroup
		End Get
	End Property


	Public Sub New(ByVal parentIn As CrossRoad)
		Me.New(parentIn, True)
	End Sub

	''' <summary>
	''' The parent's schema must contain a MinorRoadD child, because the schema is read by that
	''' name. When SetDefaults is True, only the four distance nodes receive initial values; the
	''' analysis group is left as created.
	''' </summary>
	Public Sub New(ByVal parentIn As CrossRoad, ByVal SetDefaults As Boolean)
		m_Parent = parentIn
		m_Schema = m_Parent.Schema.Children("MinorRoadD")
		_crjWDA = New DistanceNode(Me, "crj_WDA")
		_crjWDC = New DistanceNode(Me, "crj_WDC")
		_crjVDA = New DistanceNode(Me, "crj_VDA")
		_crjVDC = New DistanceNode(Me, "crj_VDC")
		_AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
		If SetDefaults Then
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_crjWDA)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_crjWDC)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_crjVDA)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_crjVDC)
		End If
	End Sub

	''' <summary>
	''' Builds children against itemToClone's schema elements without copying any values. Merge
	''' fills them in afterwards through AddChild.
	''' </summary>
	Public Sub New(ByVal parentIn As CrossRoad, ByVal itemToClone As MinorRoadD)
		m_Parent = parentIn
		m_Schema = itemToClone.Schema
		_crjWDA = New DistanceNode(Me, itemToClone._crjWDA.Schema)
		_crjWDC = New DistanceNode(Me, itemToClone._crjWDC.Schema)
		_crjVDA = New DistanceNode(Me, itemToClone._crjVDA.Schema)
		_crjVDC = New DistanceNode(Me, itemToClone._crjVDC.Schema)
		_AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
	End Sub


	Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
		Get
			Return m_Disposed
		End Get
	End Property

	''' <summary>
	''' The flag is set whether or not disposing is True, so after Dispose(False) the children are
	''' never released by a later call.
	''' </summary>
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		If Not m_Disposed Then
			If disposing Then
				_crjWDA.Dispose()
				_crjWDA = Nothing
				_crjWDC.Dispose()
				_crjWDC = Nothing
				_crjVDA.Dispose()
				_crjVDA = Nothing
				_crjVDC.Dispose()
				_crjVDC = Nothing
				_AnalysisSetDataGroup.Dispose()
				_AnalysisSetDataGroup = Nothing
				m_Parent = Nothing
			End If
		End If
		m_Disposed = True
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub


	''' <summary>
	''' Produces a copy attached to newParent: matching empty children first, then this instance's
	''' values through AddChild. The cast throws if newParent is not a CrossRoad.
	''' </summary>
	Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
		Dim parentObj As CrossRoad = CType(newParent, CrossRoad)
		Dim clone As New MinorRoadD(parentObj, Me)
		clone.AddChild(Me)
		Return clone
	End Function

	''' <summary>
	''' Requires a MinorRoadD source. The four distance values use CopyFrom, and the analysis group
	''' is combined through SimpleDataItem's own AddChild.
	''' </summary>
	Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
		Dim src As MinorRoadD = CType(source, MinorRoadD)
		_crjWDA.CopyFrom(src._crjWDA)
		_crjWDC.CopyFrom(src._crjWDC)
		_crjVDA.CopyFrom(src._crjVDA)
		_crjVDC.CopyFrom(src._crjVDC)
		_AnalysisSetDataGroup.AddChild(src._AnalysisSetDataGroup)
	End Sub

	''' <summary>
	''' Reads values from the given node rather than writing to it. Each child element is located by
	''' name, and a missing element leaves that child's value untouched.
	''' </summary>
	Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
		Dim wdaNode As XmlNode = node.SelectSingleNode("crj_WDA")
		If wdaNode IsNot Nothing Then
			_crjWDA.LoadFromXml(wdaNode)
		End If
		Dim wdcNode As XmlNode = node.SelectSingleNode("crj_WDC")
		If wdcNode IsNot Nothing Then
			_crjWDC.LoadFromXml(wdcNode)
		End If
		Dim vdaNode As XmlNode = node.SelectSingleNode("crj_VDA")
		If vdaNode IsNot Nothing Then
			_crjVDA.LoadFromXml(vdaNode)
		End If
		Dim vdcNode As XmlNode = node.SelectSingleNode("crj_VDC")
		If vdcNode IsNot Nothing Then
			_crjVDC.LoadFromXml(vdcNode)
		End If
		Dim groupNode As XmlNode = node.SelectSingleNode("AnalysisSetDataGroup")
		If groupNode IsNot Nothing Then
			_AnalysisSetDataGroup.ReadXml(groupNode)
		End If
	End Sub

	''' <summary>
	''' Produces output only when PermittedTrafficChecker allows this schema. Child elements are
	''' written on a single line between the opening and closing tag lines. An empty value becomes a
	''' self-closing tag, for example &lt;crj_WDA/&gt;; otherwise a text of 3 becomes
	''' &lt;crj_WDA&gt;3&lt;/crj_WDA&gt;.
	''' </summary>
	Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
		If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
			writer.WriteLine("<MinorRoadD>")
			Dim text As String = _crjWDA.ToXmlValue()
			If text = "" Then
				writer.Write("<crj_WDA/>")
			Else
				writer.Write("<crj_WDA>" & text & "</crj_WDA>")
			End If
			text = _crjWDC.ToXmlValue()
			If text = "" Then
				writer.Write("<crj_WDC/>")
			Else
				writer.Write("<crj_WDC>" & text & "</crj_WDC>")
			End If
			text = _crjVDA.ToXmlValue()
			If text = "" Then
				writer.Write("<crj_VDA/>")
			Else
				writer.Write("<crj_VDA>" & text & "</crj_VDA>")
			End If
			text = _crjVDC.ToXmlValue()
			If text = "" Then
				writer.Write("<crj_VDC/>")
			Else
				writer.Write("<crj_VDC>" & text & "</crj_VDC>")
			End If
			text = _AnalysisSetDataGroup.GetXmlText()
			If text = "" Then
				writer.Write("<AnalysisSetDataGroup/>")
			Else
				writer.Write("<AnalysisSetDataGroup>" & text & "</AnalysisSetDataGroup>")
			End If
			writer.WriteLine("</MinorRoadD>")
		End If
	End Sub


	''' <summary>
	''' Forwards the notification with the original child as sender, so listeners on this record can
	''' see which value changed.
	''' </summary>
	Private Sub Item_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) _
	  Handles _crjWDA.DataChangedEvent, _crjWDC.DataChangedEvent, _crjVDA.DataChangedEvent, _crjVDC.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
		RaiseEvent DataChangedEvent(sender, e)
	End Sub

End Class

End Namespace
