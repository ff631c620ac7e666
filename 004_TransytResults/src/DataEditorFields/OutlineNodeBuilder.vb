' Builds ReportSection outline nodes, either from a schema element alone or from a concrete model
' object. Both paths first copy the schema's display name into the heading and subheading, copy
' its outline visibility, and call the ApplyOutlineRules hook. The item path then appends an
' identifier, hides items outside the current time segment or in advanced-only elements, decorates
' analysis set and demand set headings, sets the display flags, and finally calls ApplyItemRules.
' Subclasses change the result only through these two overridable hooks, which by default return
' the section unchanged.
Imports App.FileLoading
Imports Core
Imports Framework.DataFileNS
Imports Framework.DataModel
Imports Framework.FrameworkData
Imports Localisation
Imports SchemaModel

Namespace DataEditorFields
Friend Class OutlineNodeBuilder
	''' <summary>
	''' Only the schema-level steps run here, so neither item details nor ApplyItemRules apply to
	''' the node.
	''' </summary>
	Public Function BuildOutlineNode(ByVal dataFile As DataFile, ByVal schemaElement As SchemaElement) As ReportSection
		Dim section As New ReportSection
		section = ApplySchemaDefaults(dataFile, schemaElement, section)
		Return section
	End Function

	Public Function BuildItemNode(ByVal dataFile As DataFile, ByVal modelObject As IModelObject) As ReportSection
		' An empty options list never contains VisibilityMode.None, so the current-time-segment
		' filter in ApplyItemDetails stays active.
		Return BuildItemNodeWithOptions(dataFile, modelObject, New List(Of SchemaFieldBuilder.VisibilityMode)())
	End Function

	''' <summary>
	''' The only option checked is VisibilityMode.None, which turns off hiding items outside the
	''' current time segment; ApplyOutlineRules always runs before ApplyItemRules.
	''' </summary>
	Public Function BuildItemNodeWithOptions(ByVal dataFile As DataFile, ByVal modelObject As IModelObject, ByVal options As List(Of SchemaFieldBuilder.VisibilityMode)) As ReportSection
		Dim section As New ReportSection
		Dim schemaElement As SchemaElement = modelObject.Schema
		section = ApplySchemaDefaults(dataFile, schemaElement, section)
		Return ApplyItemDetails(dataFile, schemaElement, modelObject, section, options)
	End Function

	Private Function ApplySchemaDefaults(ByVal dataFile As DataFile, ByVal schemaElement As SchemaElement, ByVal section As ReportSection) As ReportSection
		section.Heading = schemaElement.DisplayName
		' Subheading starts equal to Heading, but later steps such as appending the identifier
		' change only Heading, so the two can differ.
		section.Subheading = section.Heading
		section.VisibleInReport = schemaElement.VisibleInDataOutline
		Return ApplyOutlineRules(dataFile, schemaElement, section)
	End Function

	Private Function ApplyItemDetails(ByVal dataFile As DataFile, ByVal schemaElement As SchemaElement, ByVal modelObject As IModelObject, ByVal section As ReportSection, ByVal options As List(Of SchemaFieldBuilder.VisibilityMode)) As ReportSection
		Dim uniqueId As String = GetItemUniqueId(dataFile, modelObject)
		If uniqueId IsNot Nothing Then
			' For example, heading "Link" with identifier "5" becomes "Link 5".
			section.Heading &= " " & uniqueId
		End If
		If Not options.Contains(SchemaFieldBuilder.VisibilityMode.None) AndAlso modelObject.Schema.InTimesegment AndAlso Not IsInCurrentTimeSegment(dataFile, modelObject) Then
			section.VisibleInReport = False
		End If
		If TypeOf modelObject Is IFrameworkAnalysisSet Then
			Dim analysisSet As IFrameworkAnalysisSet = CType(modelObject, IFrameworkAnalysisSet)
			' The identifier is already appended, so "Analysis Set 3" becomes "A3", then " - " and
			' the formatted name are added, then the translated locked format, then the
			' current-set marker when this set's index matches the manager's current set.
			section.Heading = Replace(section.Heading, "Analysis Set ", "A")
			section.Heading &= " - " & Logger.FormatName(analysisSet.Name.Value)
			If analysisSet.Locked.Value Then
				section.Heading = String.Format(Translator.Translate("{0} [Locked]"), section.Heading)
			End If
			If dataFile.AnalysisSetManager.CurrentDataSet.Index.Value = analysisSet.Index.Value Then
				section.Heading &= " " & dataFile.AnalysisSetManager.CurrentSetMarker
			End If
		End If
		If TypeOf modelObject Is IFrameworkDemandSet Then
			Dim demandSet As IFrameworkDemandSet = CType(modelObject, IFrameworkDemandSet)
			section.Heading = Replace(section.Heading, "Demand Set ", "D")
			section.Heading &= " - " & Logger.FormatName(demandSet.Name.Value)
			If demandSet.Locked.Value Then
				section.Heading = String.Format(Translator.Translate("{0} [Locked]"), section.Heading)
			End If
			If dataFile.DemandSetManager.CurrentDataSet.Index.Value = demandSet.Index.Value Then
				section.Heading &= " " & dataFile.DemandSetManager.CurrentSetMarker
			End If
		End If
		' Advanced schema elements are hidden unless the data file is in advanced mode.
		If schemaElement.Advanced AndAlso Not dataFile.Data.Mode.AdvancedMode.Value Then
			section.VisibleInReport = False
		End If
		' The flags follow schema membership, and the AnalysisSet and DemandSet elements
		' themselves always force their flag on.
		section.ShowHeading = schemaElement.InAnalysisSet
		section.ShowNotes = schemaElement.InDemandSet
		section.Hidden = schemaElement.InTimesegment
		If schemaElement.Name = "AnalysisSet" Then
			section.ShowHeading = True
		End If
		If schemaElement.Name = "DemandSet" Then
			section.ShowNotes = True
		End If
		Return ApplyItemRules(dataFile, modelObject, section)
	End Function

	''' <summary>
	''' Precedence is unique ID (unless the schema hides it), then the index as text, then the
	''' formatted time segment in parentheses, else Nothing; a uniquely identified object with
	''' HideID falls through to its index.
	''' </summary>
	Public Function GetItemUniqueId(ByVal dataFile As DataFile, ByVal modelObject As IModelObject) As String
		If TypeOf modelObject Is IUniquelyIdentified AndAlso Not modelObject.Schema.HideID Then
			Return CType(modelObject, IUniquelyIdentified).UniqueID.Value
		End If
		If TypeOf modelObject Is IHasIndex Then
			Return CStr(CType(modelObject, IHasIndex).Index.Value)
		End If
		If TypeOf modelObject Is ITimeSegmentItem Then
			Dim attTimesegment As Integer = CType(modelObject, ITimeSegmentItem).AttTimesegment.Value
			Return "(" & dataFile.TimeSegmentManager.FormatTimeSegment(attTimesegment, False) & ")"
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Walks up through the parents, and the first time segment item found decides; reaching an
	''' object with no parent without finding one counts as in the current segment.
	''' </summary>
	Private Function IsInCurrentTimeSegment(ByVal dataFile As DataFile, ByVal modelObject As IModelObject) As Boolean
		If modelObject.Parent Is Nothing Then
			Return True
		End If
		If TypeOf modelObject Is ITimeSegmentItem Then
			If CType(modelObject, ITimeSegmentItem).AttTimesegment.Value <> dataFile.TimeSegmentManager.CurrentTimeSegment Then
				Return False
			End If
			Return True
		End If
		Return IsInCurrentTimeSegment(dataFile, modelObject.Parent)
	End Function

	''' <summary>
	''' Hook for schema-level rules; the base version leaves the section unchanged.
	''' </summary>
	Protected Overridable Function ApplyOutlineRules(ByVal dataFile As DataFile, ByVal schemaElement As SchemaElement, ByVal section As ReportSection) As ReportSection
		Return section
	End Function

	''' <summary>
	''' Hook for item-level rules, run last in ApplyItemDetails; the base version leaves the section
	''' unchanged.
	''' </summary>
	Protected Overridable Function ApplyItemRules(ByVal dataFile As DataFile, ByVal modelObject As IModelObject, ByVal section As ReportSection) As ReportSection
		Return section
	End Function
End Class
End Namespace
