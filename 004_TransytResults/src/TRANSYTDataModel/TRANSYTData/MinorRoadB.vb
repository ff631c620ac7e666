' Holds one MinorRoadB record under a CrossRoad. The record has four DistanceNode values and an
' AnalysisSetDataGroup, and each is built against a child of the schema element looked up by the
' name MinorRoadB. Values arrive in three ways: as constructor defaults, from an XML node through
' WriteXml, or from another instance through AddChild. Merge pairs the clone constructor with
' AddChild to copy the record under a new parent. WriteText writes the same five children back out
' as XML text, and Item_DataChanged passes every child change up through DataChangedEvent.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData

Public Class MinorRoadB
	Implements IDisposable
	Implements IModelObject
	Implements IMembershipItem

	''' <summary>
	''' The owning CrossRoad; Dispose clears it, so Parent returns Nothing afterwards.
	''' </summary>
	Private m_Parent As CrossRoad
	''' <summary>
	''' Set once at construction, either by looking it up in the parent's schema or by reusing the
	''' schema of the instance being cloned.
	''' </summary>
	Private ReadOnly m_Schema As SchemaElement
	Private m_IsInCollection As Boolean = False
	''' <summary>
	''' WithEvents wires Item_DataChanged to each child when the field is assigned, and unwires it
	''' when Dispose sets the field to Nothing.
	''' </summary>
	Private WithEvents _crjWBC As DistanceNode
	Private WithEvents _crjWBA As DistanceNode
	Private WithEvents _crjVBC As DistanceNode
	Private WithEvents _crjVBA As DistanceNode
	Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
	''' <summary>
	''' Set by Dispose(Boolean); it stops the children from being released a second time.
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


	<CollectionItem(True, False)> Public ReadOnly Property crjWBC() As DistanceNode
		Get
			Return _crjWBC
		End Get
	End Property

	<CollectionItem(True, False)> Public ReadOnly Property crjWBA() As DistanceNode
		Get
			Return _crjWBA
		End Get
	End Property

	<CollectionItem(True, False)> Public ReadOnly Property crjVBC() As DistanceNode
		Get
			Return _crjVBC
		End Get
	End Property

	<CollectionItem(True, False)> Public ReadOnly Property crjVBA() As DistanceNode
		Get
			Return _crjVBA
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
	''' The parent's schema must already contain a child named MinorRoadB. SetDefaults initialises
	''' only the four distance nodes; the AnalysisSetDataGroup is created here but not given default
	''' values.
	''' </summary>
	Public Sub New(ByVal parentIn As CrossRoad, ByVal SetDefaults As Boolean)
		m_Parent = parentIn
		m_Schema = m_Parent.Schema.Children("MinorRoadB")
		_crjWBC = New DistanceNode(Me, "crj_WBC")
		_crjWBA = New DistanceNode(Me, "crj_WBA")
		_crjVBC = New DistanceNode(Me, "crj_VBC")
		_crjVBA = New DistanceNode(Me, "crj_VBA")
		_AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
		If SetDefaults Then
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_crjWBC)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_crjWBA)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_crjVBC)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(_crjVBA)
		End If
	End Sub

	''' <summary>
	''' Creates children with the same schema elements as itemToClone but copies no values. Merge
	''' calls AddChild straight afterwards to fill them in.
	''' </summary>
	Public Sub New(ByVal parentIn As CrossRoad, ByVal itemToClone As MinorRoadB)
		m_Parent = parentIn
		m_Schema = itemToClone.Schema
		_crjWBC = New DistanceNode(Me, itemToClone._crjWBC.Schema)
		_crjWBA = New DistanceNode(Me, itemToClone._crjWBA.Schema)
		_crjVBC = New DistanceNode(Me, itemToClone._crjVBC.Schema)
		_crjVBA = New DistanceNode(Me, itemToClone._crjVBA.Schema)
		_AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
	End Sub


	Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
		Get
			Return m_Disposed
		End Get
	End Property

	''' <summary>
	''' m_Disposed becomes True even when disposing is False. A later Dispose(True) will then skip
	''' releasing the children.
	''' </summary>
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		If Not m_Disposed Then
			If disposing Then
				_crjWBC.Dispose()
				_crjWBC = Nothing
				_crjWBA.Dispose()
				_crjWBA = Nothing
				_crjVBC.Dispose()
				_crjVBC = Nothing
				_crjVBA.Dispose()
				_crjVBA = Nothing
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
	''' The clone constructor builds matching empty children under newParent, then AddChild copies
	''' this instance's values into them. newParent must be a CrossRoad, or the cast throws.
	''' </summary>
	Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
		Dim parentObj As CrossRoad = CType(newParent, CrossRoad)
		Dim clone As New MinorRoadB(parentObj, Me)
		clone.AddChild(Me)
		Return clone
	End Function

	''' <summary>
	''' source must be a MinorRoadB. Distance values are copied with CopyFrom, while the analysis
	''' group goes through its own AddChild, so it follows whatever combining SimpleDataItem
	''' applies.
	''' </summary>
	Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
		Dim src As MinorRoadB = CType(source, MinorRoadB)
		_crjWBC.CopyFrom(src._crjWBC)
		_crjWBA.CopyFrom(src._crjWBA)
		_crjVBC.CopyFrom(src._crjVBC)
		_crjVBA.CopyFrom(src._crjVBA)
		_AnalysisSetDataGroup.AddChild(src._AnalysisSetDataGroup)
	End Sub

	''' <summary>
	''' Loads values from the given node into the children. Each child element is found by its tag
	''' name, and a child whose element is absent keeps its current value, so a partial node updates
	''' only what it contains.
	''' </summary>
	Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
		Dim wbcNode As XmlNode = node.SelectSingleNode("crj_WBC")
		If wbcNode IsNot Nothing Then
			_crjWBC.LoadFromXml(wbcNode)
		End If
		Dim wbaNode As XmlNode = node.SelectSingleNode("crj_WBA")
		If wbaNode IsNot Nothing Then
			_crjWBA.LoadFromXml(wbaNode)
		End If
		Dim vbcNode As XmlNode = node.SelectSingleNode("crj_VBC")
		If vbcNode IsNot Nothing Then
			_crjVBC.LoadFromXml(vbcNode)
		End If
		Dim vbaNode As XmlNode = node.SelectSingleNode("crj_VBA")
		If vbaNode IsNot Nothing Then
			_crjVBA.LoadFromXml(vbaNode)
		End If
		Dim groupNode As XmlNode = node.SelectSingleNode("AnalysisSetDataGroup")
		If groupNode IsNot Nothing Then
			_AnalysisSetDataGroup.ReadXml(groupNode)
		End If
	End Sub

	''' <summary>
	''' Writes nothing unless PermittedTrafficChecker allows this schema. The opening and closing
	''' tags each end a line, and the five child elements sit on one line between them. An empty
	''' value text gives a self-closing tag: empty gives &lt;crj_WBC/&gt;, while a text of 12.5
	''' gives &lt;crj_WBC&gt;12.5&lt;/crj_WBC&gt;.
	''' </summary>
	Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
		If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
			writer.WriteLine("<MinorRoadB>")
			Dim text As String = _crjWBC.ToXmlValue()
			If text = "" Then
				writer.Write("<crj_WBC/>")
			Else
				writer.Write("<crj_WBC>" & text & "</crj_WBC>")
			End If
			text = _crjWBA.ToXmlValue()
			If text = "" Then
				writer.Write("<crj_WBA/>")
			Else
				writer.Write("<crj_WBA>" & text & "</crj_WBA>")
			End If
			text = _crjVBC.ToXmlValue()
			If text = "" Then
				writer.Write("<crj_VBC/>")
			Else
				writer.Write("<crj_VBC>" & text & "</crj_VBC>")
			End If
			text = _crjVBA.ToXmlValue()
			If text = "" Then
				writer.Write("<crj_VBA/>")
			Else
				writer.Write("<crj_VBA>" & text & "</crj_VBA>")
			End If
			text = _AnalysisSetDataGroup.GetXmlText()
			If text = "" Then
				writer.Write("<AnalysisSetDataGroup/>")
			Else
				writer.Write("<AnalysisSetDataGroup>" & text & "</AnalysisSetDataGroup>")
			End If
			writer.WriteLine("</MinorRoadB>")
		End If
	End Sub


	''' <summary>
	''' Relays each child's notification unchanged, with the child kept as sender so listeners on
	''' this record can tell which value changed.
	''' </summary>
	Private Sub Item_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) _
	  Handles _crjWBC.DataChangedEvent, _crjWBA.DataChangedEvent, _crjVBC.DataChangedEvent, _crjVBA.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
		RaiseEvent DataChangedEvent(sender, e)
	End Sub

End Class

End Namespace
