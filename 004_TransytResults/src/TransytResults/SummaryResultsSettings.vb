' Keeps eleven on/off settings for summary results columns as one node under an OptionsSection,
' each held in its own BoolDataItem. A node is built in one of two ways: from the parent's schema,
' with defaults applied unless asked not to, or as an empty clone that shares another node's
' schemas, which Merge then fills through AddChild. After construction, WriteXml loads values from
' XML child elements matched by name, and WriteText writes them back out as a SummaryResults
' element when the schema is permitted. Change notices from every item are re-raised as this
' node's DataChangedEvent. Dispose releases the items and the parent link, and the other members
' must not be used after that.
Imports System.IO
Imports System.Xml
Imports Core
Imports Utilities
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
''' <summary>
''' Holds one on/off setting per summary results column. Each setting is a BoolDataItem, and its
''' change notices are re-raised as this node's DataChangedEvent.
''' </summary>
Public Class SummaryResultsSettings
    Implements IModelObject
    Implements IDisposable

	''' <summary>
	''' Raised only by OnItemDataChanged, so it fires once for each change notice that any of the
	''' eleven items raises. Nothing in this class raises it for its own fields.
	''' </summary>
	Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

	''' <summary>
	''' Set once by each constructor and cleared by Dispose. The public Parent and the interface
	''' IParent both read this field.
	''' </summary>
	Private m_Parent As OptionsSection
	Public ReadOnly Property Parent As OptionsSection
		Get
			Return m_Parent
		End Get
	End Property
	''' <summary>
	''' Returns the same parent as Parent, exposed only through IHierarchyNode.
	''' </summary>
	Private ReadOnly Property IParent As IModelObject Implements IHierarchyNode.Parent
		Get
			Return m_Parent
		End Get
	End Property

	''' <summary>
	''' ReadOnly, so only a constructor can set it. It comes either from the parent's SummaryResults
	''' child schema or from the clone source. WriteText hands it to the permitted check.
	''' </summary>
	Private ReadOnly m_Schema As SchemaElement
	Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
		Get
			Return m_Schema
		End Get
	End Property

	''' <summary>
	''' Because these fields are WithEvents, assigning an item attaches OnItemDataChanged to it, and
	''' assigning Nothing in Dispose detaches it. Each item is created with Me as its owner.
	''' </summary>
	Private WithEvents _SummaryResultsShowAllSets As BoolDataItem
	Private WithEvents _SummaryResultsShowCollections As BoolDataItem
	Private WithEvents _SummaryResultsShowAnalysisDemandSetID As BoolDataItem
	Private WithEvents _SummaryResultsShowCycleTime As BoolDataItem
	Private WithEvents _SummaryResultsShowPI As BoolDataItem
	Private WithEvents _SummaryResultsShowPIunweighted As BoolDataItem
	Private WithEvents _SummaryResultsShowAverageSpeed As BoolDataItem
	Private WithEvents _SummaryResultsShowTotalDelay As BoolDataItem
	Private WithEvents _SummaryResultsShowHighestDOS As BoolDataItem
	Private WithEvents _SummaryResultsShowNumberOversaturated As BoolDataItem
	Private WithEvents _SummaryResultsShowWithinCapacity As BoolDataItem

	''' <summary>
	''' Each property returns the live item itself, not a copy of its value. A caller that changes
	''' the setting through it changes this node, and any change notice the item raises is re-raised
	''' here.
	''' </summary>
	<CollectionItem(True, False)> Public ReadOnly Property SummaryResultsShowAllSets As BoolDataItem
		Get
			Return _SummaryResultsShowAllSets
		End Get
	End Property
	<CollectionItem(True, False)> Public ReadOnly Property SummaryResultsShowCollections As BoolDataItem
		Get
			Return _SummaryResultsShowCollections
		End Get
	End Property
	<CollectionItem(True, False)> Public ReadOnly Property SummaryResultsShowAnalysisDemandSetID As BoolDataItem
		Get
			Return _SummaryResultsShowAnalysisDemandSetID
		End Get
	End Property
	<CollectionItem(True, False)> Public ReadOnly Property SummaryResultsShowCycleTime As BoolDataItem
		Get
			Return _SummaryResultsShowCycleTime
		End Get
	End Property
	<CollectionItem(True, False)> Public ReadOnly Property SummaryResultsShowPI As BoolDataItem
		Get
			Return _SummaryResultsShowPI
		End Get
	End Property
	<CollectionItem(True, False)> Public ReadOnly Property SummaryResultsShowPIunweighted As BoolDataItem
		Get
			Return _SummaryResultsShowPIunweighted
		End Get
	End Property
	<CollectionItem(True, False)> Public ReadOnly Property SummaryResultsShowAverageSpeed As BoolDataItem
		Get
			Return _SummaryResultsShowAverageSpeed
		End Get
	End Property
	<CollectionItem(True, False)> Public ReadOnly Property SummaryResultsShowTotalDelay As BoolDataItem
		Get
			Return _SummaryResultsShowTotalDelay
		End Get
	End Property
	<CollectionItem(True, False)> Public ReadOnly Property SummaryResultsShowHighestDOS As BoolDataItem
		Get
			Return _SummaryResultsShowHighestDOS
		End Get
	End Property
	<CollectionItem(True, False)> Public ReadOnly Property SummaryResultsShowNumberOversaturated As BoolDataItem
		Get
			Return _SummaryResultsShowNumberOversaturated
		End Get
	End Property
	<CollectionItem(True, False)> Public ReadOnly Property SummaryResultsShowWithinCapacity As BoolDataItem
		Get
			Return _SummaryResultsShowWithinCapacity
		End Get
	End Property

	Public Sub New(ByVal parentIn As OptionsSection)
		' Defaults are applied on this path.
		Me.New(parentIn, True)
	End Sub
	''' <summary>
	''' m_Parent has to be assigned before the schema lookup, because the lookup reads it. The items
	''' are created before the defaults step, so InitializeFieldValue receives live items.
	''' </summary>
	Public Sub New(ByVal parentIn As OptionsSection, ByVal SetDefaults As Boolean)
		m_Parent = parentIn
		' Needs a non-null parent whose schema has a SummaryResults child.
		m_Schema = m_Parent.Schema.Children("SummaryResults")

		' These names match the child element names used by the XML load and by WriteText. Keep
		' all three places in step when adding or renaming a setting.
		_SummaryResultsShowAllSets = New BoolDataItem(Me, "SummaryResultsShowAllSets")
		_SummaryResultsShowCollections = New BoolDataItem(Me, "SummaryResultsShowCollections")
		_SummaryResultsShowAnalysisDemandSetID = New BoolDataItem(Me, "SummaryResultsShowAnalysisDemandSetID")
		_SummaryResultsShowCycleTime = New BoolDataItem(Me, "SummaryResultsShowCycleTime")
		_SummaryResultsShowPI = New BoolDataItem(Me, "SummaryResultsShowPI")
		_SummaryResultsShowPIunweighted = New BoolDataItem(Me, "SummaryResultsShowPIunweighted")
		_SummaryResultsShowAverageSpeed = New BoolDataItem(Me, "SummaryResultsShowAverageSpeed")
		_SummaryResultsShowTotalDelay = New BoolDataItem(Me, "SummaryResultsShowTotalDelay")
		_SummaryResultsShowHighestDOS = New BoolDataItem(Me, "SummaryResultsShowHighestDOS")
		_SummaryResultsShowNumberOversaturated = New BoolDataItem(Me, "SummaryResultsShowNumberOversaturated")
		_SummaryResultsShowWithinCapacity = New BoolDataItem(Me, "SummaryResultsShowWithinCapacity")

		' With SetDefaults False, the items keep whatever BoolDataItem's constructor gives them.
		If SetDefaults = True Then
			' The items are already assigned at this point, so OnItemDataChanged is attached. Any
			' change notice raised while defaults are applied therefore passes up through
			' DataChangedEvent.
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SummaryResultsShowAllSets)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SummaryResultsShowCollections)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SummaryResultsShowAnalysisDemandSetID)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SummaryResultsShowCycleTime)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SummaryResultsShowPI)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SummaryResultsShowPIunweighted)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SummaryResultsShowAverageSpeed)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SummaryResultsShowTotalDelay)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SummaryResultsShowHighestDOS)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SummaryResultsShowNumberOversaturated)
			DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SummaryResultsShowWithinCapacity)
		End If
	End Sub
	''' <summary>
	''' Takes the schemas from itemToClone instead of looking them up under parentIn. It copies no
	''' values and applies no defaults; Merge fills in the values afterwards through AddChild.
	''' </summary>
	Public Sub New(ByVal parentIn As OptionsSection, ByVal itemToClone As SummaryResultsSettings)
		m_Parent = parentIn
		' Shares the source's schema object rather than looking one up, so parentIn does not need
		' a SummaryResults child schema on this path.
		m_Schema = itemToClone.Schema

		' Reads the source's item fields. The source must not be disposed, because Dispose sets
		' those fields to Nothing and the .Schema access would then throw NullReferenceException.
		_SummaryResultsShowAllSets = New BoolDataItem(Me, itemToClone._SummaryResultsShowAllSets.Schema)
		_SummaryResultsShowCollections = New BoolDataItem(Me, itemToClone._SummaryResultsShowCollections.Schema)
		_SummaryResultsShowAnalysisDemandSetID = New BoolDataItem(Me, itemToClone._SummaryResultsShowAnalysisDemandSetID.Schema)
		_SummaryResultsShowCycleTime = New BoolDataItem(Me, itemToClone._SummaryResultsShowCycleTime.Schema)
		_SummaryResultsShowPI = New BoolDataItem(Me, itemToClone._SummaryResultsShowPI.Schema)
		_SummaryResultsShowPIunweighted = New BoolDataItem(Me, itemToClone._SummaryResultsShowPIunweighted.Schema)
		_SummaryResultsShowAverageSpeed = New BoolDataItem(Me, itemToClone._SummaryResultsShowAverageSpeed.Schema)
		_SummaryResultsShowTotalDelay = New BoolDataItem(Me, itemToClone._SummaryResultsShowTotalDelay.Schema)
		_SummaryResultsShowHighestDOS = New BoolDataItem(Me, itemToClone._SummaryResultsShowHighestDOS.Schema)
		_SummaryResultsShowNumberOversaturated = New BoolDataItem(Me, itemToClone._SummaryResultsShowNumberOversaturated.Schema)
		_SummaryResultsShowWithinCapacity = New BoolDataItem(Me, itemToClone._SummaryResultsShowWithinCapacity.Schema)
	End Sub

	''' <summary>
	''' Starts False, and only Dispose(Boolean) sets it.
	''' </summary>
	Private mbIsDisposed As Boolean
	Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
		Get
			Return mbIsDisposed
		End Get
	End Property

	''' <summary>
	''' Guarded by mbIsDisposed so repeated calls do nothing. Setting the WithEvents fields to
	''' Nothing also detaches OnItemDataChanged from each item. After disposal, Parent and every
	''' item property return Nothing.
	''' </summary>
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		If mbIsDisposed = False Then
			' When disposing is False, the items and parent are left as they are, yet the flag
			' below still marks the node as disposed.
			If disposing = True Then
				Me._SummaryResultsShowAllSets.Dispose()
				Me._SummaryResultsShowAllSets = Nothing
				Me._SummaryResultsShowCollections.Dispose()
				Me._SummaryResultsShowCollections = Nothing
				Me._SummaryResultsShowAnalysisDemandSetID.Dispose()
				Me._SummaryResultsShowAnalysisDemandSetID = Nothing
				Me._SummaryResultsShowCycleTime.Dispose()
				Me._SummaryResultsShowCycleTime = Nothing
				Me._SummaryResultsShowPI.Dispose()
				Me._SummaryResultsShowPI = Nothing
				Me._SummaryResultsShowPIunweighted.Dispose()
				Me._SummaryResultsShowPIunweighted = Nothing
				Me._SummaryResultsShowAverageSpeed.Dispose()
				Me._SummaryResultsShowAverageSpeed = Nothing
				Me._SummaryResultsShowTotalDelay.Dispose()
				Me._SummaryResultsShowTotalDelay = Nothing
				Me._SummaryResultsShowHighestDOS.Dispose()
				Me._SummaryResultsShowHighestDOS = Nothing
				Me._SummaryResultsShowNumberOversaturated.Dispose()
				Me._SummaryResultsShowNumberOversaturated = Nothing
				Me._SummaryResultsShowWithinCapacity.Dispose()
				Me._SummaryResultsShowWithinCapacity = Nothing

				' Cleared after the items, so Parent returns Nothing once disposal has finished.
				Me.m_Parent = Nothing
			End If
		End If
		' Sits outside both Ifs, so a call with disposing False also sets it and blocks any later
		' Dispose(True) from releasing the items.
		mbIsDisposed = True
	End Sub
	Public Sub Dispose() Implements IDisposable.Dispose
		Me.Dispose(True)
		' Tells the runtime not to run a finalizer for this object, because Dispose(True) has
		' already done the cleanup.
		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' Builds a copy attached to parentIn. The clone constructor shares this instance's schemas,
	''' then AddChild copies every value across.
	''' </summary>
	Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
		' parentIn is typed IModelObject but is passed to a constructor that takes OptionsSection,
		' so at run time it must be an OptionsSection or the conversion fails. The new node holds
		' its own BoolDataItems, and only their schemas are shared with Me.
		Dim newItem As New SummaryResultsSettings(parentIn, Me)
		' Copies Me's values into the new node. For example, if Me has SummaryResultsShowPI set
		' on, newItem ends up with it on, while Me keeps its own items and its own parent.
		newItem.AddChild(Me)
		Return newItem
	End Function
	''' <summary>
	''' Overwrites each value with the one from itemIn rather than combining them. itemIn must be a
	''' SummaryResultsSettings, or the conversion throws InvalidCastException.
	''' </summary>
	Public Sub AddChild(ByVal itemIn As IHierarchyNode) Implements IHierarchyNode.AddChild
		' Both nodes must still hold their items, meaning neither has been disposed. Each target
		' item copies from the same-named source item, field by field.
		Dim itemToClone As SummaryResultsSettings = itemIn

		' CopyFrom runs on the target item, so any change notice it raises comes from newItem's
		' item and is re-raised by newItem, not by itemToClone.
		_SummaryResultsShowAllSets.CopyFrom(itemToClone._SummaryResultsShowAllSets)
		_SummaryResultsShowCollections.CopyFrom(itemToClone._SummaryResultsShowCollections)
		_SummaryResultsShowAnalysisDemandSetID.CopyFrom(itemToClone._SummaryResultsShowAnalysisDemandSetID)
		_SummaryResultsShowCycleTime.CopyFrom(itemToClone._SummaryResultsShowCycleTime)
		_SummaryResultsShowPI.CopyFrom(itemToClone._SummaryResultsShowPI)
		_SummaryResultsShowPIunweighted.CopyFrom(itemToClone._SummaryResultsShowPIunweighted)
		_SummaryResultsShowAverageSpeed.CopyFrom(itemToClone._SummaryResultsShowAverageSpeed)
		_SummaryResultsShowTotalDelay.CopyFrom(itemToClone._SummaryResultsShowTotalDelay)
		_SummaryResultsShowHighestDOS.CopyFrom(itemToClone._SummaryResultsShowHighestDOS)
		_SummaryResultsShowNumberOversaturated.CopyFrom(itemToClone._SummaryResultsShowNumberOversaturated)
		_SummaryResultsShowWithinCapacity.CopyFrom(itemToClone._SummaryResultsShowWithinCapacity)
	End Sub

	''' <summary>
	''' Despite the name, this loads values. Each child element found under xmlNode is read into its
	''' item. A missing child leaves that item's current value untouched, so defaults or earlier
	''' values survive a file that lacks some settings.
	''' </summary>
	Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
		' One variable is reused for every lookup, and each If tests the result of the lookup just
		' before it.
		Dim subNode As XmlNode
		' A bare name is a relative XPath that matches only direct children of xmlNode, so xmlNode
		' must be the element that holds these children. If a name appears twice, only the first
		' match is read. Lookup is by name, so the order of the elements in the file does not
		' matter.
		subNode = xmlNode.SelectSingleNode("SummaryResultsShowAllSets")
		If subNode Is Nothing = False Then Me._SummaryResultsShowAllSets.ReadXml(subNode)
		subNode = xmlNode.SelectSingleNode("SummaryResultsShowCollections")
		If subNode Is Nothing = False Then Me._SummaryResultsShowCollections.ReadXml(subNode)
		subNode = xmlNode.SelectSingleNode("SummaryResultsShowAnalysisDemandSetID")
		If subNode Is Nothing = False Then Me._SummaryResultsShowAnalysisDemandSetID.ReadXml(subNode)
		subNode = xmlNode.SelectSingleNode("SummaryResultsShowCycleTime")
		If subNode Is Nothing = False Then Me._SummaryResultsShowCycleTime.ReadXml(subNode)
		subNode = xmlNode.SelectSingleNode("SummaryResultsShowPI")
		If subNode Is Nothing = False Then Me._SummaryResultsShowPI.ReadXml(subNode)
		subNode = xmlNode.SelectSingleNode("SummaryResultsShowPIunweighted")
		If subNode Is Nothing = False Then Me._SummaryResultsShowPIunweighted.ReadXml(subNode)
		subNode = xmlNode.SelectSingleNode("SummaryResultsShowAverageSpeed")
		If subNode Is Nothing = False Then Me._SummaryResultsShowAverageSpeed.ReadXml(subNode)
		subNode = xmlNode.SelectSingleNode("SummaryResultsShowTotalDelay")
		If subNode Is Nothing = False Then Me._SummaryResultsShowTotalDelay.ReadXml(subNode)
		subNode = xmlNode.SelectSingleNode("SummaryResultsShowHighestDOS")
		If subNode Is Nothing = False Then Me._SummaryResultsShowHighestDOS.ReadXml(subNode)
		subNode = xmlNode.SelectSingleNode("SummaryResultsShowNumberOversaturated")
		If subNode Is Nothing = False Then Me._SummaryResultsShowNumberOversaturated.ReadXml(subNode)
		subNode = xmlNode.SelectSingleNode("SummaryResultsShowWithinCapacity")
		If subNode Is Nothing = False Then Me._SummaryResultsShowWithinCapacity.ReadXml(subNode)
	End Sub
	''' <summary>
	''' Serializes the current values as text in the same element names that WriteXml reads. A file
	''' written here can be loaded back through WriteXml with each item getting its own value.
	''' </summary>
	Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
		' When the schema is not permitted, nothing is written at all, not even an empty
		' SummaryResults element.
		If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) = False Then Exit Sub
		' WriteLine ends the first line after the opening tag. The item elements that follow are
		' written with Write, so they run together on the next line.
		streamWriter.WriteLine("<SummaryResults>")
		Dim valueString As String
		' Here the item's WriteXml returns the value text instead of writing anything itself. The
		' order of these blocks fixes the order of the elements in the output, which loading does
		' not depend on.
		valueString = _SummaryResultsShowAllSets.WriteXml()
		' An empty value becomes a self-closing element. Items are written without line breaks, so
		' they all land on one line between the opening and closing tags.
		If valueString = "" Then
			streamWriter.Write("<SummaryResultsShowAllSets/>")
		Else
			streamWriter.Write("<SummaryResultsShowAllSets>" & valueString & "</SummaryResultsShowAllSets>")
		End If
		valueString = _SummaryResultsShowCollections.WriteXml()
		If valueString = "" Then
			streamWriter.Write("<SummaryResultsShowCollections/>")
		Else
			streamWriter.Write("<SummaryResultsShowCollections>" & valueString & "</SummaryResultsShowCollections>")
		End If
		valueString = _SummaryResultsShowAnalysisDemandSetID.WriteXml()
		If valueString = "" Then
			streamWriter.Write("<SummaryResultsShowAnalysisDemandSetID/>")
		Else
			streamWriter.Write("<SummaryResultsShowAnalysisDemandSetID>" & valueString & "</SummaryResultsShowAnalysisDemandSetID>")
		End If
		valueString = _SummaryResultsShowCycleTime.WriteXml()
		If valueString = "" Then
			streamWriter.Write("<SummaryResultsShowCycleTime/>")
		Else
			streamWriter.Write("<SummaryResultsShowCycleTime>" & valueString & "</SummaryResultsShowCycleTime>")
		End If
		valueString = _SummaryResultsShowPI.WriteXml()
		If valueString = "" Then
			streamWriter.Write("<SummaryResultsShowPI/>")
		Else
			streamWriter.Write("<SummaryResultsShowPI>" & valueString & "</SummaryResultsShowPI>")
		End If
		valueString = _SummaryResultsShowPIunweighted.WriteXml()
		If valueString = "" Then
			streamWriter.Write("<SummaryResultsShowPIunweighted/>")
		Else
			streamWriter.Write("<SummaryResultsShowPIunweighted>" & valueString & "</SummaryResultsShowPIunweighted>")
		End If
		valueString = _SummaryResultsShowAverageSpeed.WriteXml()
		If valueString = "" Then
			streamWriter.Write("<SummaryResultsShowAverageSpeed/>")
		Else
			streamWriter.Write("<SummaryResultsShowAverageSpeed>" & valueString & "</SummaryResultsShowAverageSpeed>")
		End If
		valueString = _SummaryResultsShowTotalDelay.WriteXml()
		If valueString = "" Then
			streamWriter.Write("<SummaryResultsShowTotalDelay/>")
		Else
			streamWriter.Write("<SummaryResultsShowTotalDelay>" & valueString & "</SummaryResultsShowTotalDelay>")
		End If
		valueString = _SummaryResultsShowHighestDOS.WriteXml()
		If valueString = "" Then
			streamWriter.Write("<SummaryResultsShowHighestDOS/>")
		Else
			streamWriter.Write("<SummaryResultsShowHighestDOS>" & valueString & "</SummaryResultsShowHighestDOS>")
		End If
		valueString = _SummaryResultsShowNumberOversaturated.WriteXml()
		If valueString = "" Then
			streamWriter.Write("<SummaryResultsShowNumberOversaturated/>")
		Else
			streamWriter.Write("<SummaryResultsShowNumberOversaturated>" & valueString & "</SummaryResultsShowNumberOversaturated>")
		End If
		valueString = _SummaryResultsShowWithinCapacity.WriteXml()
		If valueString = "" Then
			streamWriter.Write("<SummaryResultsShowWithinCapacity/>")
		Else
			streamWriter.Write("<SummaryResultsShowWithinCapacity>" & valueString & "</SummaryResultsShowWithinCapacity>")
		End If
		' The closing tag is appended to the end of the items line before the newline, so the
		' whole element takes exactly two lines of output.
		streamWriter.WriteLine("</SummaryResults>")
	End Sub

	''' <summary>
	''' Passes on the changed item as sender, not Me, so listeners higher up can tell which setting
	''' changed.
	''' </summary>
	Private Sub OnItemDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _SummaryResultsShowAllSets.DataChangedEvent, _SummaryResultsShowCollections.DataChangedEvent, _SummaryResultsShowAnalysisDemandSetID.DataChangedEvent, _SummaryResultsShowCycleTime.DataChangedEvent, _SummaryResultsShowPI.DataChangedEvent, _SummaryResultsShowPIunweighted.DataChangedEvent, _SummaryResultsShowAverageSpeed.DataChangedEvent, _SummaryResultsShowTotalDelay.DataChangedEvent, _SummaryResultsShowHighestDOS.DataChangedEvent, _SummaryResultsShowNumberOversaturated.DataChangedEvent, _SummaryResultsShowWithinCapacity.DataChangedEvent
		' RaiseEvent does nothing when no handler is attached, so an item change on a node with no
		' listeners is simply dropped here.
		RaiseEvent DataChangedEvent(sender, e)
	End Sub

End Class
End Namespace
