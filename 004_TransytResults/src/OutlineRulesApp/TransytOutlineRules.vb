' Specialises the outline node builder for TRANSYT data files through its two hooks.
' ApplyOutlineRules matches schema elements by name, and often by parent name. It hides sections
' according to the traffic model, option flags, entry-lane simulation and, unless
' ExhaustiveDataOutline is set, whether the network has any items of that kind. It also renames
' bus and tram headings after their configured names. ApplyItemRules relabels named items, hides
' some result and settings types, then passes the section to the labeller for the first matching
' ancestor type. Both hooks cast the data file to DataFileTransyt, so another data file type
' raises InvalidCastException.
Imports Core
Imports DataEditorFields
Imports Framework.DataFileNS
Imports Localisation
Imports SchemaModel
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Utilities
Imports AppGlobals
Imports App.TransytDisplayRules
Imports TransytResults

Namespace OutlineRulesApp
Friend Class TransytOutlineRules
	Inherits OutlineNodeBuilder

	''' <summary>
	''' Each rule is an independent If; the visibility rules here only ever set VisibleInReport to
	''' False, so their order does not matter and none of them can reshow a section.
	''' </summary>
	Protected Overrides Function ApplyOutlineRules(ByVal dataFile As DataFile, ByVal schemaElement As SchemaElement, ByVal section As ReportSection) As ReportSection
		Dim dataFileTransyt As DataFileTransyt = CType(dataFile, DataFileTransyt)
		If schemaElement.Name = "Reporting" Then
			section.VisibleInReport = False
		End If
		' HasAncestorNamed also checks the element itself, so the whole VISSIM subtree is hidden
		' unless the traffic model is VISSIM; the next rule does the same for AIMSUN.
		If Not dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value = MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM AndAlso HasAncestorNamed(schemaElement, "VISSIM") Then
			section.VisibleInReport = False
		End If
		If Not dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value = MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN AndAlso HasAncestorNamed(schemaElement, "AIMSUN") Then
			section.VisibleInReport = False
		End If
		' PathSegments appears only when path segment results are being calculated.
		If Not dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.CalculatePathSegmentResults.Value AndAlso schemaElement.Name = "PathSegments" Then
			section.VisibleInReport = False
		End If
		If schemaElement.Name = "FuelConsumption" Then
			' FuelConsumption is shown only under a parent whose name contains "results" in any
			' case, with fuel consumption enabled and entry-lane simulation off; under any other
			' parent it is always hidden.
			If schemaElement.Parent.Name.ToLower().Contains("results") Then
				If Not dataFileTransyt.TransytData.Options.ModelAndResults.EnableFuelConsumption.Value Then
					section.VisibleInReport = False
				End If
				If dataFileTransyt.UseEntryLaneSimulation() Then
					section.VisibleInReport = False
				End If
			Else
				section.VisibleInReport = False
			End If
		End If
		' JourneyTimes is visible only when journey time results are displayed and entry-lane
		' simulation is not used.
		If Not (dataFileTransyt.TransytData.Options.ModelAndResults.DisplayJourneyTimeResults.Value AndAlso Not dataFileTransyt.UseEntryLaneSimulation()) AndAlso schemaElement.Name = "JourneyTimes" Then
			section.VisibleInReport = False
		End If
		' With ExhaustiveDataOutline off, TrafficNodes and Paths are always hidden, while Links,
		' Arms and AssignmentMatrices are hidden only when their collections are empty.
		If Not GlobalSettings.settings.ExhaustiveDataOutline AndAlso schemaElement.Name = "TrafficNodes" Then
			section.VisibleInReport = False
		End If
		If Not GlobalSettings.settings.ExhaustiveDataOutline AndAlso schemaElement.Name = "Links" AndAlso dataFileTransyt.TransytData.Network.Links.Links.Count = 0 Then
			section.VisibleInReport = False
		End If
		If Not GlobalSettings.settings.ExhaustiveDataOutline AndAlso schemaElement.Name = "Arms" AndAlso dataFileTransyt.TransytData.Network.Arms.Arms.Count = 0 Then
			section.VisibleInReport = False
		End If
		If Not GlobalSettings.settings.ExhaustiveDataOutline Then
			' Both crossing sections are hidden only when crossings and connectors are both empty,
			' so a network with only connectors still shows both sections.
			If (schemaElement.Name = "PedestrianCrossings" Or schemaElement.Name = "PedestrianCrossingConnectors") AndAlso (dataFileTransyt.TransytData.Network.PedestrianCrossings.PedestrianCrossings.Count = 0 And dataFileTransyt.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors.Count = 0) Then
				section.VisibleInReport = False
			End If
			' The Results element whose lookup contains PedestrianCrossings is hidden when
			' pedestrian modelling is excluded.
			If schemaElement.Lookup.Contains("PedestrianCrossings") AndAlso schemaElement.Name = "Results" AndAlso dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.ExcludePedestrianModelling.IsTrue Then
				section.VisibleInReport = False
			End If
		End If
		' ODMatrices stays visible if either OD matrices or arms exist.
		If Not GlobalSettings.settings.ExhaustiveDataOutline AndAlso schemaElement.Name = "ODMatrices" AndAlso (dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs.Count = 0 And dataFileTransyt.TransytData.Network.Arms.Arms.Count = 0) Then
			section.VisibleInReport = False
		End If
		If Not GlobalSettings.settings.ExhaustiveDataOutline AndAlso schemaElement.Name = "AssignmentMatrices" AndAlso dataFileTransyt.TransytData.Network.AssignmentMatrices.AssignmentMatrixs.Count = 0 Then
			section.VisibleInReport = False
		End If
		If Not GlobalSettings.settings.ExhaustiveDataOutline AndAlso schemaElement.Name = "Paths" Then
			section.VisibleInReport = False
		End If
		If Not dataFileTransyt.TransytData.Options.ModelAndResults.EnableControllerOffsets.Value AndAlso schemaElement.Name = "Offsets" AndAlso schemaElement.Parent.Name = "ControllerStream" Then
			section.VisibleInReport = False
		End If
		' Bus and tram headings use the configured vehicle names, and Subheading is reset because
		' the base builder copied the schema display name into it. For example, a bus name of
		' "Coach" gives "Coach parameters" after translation of the template.
		If schemaElement.Name = "BusParameters" AndAlso schemaElement.Parent.Name = "Advanced" Then
			Dim busName As String = CType(dataFile, DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters.Name.Value
			section.Heading = String.Format(Translator.Translate("{0} parameters"), busName)
			section.Subheading = section.Heading
		End If
		If schemaElement.Name = "TramParameters" AndAlso schemaElement.Parent.Name = "Advanced" Then
			Dim tramName As String = CType(dataFile, DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Name.Value
			section.Heading = String.Format(Translator.Translate("{0} parameters"), tramName)
			section.Subheading = section.Heading
		End If
		If schemaElement.Name = "Buses" AndAlso schemaElement.Parent.Name = "TrafficStream" Then
			Dim busName As String = CType(dataFile, DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters.Name.Value
			' The "{0}" template yields just the vehicle name.
			section.Heading = String.Format(Translator.Translate("{0}"), busName)
			section.Subheading = section.Heading
		End If
		If schemaElement.Name = "Trams" AndAlso schemaElement.Parent.Name = "TrafficStream" Then
			Dim tramName As String = CType(dataFile, DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Name.Value
			section.Heading = String.Format(Translator.Translate("{0}"), tramName)
			section.Subheading = section.Heading
		End If
		If schemaElement.Name = "BusResults" AndAlso schemaElement.Parent.Name = "TrafficStream" Then
			Dim busName As String = CType(dataFile, DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters.Name.Value
			section.Heading = String.Format(Translator.Translate("Results: {0}"), busName)
			section.Subheading = section.Heading
		End If
		If schemaElement.Name = "TramResults" AndAlso schemaElement.Parent.Name = "TrafficStream" Then
			Dim tramName As String = CType(dataFile, DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Name.Value
			section.Heading = String.Format(Translator.Translate("Results: {0}"), tramName)
			section.Subheading = section.Heading
		End If
		If schemaElement.Name = "BusFlows" AndAlso schemaElement.Parent.Name = "Path" Then
			Dim busName As String = CType(dataFile, DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters.Name.Value
			section.Heading = String.Format(Translator.Translate("{0} Flows"), busName)
			section.Subheading = section.Heading
		End If
		If schemaElement.Name = "TramFlows" AndAlso schemaElement.Parent.Name = "Path" Then
			Dim tramName As String = CType(dataFile, DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Name.Value
			section.Heading = String.Format(Translator.Translate("{0} Flows"), tramName)
			section.Subheading = section.Heading
		End If
		' Flare sections under a results parent are hidden when entry-lane simulation is used.
		If dataFileTransyt.UseEntryLaneSimulation() AndAlso schemaElement.Name = "Flare" AndAlso schemaElement.Parent.Name.ToLower().Contains("results") Then
			section.VisibleInReport = False
		End If
		Return section
	End Function

	''' <summary>
	''' Runs after all base item steps, so the heading here already carries the identifier and any
	''' set decoration unless it is overwritten.
	''' </summary>
	Protected Overrides Function ApplyItemRules(ByVal dataFile As DataFile, ByVal modelObject As IModelObject, ByVal section As ReportSection) As ReportSection
		Dim dataFileTransyt As DataFileTransyt = CType(dataFile, DataFileTransyt)
		If TypeOf modelObject Is TrafficTypeItem Then
			Dim trafficType As TrafficTypeItem = CType(modelObject, TrafficTypeItem)
			section.Heading = String.Format(Translator.Translate("Traffic Type '{0}'"), trafficType.Name.Value)
		End If
		' With ShowNamesInsteadOfIDs on, a named, uniquely identified item's heading becomes its
		' display name plus its name. This replaces the identifier heading and also any Traffic
		' Type heading set just above.
		If TypeOf modelObject Is INamedItem And TypeOf modelObject Is IUniquelyIdentified AndAlso dataFileTransyt.TransytData.Options.Sorting.ShowNamesInsteadOfIDs.Value Then
			section.Heading = String.Format(Translator.Translate("{0} {1}"), modelObject.Schema.DisplayName, CType(modelObject, INamedItem).Name.Value)
		End If
		' Subheading becomes the identifier, or the item's name when names replace IDs; items with
		' no identifier keep the subheading from the base builder.
		Dim uniqueId As String = GetItemUniqueId(dataFile, modelObject)
		If uniqueId IsNot Nothing Then
			section.Subheading = uniqueId
			If TypeOf modelObject Is INamedItem And TypeOf modelObject Is IUniquelyIdentified AndAlso dataFileTransyt.TransytData.Options.Sorting.ShowNamesInsteadOfIDs.Value Then
				section.Subheading = CType(modelObject, INamedItem).Name.Value
			End If
		End If
		If TypeOf modelObject Is NetworkResultsFlare Then
			section.VisibleInReport = False
		End If
		If TypeOf modelObject Is NetworkResultsPedestrianSummary Then
			' This is an assignment, so pedestrian summary visibility follows only whether
			' crossings or links exist, overriding any earlier hiding by the base builder.
			section.VisibleInReport = dataFileTransyt.HasPedestrianCrossingsOrLinks()
		End If
		If TypeOf modelObject Is ReportSectionSettings Or TypeOf modelObject Is ReportStyleSettings Then
			section.VisibleInReport = False
		End If
		If TypeOf modelObject Is CrossRoadSlopeAndIntercept Then
			section.VisibleInReport = False
		End If
		' The ancestor searches run in a fixed order and the first match returns that labeller's
		' section. For such items, the advanced-mode results rule and the collection suffix below
		' are skipped.
		Dim controllerStream As ControllerStream = DataModelUtilities.UtilDataModel.FindAncestorByType(Of ControllerStream)(modelObject)
		If controllerStream IsNot Nothing Then
			Return ControllerStreamLabeller.LabelControllerStream(dataFileTransyt, controllerStream, modelObject, section)
		End If
		Dim trafficStream As TrafficStream = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TrafficStream)(modelObject)
		If trafficStream IsNot Nothing Then
			Return TrafficStreamLabeller.LabelTrafficStream(dataFileTransyt, trafficStream, modelObject, section)
		End If
		Dim link As Link = DataModelUtilities.UtilDataModel.FindAncestorByType(Of Link)(modelObject)
		If link IsNot Nothing Then
			Return LinkLabelFormatter.FormatLinkLabel(dataFileTransyt, link, modelObject, section)
		End If
		Dim odMatrix As ODMatrix = DataModelUtilities.UtilDataModel.FindAncestorByType(Of ODMatrix)(modelObject)
		If odMatrix IsNot Nothing Then
			Return LabelHelperPlaceholder.LabelOdMatrixItem(dataFileTransyt, odMatrix, modelObject, section)
		End If
		Dim assignmentMatrix As AssignmentMatrix = DataModelUtilities.UtilDataModel.FindAncestorByType(Of AssignmentMatrix)(modelObject)
		If assignmentMatrix IsNot Nothing Then
			Return HiddenItemFilter.HideFilteredItems(dataFileTransyt, assignmentMatrix, modelObject, section)
		End If
		Dim pedestrianCrossing As PedestrianCrossing = DataModelUtilities.UtilDataModel.FindAncestorByType(Of PedestrianCrossing)(modelObject)
		If pedestrianCrossing IsNot Nothing Then
			Return CrossingLabelFormatter.FormatCrossingLabel(dataFileTransyt, pedestrianCrossing, modelObject, section)
		End If
		Dim pedestrianCrossingConnector As PedestrianCrossingConnector = DataModelUtilities.UtilDataModel.FindAncestorByType(Of PedestrianCrossingConnector)(modelObject)
		If pedestrianCrossingConnector IsNot Nothing Then
			Return PedestrianConnectorLabeller.LabelPedestrianConnector(dataFileTransyt, pedestrianCrossingConnector, modelObject, section)
		End If
		' Flow, delay, queue and flare result items are hidden outside advanced mode.
		If (TypeOf modelObject Is NetworkResultsFlowsAndSignals Or TypeOf modelObject Is NetworkResultsStopsAndDelays Or TypeOf modelObject Is NetworkResultsQueuesAndBlocking Or TypeOf modelObject Is NetworkResultsFlare) AndAlso Not dataFile.Data.Mode.AdvancedMode.Value Then
			section.VisibleInReport = False
		End If
		If TypeOf modelObject Is TRANSYTDataModel.TRANSYTData.Collection Then
			Dim collection As TRANSYTDataModel.TRANSYTData.Collection = CType(modelObject, TRANSYTDataModel.TRANSYTData.Collection)
			' An empty collection name adds nothing; the name "Peak" appends " (Peak)".
			If collection.Name.Value <> "" Then
				section.Heading &= " (" & collection.Name.Value & ")"
			End If
		End If
		Return section
	End Function

	''' <summary>
	''' Recursive walk up the schema tree that counts the element itself as a match; it stops at the
	''' root.
	''' </summary>
	Private Function HasAncestorNamed(ByVal schemaElement As SchemaElement, ByVal name As String) As Boolean
		If schemaElement.Name = name Then
			Return True
		End If
		If schemaElement.Parent IsNot Nothing Then
			Return HasAncestorNamed(schemaElement.Parent, name)
		End If
		Return False
	End Function

	''' <summary>
	''' Whitespace-only text becomes "?", and other text is returned untrimmed; text must not be
	''' Nothing because Trim is called on it.
	''' </summary>
	Public Shared Function ReplaceBlankWithQuestionMark(ByVal text As String) As String
		If text.Trim() = "" Then
			text = "?"
		End If
		Return text
	End Function
End Class
End Namespace
