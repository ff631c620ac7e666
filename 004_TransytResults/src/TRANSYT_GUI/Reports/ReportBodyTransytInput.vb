' Writes the input-data part of a TRANSYT report. WriteInputReport is the entry point: it reads
' the Boolean flags under Options.Reporting.ReportSections.ReportInput and calls, in a fixed
' order, the writers for network options, fuel consumption, traffic nodes, links, arms and traffic
' streams, pedestrian crossings, priority junctions and flow matrices. Each writer gets its
' DataFileTransyt by casting runSetItem.MasterFile.DataFile, so the run-set item must hold a
' TRANSYT data file. Most sections are grids written through GridWriter.WriteGrid, where a list of
' GridColumn key columns built from XPath expressions such as ancestor-or-self::Link/ID labels and
' groups each row by its owning object. Fuel tables and input-flow matrices are instead built cell
' by cell and passed to BasicTableWriter and CrossTableWriter, while page-break sections and
' per-time-segment titles come from the shared ReportContext.
Imports FrameworkGui.Reports.ReportInputs
Imports FrameworkGui.Reports.ReportWriters
Imports FrameworkGui.Reports.ReportWriters.BasicTableWriter
Imports FrameworkGui.Reports.ReportWriters.GridWriter
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.ReportPartialHelpers
Imports Localisation.Translator
Imports Core
Imports Utilities
Imports App.Traffic
Imports App.Common
Imports ReportOutput
Imports ReportSections
Imports FlowAllocation
Imports OutlineGrouping
Imports DataTypes
Imports TransytResults

Namespace TRANSYT_GUI.Reports
	Partial Public Class ReportBodyTransytInput
		''' <summary>
		''' Each section is gated by its own ReportInput flag, and sections appear in the order of
		''' the checks below, so moving a block reorders the report. The link, arm and crossing
		''' writers are entered once for several flags and then test those flags again themselves to
		''' choose which grids to emit.
		''' </summary>
		Public Shared Sub WriteInputReport(context As ReportContext, runSetItem As ReportRunSetItem)
			' DirectCast throws InvalidCastException if the master file holds any other data file
			' type, so this writer only serves TRANSYT run sets.
			Dim transytDataFile = DirectCast(runSetItem.MasterFile.DataFile, DataFileTransyt)

			Dim gridCols As New List(Of GridColumn)()
			' Key column for the traffic-node grid: the XPath climbs from each row to its
			' enclosing TrafficNode and shows that node's ID, with an empty heading.
			Dim col1 = New GridColumn("ancestor-or-self::TrafficNode/ID", "", True, Nothing, "")

			'Network Data Global 
			If transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.NetworkOptions.Value Then
				SectionWriter.WriteSectionHeader(context, Translate("Network Options"))
				' The option objects are written as property lists rather than grids, and the
				' array order fixes their order in the report: timings, signals, traffic, then the
				' normal-traffic parameters.
				GridWriter.WriteItems(context, runSetItem, New IModelObject() {transytDataFile.TransytData.Network.NetworkOptions.NetworkTimings, transytDataFile.TransytData.Network.NetworkOptions.SignalsOptions, transytDataFile.TransytData.Network.NetworkOptions.SignalsOptions.Advanced, transytDataFile.TransytData.Network.NetworkOptions.TrafficOptions, transytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced, transytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.NormalParameters})

				' The normal traffic types are a collection, so they get a grid of their own
				' between the two WriteItems calls; this is the one grid in the file written with
				' no key column list (Nothing).
				GridWriter.WriteGrid(context, runSetItem, Translate("Normal Traffic Types"), transytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.NormalParameters.TrafficTypes, AppHost.ElvitroApplication.ComparerUniversal, Nothing, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")

				' Second half of the options: bus, tram and pedestrian parameters, then
				' optimisation, its advanced settings and economics.
				GridWriter.WriteItems(context, runSetItem, New IModelObject() {transytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters, transytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters, transytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.PedestrianParameters, transytDataFile.TransytData.Network.NetworkOptions.OptimisationOptions, transytDataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced, transytDataFile.TransytData.Network.NetworkOptions.Economics})

			End If
			' The fuel writer also checks that fuel consumption is enabled in ModelAndResults and
			' that the file is in advanced mode, so this flag alone does not guarantee any output.
			If transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.InputFuelConsumption.Value Then
				WriteInputFuelConsumption(context, runSetItem)
			End If
			' The whole section, header included, is skipped when the network has no traffic
			' nodes.
			If transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.TrafficNodes.Value AndAlso transytDataFile.TransytData.Network.TrafficNodes.TrafficNodes.Count > 0 Then
				SectionWriter.WriteSectionHeader(context, Translate("Traffic Nodes"))
				gridCols.Clear()
				gridCols.Add(col1)
				' Opens a new page-break section on the shared context after the header and before
				' the grid.
				context._pageBreaks.BeginSection()
				GridWriter.WriteGrid(context, runSetItem, Translate("Traffic Nodes"), transytDataFile.TransytData.Network.TrafficNodes.TrafficNodes, AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
			End If


			' Any one of these six flags enters both the link writer and the arm writer. Each then
			' tests the individual flags again, so with only QuickFlares set the Links and Arms
			' and Traffic Streams headers are still written, when links and arms exist, followed
			' by the quick-flare grids alone.
			If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSBasicData.Value) Or (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSModellingData.Value) Or (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSFlowData.Value) Or (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSSourceData.Value) Or (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSGivewayData.Value) Or (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.QuickFlares.Value) Then
				WriteInputLinksAndSignals(context, runSetItem)
				WriteInputArmsAndTrafficStreams(context, runSetItem)
				' Crossings only have basic and modelling grids, so the flow, source, give-way and
				' quick-flare flags on their own do not reach this writer.
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSBasicData.Value) Or (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSModellingData.Value) Then
					WriteInputPedestrianCrossings(context, runSetItem)
				End If
			End If


			' Covers roundabouts, T-junctions and crossroads; inside, each of the three is written
			' only when its collection is non-empty.
			If transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.PriorityObjects.Value Then
				WriteInputGenPrioritySection(context, runSetItem)
			End If
			' Local OD matrices are written before wide-area assignment matrices; both writers
			' receive the Network directly rather than the data file.
			If transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LocalMatrices.Value Then
				WriteInputLocalMatrices(transytDataFile.TransytData.Network, context, runSetItem)
			End If
			If transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.WideAreaMatrices.Value Then
				WriteInputWideAreaMatrices(transytDataFile.TransytData.Network, context, runSetItem)
			End If

		End Sub

		''' <summary>
		''' Writes a table pairing each vehicle class's proportion with its mean weight, followed by
		''' one coefficient table per fuel parameter set. The rows are built whenever fuel
		''' consumption is enabled, but the tables are written only in advanced mode.
		''' </summary>
		Private Shared Sub WriteInputFuelConsumption(context As ReportContext, runSetItem As ReportRunSetItem)
			Dim transytDataFile = DirectCast(runSetItem.MasterFile.DataFile, DataFileTransyt)

			If transytDataFile.TransytData.Options.ModelAndResults.EnableFuelConsumption.Value Then
				Dim tableValues = New List(Of List(Of CellItemBase))()
				Dim fuelconsumption As FuelConsumptionOptions = transytDataFile.TransytData.Network.NetworkOptions.FuelConsumption
				' Rows are keyed by vehicle class name. Each row collects its proportion field
				' first and its mean-weight field second, which matches the column order of the
				' header built below.
				Dim unorderedRows = New Dictionary(Of String, List(Of IXmlTextSerializable))()

				' Seven classes in this fixed order; the mean-weight array below names the same
				' classes so that both stripped names meet in one row.
				Dim proportions As DoubleField() = {fuelconsumption.ProportionCarPetrol, fuelconsumption.ProportionCarDiesel, fuelconsumption.ProportionLGVPetrol, fuelconsumption.ProportionLGVDiesel, fuelconsumption.ProportionOGV1, fuelconsumption.ProportionOGV2, fuelconsumption.ProportionPSV}
				For Each proportion As IXmlTextSerializable In proportions
					' The class name is the schema name with its prefix removed:
					' ProportionCarPetrol becomes CarPetrol, and MeanWeightCarPetrol also becomes
					' CarPetrol, so both land in the same row. Replace removes every occurrence of
					' the word, not just a leading one.
					Dim tName As String = proportion.Schema.Name

					If tName.Contains("MeanWeight") Then
						tName = tName.Replace("MeanWeight", "").Trim()
					ElseIf tName.Contains("Proportion") Then
						tName = tName.Replace("Proportion", "").Trim()
					Else
						' A field whose schema name has neither prefix gets no row and is left out
						' of the table.
						Continue For
					End If

					' The first field seen for a class creates its row list, and later fields for
					' that class are appended to it.
					If (Not unorderedRows.ContainsKey(tName)) Then
						unorderedRows.Add(tName, New List(Of IXmlTextSerializable)())
					End If
					unorderedRows(tName).Add(proportion)
				Next

				' This loop repeats the proportion loop for the mean weights, so each class row
				' gains its second value cell. A mean weight whose stripped name matched no
				' proportion would open a new row with only one value cell, in the Proportion
				' column.
				Dim meanWeights As GenericNode() = {fuelconsumption.MeanWeightCarPetrol, fuelconsumption.MeanWeightCarDiesel, fuelconsumption.MeanWeightLGVPetrol, fuelconsumption.MeanWeightLGVDiesel, fuelconsumption.MeanWeightOGV1, fuelconsumption.MeanWeightOGV2, fuelconsumption.MeanWeightPSV}
				For Each meanWeight As IXmlTextSerializable In meanWeights
					Dim tName As String = meanWeight.Schema.Name

					If tName.Contains("MeanWeight") Then
						tName = tName.Replace("MeanWeight", "").Trim()
					ElseIf tName.Contains("Proportion") Then
						tName = tName.Replace("Proportion", "").Trim()
					Else
						Continue For
					End If

					If (Not unorderedRows.ContainsKey(tName)) Then
						unorderedRows.Add(tName, New List(Of IXmlTextSerializable)())
					End If
					unorderedRows(tName).Add(meanWeight)
				Next

				' Each row is the class name as an emphasised text cell followed by its fields as
				' XPathCellItem cells; the DirectCast requires every collected field to implement
				' IHierarchyNode.
				For Each proportionAndWeights In unorderedRows

					Dim tableRowCells = New List(Of CellItemBase)()

					tableRowCells.Add(New BasicTableCellItemText(proportionAndWeights.Key, CellItemBase.CellItemType.Emphasis))
					For Each item In proportionAndWeights.Value
						tableRowCells.Add(New XPathCellItem(DirectCast(item, IHierarchyNode), CellItemBase.CellItemType.Standard))
					Next

					tableValues.Add(tableRowCells)
				Next
				' The header row is kept apart from the data rows because WriteTable takes them as
				' two lists. The first header cell uses Emphasis like the row labels, and the
				' other two are column titles.
				Dim tableValuesWithHeaders = New List(Of List(Of CellItemBase))()
				Dim headerValues = New List(Of CellItemBase)()
				headerValues.Add(New BasicTableCellItemText(Translate("Vehicle Class"), CellItemBase.CellItemType.Emphasis))
				headerValues.Add(New BasicTableCellItemText(Translate("Proportion"), CellItemBase.CellItemType.ColumnTitle))
				headerValues.Add(New BasicTableCellItemText(Translate("MeanWeight"), CellItemBase.CellItemType.ColumnTitle))
				tableValuesWithHeaders.Add(headerValues)

				' In normal mode both the proportions table and every fuel-parameter table are
				' skipped, even though fuel consumption is enabled.
				If (transytDataFile.Data.Mode.AdvancedMode.Value) Then

					SectionWriter.WriteTableHeader(context, Translate("Fuel Consumption"), 1, True)
					BasicTableWriter.WriteTable(context, runSetItem, tableValuesWithHeaders, tableValues, TableSectionMode.Full, "", False)
					' One coefficient table per entry in FuelParameterss, in collection order, all
					' after the proportions table.
					For Each fuelParameter As FuelParameters In fuelconsumption.FuelParameterss
						WriteInputFuelParameter(context, runSetItem, fuelParameter)
					Next
				End If
			End If

		End Sub
		''' <summary>
		''' Writes one coefficient table for a fuel parameter set, titled with its Description and
		''' holding one row per vehicle-fleet entry from GetVehicleFleetEntries.
		''' </summary>
		Private Shared Sub WriteInputFuelParameter(context As ReportContext, runSetItem As ReportRunSetItem, fuelParameter As FuelParameters)
			Dim transytDataFile = DirectCast(runSetItem.MasterFile.DataFile, DataFileTransyt)

			Dim tableValues = New List(Of List(Of CellItemBase))()
			Dim tableValuesWithHeaders = New List(Of List(Of CellItemBase))()
			Dim headerValues = New List(Of CellItemBase)()
			Dim tableName = String.Format(Translate("Fuel Parameters: {0}"), fuelParameter.Description.Value)
			SectionWriter.WriteTableHeader(context, tableName, 1, True)

			' The header cells are created from the first entry's own coefficient fields through
			' CreateCellItem, so the header follows those fields rather than fixed strings. This
			' needs at least one entry: ElementAtOrDefault(0) returns Nothing for an empty
			' collection, and reading its properties would then throw.
			Dim rowNames As ICollection(Of IEquationCoefficients) = GetVehicleFleetEntries(fuelParameter)
			headerValues.Add(New BasicTableCellItemText(Translate("Vehicle Class"), CellItemBase.CellItemType.Emphasis))
			headerValues.Add(BasicTableWriter.CreateCellItem(transytDataFile, rowNames.ElementAtOrDefault(0).CoefficientA, False))
			headerValues.Add(BasicTableWriter.CreateCellItem(transytDataFile, rowNames.ElementAtOrDefault(0).CoefficientB, False))
			headerValues.Add(BasicTableWriter.CreateCellItem(transytDataFile, rowNames.ElementAtOrDefault(0).CoefficientC, False))
			headerValues.Add(BasicTableWriter.CreateCellItem(transytDataFile, rowNames.ElementAtOrDefault(0).CoefficientD, False))
			headerValues.Add(BasicTableWriter.CreateCellItem(transytDataFile, rowNames.ElementAtOrDefault(0).ECoefficientMode, False))
			headerValues.Add(BasicTableWriter.CreateCellItem(transytDataFile, rowNames.ElementAtOrDefault(0).CoefficientE, False))
			tableValuesWithHeaders.Add(headerValues)


			For Each fuelParameterRow As IEquationCoefficients In rowNames

				Dim tableRowCells = New List(Of CellItemBase)()

				' The row label is the entry's schema name. Coefficients use the format 0.00, so
				' 1.5 prints as 1.50 and 0.1234 as 0.12.
				tableRowCells.Add(New BasicTableCellItemText(fuelParameterRow.Schema.Name, CellItemBase.CellItemType.Emphasis))
				tableRowCells.Add(New BasicTableCellItemText(fuelParameterRow.CoefficientA.Value.ToString("0.00"), "", CellItemBase.CellItemType.Standard))
				tableRowCells.Add(New BasicTableCellItemText(fuelParameterRow.CoefficientB.Value.ToString("0.00"), "", CellItemBase.CellItemType.Standard))
				tableRowCells.Add(New BasicTableCellItemText(fuelParameterRow.CoefficientC.Value.ToString("0.00"), "", CellItemBase.CellItemType.Standard))
				tableRowCells.Add(New BasicTableCellItemText(fuelParameterRow.CoefficientD.Value.ToString("0.00"), "", CellItemBase.CellItemType.Standard))
				' The E coefficient mode is a setting rather than a number, so it is turned into
				' text by ModeSetting.FormatModeType instead of the numeric format.
				tableRowCells.Add(New BasicTableCellItemText(ModeSetting.FormatModeType(fuelParameterRow.ECoefficientMode.Value), "", CellItemBase.CellItemType.Standard))
				tableRowCells.Add(New BasicTableCellItemText(fuelParameterRow.CoefficientE.Value.ToString("0.00"), "", CellItemBase.CellItemType.Standard))

				tableValues.Add(tableRowCells)
			Next
			' Values are written as plain text cells formatted here, not as XPath cells like the
			' proportions table.
			BasicTableWriter.WriteTable(context, runSetItem, tableValuesWithHeaders, tableValues, TableSectionMode.Full, "", False)
		End Sub
		''' <summary>
		''' Link section: a header, then the basic grid, four modelling grids, per-time-segment
		''' flows, signals, sources, give-way data and quick flares, each behind its own flag. Every
		''' grid is keyed by the link ID column, and some later grids add an Index column as a
		''' second key.
		''' </summary>
		Private Shared Sub WriteInputLinksAndSignals(context As ReportContext, runSetItem As ReportRunSetItem)
			Dim transytDataFile = DirectCast(runSetItem.MasterFile.DataFile, DataFileTransyt)

			Dim gridCols As New List(Of GridColumn)()
			' Climbs to the enclosing Link and shows its ID under the heading Link.
			Dim col1 = New GridColumn("ancestor-or-self::Link/ID", Translate("Link"), True, Nothing, "")
			' col2, col3 and col4 are identical blank-headed Index columns, each added as the
			' second key for a different group of grids (sources, give-way conflicts, quick
			' flares).
			Dim col2 = New GridColumn("attribute::Index", "", True, Nothing, "")
			Dim col3 = New GridColumn("attribute::Index", "", True, Nothing, "")
			Dim col4 = New GridColumn("attribute::Index", "", True, Nothing, "")
			'
			' Links
			'
			If transytDataFile.TransytData.Network.Links.Links.Count <> 0 Then
				SectionWriter.WriteSectionHeader(context, Translate("Links"))
				'
				' Shared Comparers
				'
				Dim comparer As OutlineGroupComparer = AppHost.ElvitroApplication.ComparerUniversal

				' Links: column headers
				gridCols.Clear()
				' gridCols is the one list handed to every WriteGrid call below, so it is cleared
				' and refilled whenever the key columns change; a grid written after a refill uses
				' whatever columns the list holds at that point.
				gridCols.Add(col1)
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSBasicData.Value) Then
					GridWriter.WriteGrid(context, runSetItem, Translate("Links"), transytDataFile.TransytData.Network.Links.Links, comparer, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If

				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSModellingData.Value) Then
					' The four modelling grids all depend on LTSModellingData, and each takes its
					' rows from a different selector on the network.
					GridWriter.WriteGrid(context, runSetItem, Translate("Modelling"), GetLinkModelling(transytDataFile.TransytData.Network), comparer, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If

				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSModellingData.Value) Then
					GridWriter.WriteGrid(context, runSetItem, Translate("Modelling - Normal traffic - Advanced"), GetLinkModellingsAdvanced(transytDataFile.TransytData.Network), comparer, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If


				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSModellingData.Value) Then
					GridWriter.WriteGrid(context, runSetItem, Translate("Modelling - Buses - Advanced"), GetLinkModellingsOfLinks(transytDataFile.TransytData.Network), comparer, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If

				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSModellingData.Value) Then
					GridWriter.WriteGrid(context, runSetItem, Translate("Modelling - Trams - Advanced"), GetLinkModellingsOfOtherLinks(transytDataFile.TransytData.Network), comparer, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If

				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSFlowData.Value) Then

					' One flow grid per time segment in the context's list. Each opens a
					' page-break section, and the segment title is written only when there are two
					' or more segments, so a single-segment report shows no segment title.
					For Each timeSegmentIndex As Integer In context._timeSegments.TimeSegments
						context._pageBreaks.BeginSection()
						If context._timeSegments.TimeSegments.Count > 1 Then
							SectionWriter.WriteTitle(context, String.Format(Translate("Time segment: {0}"), transytDataFile.TimeSegmentManager.FormatTimeSegment(timeSegmentIndex, False)))
						End If
						Dim columns = New List(Of GridColumn)()
						' TotalFlow and PCUFactor are passed as extra columns, and this grid is
						' the only one in the file written with both Boolean arguments after them
						' set to True.
						columns.Add(New GridColumn("TotalFlow", "", False, Nothing, ""))
						columns.Add(New GridColumn("PCUFactor", "", False, Nothing, ""))
						GridWriter.WriteGrid(context, runSetItem, Translate("Flows"), GetLinkItemsByIndex(transytDataFile.TransytData.Network, timeSegmentIndex), comparer, gridCols, columns, Nothing, True, True, 0, TableSectionMode.Full, "", False, False, False, False, "")
					Next
					' The advanced flows grid is written once after the segment loop, not once per
					' segment.
					GridWriter.WriteGrid(context, runSetItem, Translate("Flows - Advanced"), GetLinkFlowsAdvanced(transytDataFile.TransytData.Network), comparer, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If

				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSBasicData.Value) Then

					GridWriter.WriteGrid(context, runSetItem, Translate("Signals"), GetLinkSignals(transytDataFile.TransytData.Network), comparer, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If


				' From here the source grids are keyed by link and by the Index column.
				gridCols.Clear()
				gridCols.Add(col1)
				gridCols.Add(col2)
				'
				' Sink/Source Data
				'
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSSourceData.Value) Then

					GridWriter.WriteGrid(context, runSetItem, Translate("Entry Sources"), GetLinkSourcesEntries(transytDataFile.TransytData.Network), comparer, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If
				' One source-flow column per time segment, each an XPath choosing the TotalFlow of
				' the Flows child with that TimeSegment attribute; for segment 2 the path is
				' Flows[@TimeSegment='2']/TotalFlow. The list is built even when source data is
				' off, and is only used by the Sources grid.
				Dim sourceColumns = New List(Of GridColumn)()
				For Each timeSegment As Integer In context._timeSegments.TimeSegments
					sourceColumns.Add(New GridColumn("Flows[@TimeSegment='" & timeSegment & "']/TotalFlow", "", False, Nothing, ""))
				Next
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSSourceData.Value) Then
					GridWriter.WriteGrid(context, runSetItem, Translate("Sources"), GetLinkSourcesSources(transytDataFile.TransytData.Network), comparer, gridCols, Nothing, sourceColumns, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If
				'
				' Giveway Data
				'
				gridCols.Clear()
				gridCols.Add(col1)

				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSGivewayData.Value) Then

					' The first give-way grid has an empty title and is keyed by link alone.
					GridWriter.WriteGrid(context, runSetItem, "", GetLinkGiveWayData(transytDataFile.TransytData.Network), comparer, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If
				gridCols.Clear()
				gridCols.Add(col1)
				' Give-way conflicts are keyed by link and Index.
				gridCols.Add(col3)
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSGivewayData.Value) Then
					GridWriter.WriteGrid(context, runSetItem, Translate("Give Way Data - Conflicts"), GetLinkGiveWayDataConflicts(transytDataFile.TransytData.Network), comparer, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If
				gridCols.Clear()
				gridCols.Add(col1)
				' Quick flares are keyed by link and Index.
				gridCols.Add(col4)
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.QuickFlares.Value) Then
					GridWriter.WriteGrid(context, runSetItem, Translate("Quick Flares"), GetLinkFlares(transytDataFile.TransytData.Network), comparer, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If

			End If
		End Sub

		''' <summary>
		''' Key columns nest from arm down through traffic stream and lane to movement, and each
		''' grid gets as many levels as its rows need: arm for arms, arm and stream for most stream
		''' grids, arm, stream and lane for lanes, and the movement columns for movement grids.
		''' </summary>
		Private Shared Sub WriteInputArmsAndTrafficStreams(context As ReportContext, runSetItem As ReportRunSetItem)
			Dim transytDataFile = DirectCast(runSetItem.MasterFile.DataFile, DataFileTransyt)

			Dim gridCols As New List(Of GridColumn)()

			Dim col1 = New GridColumn("ancestor-or-self::Arm/ID", Translate("Arm"), True, Nothing, "")
			Dim col2 = New GridColumn("ancestor-or-self::TrafficStream/ID", Translate("Traffic Stream"), True, Nothing, "")
			Dim col3 = New GridColumn("ancestor-or-self::Lane/ID", Translate("Lane"), True, Nothing, "")
			Dim col4 As New GridColumn("attribute::Index", "", True, Nothing, "")
			' Index of the enclosing Movement and its DestinationTrafficStream; the first is the
			' third key for the movement grid, and both are added for the movement-conflicts grid.
			Dim movecol1 = New GridColumn("ancestor-or-self::Movement/attribute::Index", "", True, Nothing, "")
			Dim movecol2 = New GridColumn("ancestor-or-self::Movement/DestinationTrafficStream", "", True, Nothing, "")

			' With no arms the whole section is skipped. Unlike the link section, a page-break
			' section is opened before the header.
			If transytDataFile.TransytData.Network.GetAllArms().Count <> 0 Then
				context._pageBreaks.BeginSection()
				' stuff for arms and traffic streams
				SectionWriter.WriteSectionHeader(context, Translate("Arms and Traffic Streams"))
				gridCols.Clear()
				gridCols.Add(col1)
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSBasicData.Value) Then
					GridWriter.WriteGrid(context, runSetItem, Translate("Arms"), transytDataFile.TransytData.Network.Arms.Arms, AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If
				gridCols.Clear()
				gridCols.Add(col1)
				gridCols.Add(col2)
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSBasicData.Value) Then

					GridWriter.WriteGrid(context, runSetItem, Translate("Traffic Streams"), GetTrafficStreams(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If

				gridCols.Clear()
				gridCols.Add(col1)
				gridCols.Add(col2)
				gridCols.Add(col3)
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSBasicData.Value) Then

					GridWriter.WriteGrid(context, runSetItem, Translate("Lanes"), GetTrafficStreamLanes(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSModellingData.Value) Then
					gridCols.Clear()
					gridCols.Add(col1)
					gridCols.Add(col2)
					GridWriter.WriteGrid(context, runSetItem, Translate("Modelling"), GetTrafficStreamModellings(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					GridWriter.WriteGrid(context, runSetItem, Translate("Modelling - Advanced"), GetTrafficStreamModellingsAdvanced(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")

					' The bus and tram grids are written only when at least one traffic stream's
					' TrafficType permits them. If GetTrafficStreams returns Nothing, both stay
					' False and none of the six grids is written.
					Dim isbusPermitted = False
					Dim isTramPermitted = False
					Dim trafficStreams As ICollection(Of TrafficStream) = GetTrafficStreams(transytDataFile.TransytData.Network)
					If trafficStreams IsNot Nothing Then
						isbusPermitted = trafficStreams.Any(Function(x) x.TrafficType.BusPermitted)
						isTramPermitted = trafficStreams.Any(Function(x) x.TrafficType.TramPermitted)
					End If

					' Grid titles use the names set on the bus and tram parameters, and only the
					' format string is translated; a bus name of Buses gives the title Buses -
					' Modelling.
					Dim busName = transytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters.Name.Value
					Dim tramName = transytDataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Name.Value
					' The three normal-traffic grids are written whenever the modelling flag is
					' on, keyed by arm and traffic stream.
					GridWriter.WriteGrid(context, runSetItem, Translate("Normal traffic - Modelling"), SelectNormals(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					GridWriter.WriteGrid(context, runSetItem, Translate("Normal traffic - Modelling per Path"), SelectNormalPerPath(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					GridWriter.WriteGrid(context, runSetItem, Translate("Normal traffic - Advanced"), SelectNormalAdvanced(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					If (isbusPermitted) Then
						GridWriter.WriteGrid(context, runSetItem, String.Format(Translate("{0} - Modelling"), busName), SelectBuses(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					End If
					If (isbusPermitted) Then
						GridWriter.WriteGrid(context, runSetItem, String.Format(Translate("{0} - Modelling per Path"), busName), SelectBusesPerPath(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					End If

					If (isbusPermitted) Then
						GridWriter.WriteGrid(context, runSetItem, String.Format(Translate("{0} - Advanced"), busName), GetBusesAdvanced(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					End If


					If (isTramPermitted) Then
						GridWriter.WriteGrid(context, runSetItem, String.Format(Translate("{0} - Modelling"), tramName), GetTrams(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					End If

					If (isTramPermitted) Then
						GridWriter.WriteGrid(context, runSetItem, String.Format(Translate("{0} - Modelling per Path"), tramName), SelectTramsPerPath(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					End If

					If (isTramPermitted) Then
						GridWriter.WriteGrid(context, runSetItem, String.Format(Translate("{0} - Advanced"), tramName), GetTramsAdvanced(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					End If

				End If

				' The flow summaries and the signals grid below are keyed by Arm and Traffic
				' Stream, whether or not the modelling block above has run.
				gridCols.Clear()
				gridCols.Add(col1)
				gridCols.Add(col2)
				' Summaries are written per time segment with an empty grid title, and the segment
				' title appears only when there is more than one segment.
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSFlowData.Value) Then

					For Each timeSegmentIndex As Integer In context._timeSegments.TimeSegments
						context._pageBreaks.BeginSection()
						If context._timeSegments.TimeSegments.Count > 1 Then
							SectionWriter.WriteTitle(context, String.Format(Translate("Time segment: {0}"), transytDataFile.TimeSegmentManager.FormatTimeSegment(timeSegmentIndex, False)))
						End If
						GridWriter.WriteGrid(context, runSetItem, "", GetTrafficStreamSummaries(transytDataFile.TransytData.Network, timeSegmentIndex), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")

					Next
				End If
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSBasicData.Value) Then

					GridWriter.WriteGrid(context, runSetItem, Translate("Signals"), GetTrafficStreamSignals(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")

				End If
				gridCols.Clear()
				gridCols.Add(col1)
				gridCols.Add(col2)
				' The source grids add the Index column as a third key after arm and traffic
				' stream.
				gridCols.Add(col4)

				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSSourceData.Value) Then

					GridWriter.WriteGrid(context, runSetItem, Translate("Entry Sources"), GetTrafficStreamSourceEntries(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")

				End If
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSSourceData.Value) Then

					GridWriter.WriteGrid(context, runSetItem, Translate("Sources"), GetTrafficStreamSources2(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If

				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSGivewayData.Value) Then
					gridCols.Clear()
					gridCols.Add(col1)
					gridCols.Add(col2)

					GridWriter.WriteGrid(context, runSetItem, Translate("Give Way Data"), GetTrafficStreamGiveWayData(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")

					' This grid is given its own one-column list holding only the traffic stream
					' column, so gridCols is left as it was.
					GridWriter.WriteGrid(context, runSetItem, Translate("Give Way Data - All Movements - Conflicts"), SelectAllMovementsConflicts(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, New List(Of GridColumn)(New GridColumn() {col2}), Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					gridCols.Clear()
					gridCols.Add(col1)
					gridCols.Add(col2)
					gridCols.Add(movecol1)

					GridWriter.WriteGrid(context, runSetItem, Translate("Give Way Data - Movements"), SelectMovements(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					gridCols.Clear()
					gridCols.Add(col1)
					gridCols.Add(col2)
					gridCols.Add(movecol1)
					gridCols.Add(movecol2)

					GridWriter.WriteGrid(context, runSetItem, Translate("Give Way Data - Movements - Conflicts"), SelectMovementConflicts(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If
				' Reset to arm and stream because the give-way block may have left movement
				' columns in the list.
				gridCols.Clear()
				gridCols.Add(col1)
				gridCols.Add(col2)
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.QuickFlares.Value) Then

					GridWriter.WriteGrid(context, runSetItem, Translate("Quick Flares"), GetTrafficStreamFlares(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If
			End If
		End Sub

		''' <summary>
		''' Skipped when GetPedestrianCrossings is empty. Basic grids are keyed by crossing, side
		''' grids by crossing and side, and conflicts by crossing plus an Index column headed
		''' Conflicts. The connector grid sits inside this check, so it never appears when there are
		''' no crossings.
		''' </summary>
		Private Shared Sub WriteInputPedestrianCrossings(context As ReportContext, runSetItem As ReportRunSetItem)
			Dim transytDataFile = DirectCast(runSetItem.MasterFile.DataFile, DataFileTransyt)

			Dim gridCols As New List(Of GridColumn)()

			' Blank-headed Index column, used only as the key for the connector grid.
			Dim col1 = New GridColumn("attribute::Index", "", True, Nothing, "")
			Dim col2 = New GridColumn("ancestor-or-self::PedestrianCrossing/ID", Translate("Crossing"), True, Nothing, "")
			Dim col3 = New GridColumn("ancestor-or-self::Side/ID", Translate("Side"), True, Nothing, "")
			If GetPedestrianCrossings(transytDataFile.TransytData.Network).Count <> 0 Then
				SectionWriter.WriteSectionHeader(context, Translate("Pedestrian Crossings"))
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSBasicData.Value) Then
					gridCols.Clear()
					gridCols.Add(col2)
					GridWriter.WriteGrid(context, runSetItem, Translate("Pedestrian Crossings"), transytDataFile.TransytData.Network.PedestrianCrossings.PedestrianCrossings, AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					gridCols.Clear()
					gridCols.Add(col2)
					GridWriter.WriteGrid(context, runSetItem, Translate("Pedestrian Crossings - Signals"), GetPedestrianCrossingSignals(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					gridCols.Clear()
					gridCols.Add(col2)
					gridCols.Add(col3)
					GridWriter.WriteGrid(context, runSetItem, Translate("Pedestrian Crossings - Sides"), GetPedestrianCrossingSides(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					Dim col4 As New GridColumn("attribute::Index", Translate("Conflicts"), True, Nothing, "")
					gridCols.Clear()
					gridCols.Add(col2)
					gridCols.Add(col4)
					GridWriter.WriteGrid(context, runSetItem, Translate("Pedestrian Crossings - Conflicts"), SelectPedestrianConflicts(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If
				If (transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSModellingData.Value) Then
					gridCols.Clear()
					gridCols.Add(col2)
					gridCols.Add(col3)
					GridWriter.WriteGrid(context, runSetItem, Translate("Pedestrian Crossings - Modelling"), GetSideModellings(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If
				'
				' pedestrian crossing connectors
				'
				If transytDataFile.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors.Count > 0 AndAlso transytDataFile.TransytData.Options.Reporting.ReportSections.ReportInput.LTSBasicData.Value Then
					SectionWriter.WriteSectionHeader(context, Translate("Pedestrian Crossing Connectors"))
					gridCols.Clear()
					gridCols.Add(col1)
					GridWriter.WriteGrid(context, runSetItem, Translate("Pedestrian Crossing Connectors"), transytDataFile.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors, AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If

			End If

		End Sub

		''' <summary>
		''' Roundabouts, T-junctions and crossroads each get a header and grids only when their
		''' collection is non-empty; no further ReportInput flag is checked here.
		''' </summary>
		Private Shared Sub WriteInputGenPrioritySection(context As ReportContext, runSetItem As ReportRunSetItem)
			Dim transytDataFile = DirectCast(runSetItem.MasterFile.DataFile, DataFileTransyt)

			Dim gridCols As New List(Of GridColumn)()

			Dim col1 = New GridColumn("ancestor-or-self::Roundabout/ID", Translate("Roundabout"), True, Nothing, "")
			Dim col2 = New GridColumn("ancestor-or-self::Entry/ID", Translate("Entry"), True, Nothing, "")
			Dim col3 = New GridColumn("ancestor-or-self::TJunction/ID", "", True, Nothing, "")

			' roundabouts
			'
			If transytDataFile.TransytData.Network.Priority.Roundabouts.Roundabouts.Count > 0 Then
				SectionWriter.WriteSectionHeader(context, Translate("Roundabouts"))
				gridCols.Clear()
				gridCols.Add(col1)
				GridWriter.WriteGrid(context, runSetItem, Translate("Roundabouts"), transytDataFile.TransytData.Network.Priority.Roundabouts.Roundabouts, AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				gridCols.Clear()
				gridCols.Add(col1)
				gridCols.Add(col2)
				' Entries are keyed by roundabout and entry.
				GridWriter.WriteGrid(context, runSetItem, Translate("Entries"), GetRoundaboutEntries(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
			End If
			'
			' t-junctions
			'
			If transytDataFile.TransytData.Network.Priority.TJunctions.TJunctions.Count > 0 Then
				SectionWriter.WriteSectionHeader(context, Translate("T-Junctions"))
				gridCols.Clear()
				' All four T-junction grids share the single TJunction ID key column, which has an
				' empty heading.
				gridCols.Add(col3)
				GridWriter.WriteGrid(context, runSetItem, Translate("T-Junctions"), transytDataFile.TransytData.Network.Priority.TJunctions.TJunctions, AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")

				GridWriter.WriteGrid(context, runSetItem, Translate("T-Junction Majors"), GetTJunctionMajorRoads(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				GridWriter.WriteGrid(context, runSetItem, Translate("T-Junction Minors"), GetTJunctionMinorRoads(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				GridWriter.WriteGrid(context, runSetItem, Translate("T-Junction Slope Intercept"), GetTJunctionSlopeAndIntercepts(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
			End If
			'
			' crossroads
			'
			If transytDataFile.TransytData.Network.Priority.CrossRoads.CrossRoads.Count > 0 Then
				SectionWriter.WriteSectionHeader(context, Translate("Crossroads"))
				Dim col10 = New GridColumn("ancestor-or-self::CrossRoad/ID", Translate("Crossroad"), True, Nothing, "")
				gridCols.Clear()
				' All six crossroad grids share the crossroad ID as their only key.
				gridCols.Add(col10)
				GridWriter.WriteGrid(context, runSetItem, Translate("Crossroads"), transytDataFile.TransytData.Network.Priority.CrossRoads.CrossRoads, AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				GridWriter.WriteGrid(context, runSetItem, Translate("Crossroad Major Roads (A)"), GetCrossRoadMajorRoadsA(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				GridWriter.WriteGrid(context, runSetItem, Translate("Crossroad Major Roads (C)"), GetCrossRoadMajorRoadsC(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				GridWriter.WriteGrid(context, runSetItem, Translate("Crossroad Minor Roads (B)"), GetCrossRoadMinorRoadsB(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				GridWriter.WriteGrid(context, runSetItem, Translate("Crossroad Minor Roads (D)"), GetCrossRoadMinorRoadsD(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				GridWriter.WriteGrid(context, runSetItem, Translate("Crossroad Slope Intercept"), GetCrossRoadSlopeAndIntercepts(transytDataFile.TransytData.Network), AppHost.ElvitroApplication.ComparerUniversal, gridCols, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
			End If
		End Sub

		''' <summary>
		''' Writes one assignment matrix output per matrix, in collection order, each through
		''' WriteAssignmentMatrix.
		''' </summary>
		Private Shared Sub WriteInputWideAreaMatrices(trafficNetwork As Network, context As ReportContext, runSetItem As ReportRunSetItem)
			If (trafficNetwork.AssignmentMatrices.AssignmentMatrixs.Count <> 0) Then
				For Each matrix As AssignmentMatrix In trafficNetwork.AssignmentMatrices.AssignmentMatrixs
					WriteAssignmentMatrix(context, runSetItem, matrix)
				Next
			End If
		End Sub
		''' <summary>
		''' Writes one OD matrix output per matrix, in collection order, each through WriteODMatrix.
		''' </summary>
		Private Shared Sub WriteInputLocalMatrices(trafficNetwork As Network, context As ReportContext, runSetItem As ReportRunSetItem)
			If (trafficNetwork.ODMatrices.ODMatrixs.Count <> 0) Then
				For Each matrix As ODMatrix In trafficNetwork.ODMatrices.ODMatrixs
					WriteODMatrix(context, runSetItem, matrix)
				Next
			End If
		End Sub
		''' <summary>
		''' Writes one cross table of input flows for a time segment, with values grouped by from
		''' and to location, or a one-line note when every value is zero. flowVehicleType and
		''' trafficType choose which field of each element's FlowsAndResults entry for that segment
		''' is shown.
		''' </summary>
		Private Shared Sub WriteInputInputFlows(context As ReportContext, runSetItem As ReportRunSetItem, timeSegmentIndex As Integer, flows As IFlowMatrix, titleName As String, flowVehicleType As VehicleType, trafficType As Integer)
			Dim transytDataFile = DirectCast(runSetItem.MasterFile.DataFile, DataFileTransyt)
			Dim flowsList As Dictionary(Of String, Dictionary(Of String, IXmlTextSerializable)) = Nothing

			' Groups the chosen value of every flow element into nested dictionaries keyed by the
			' location pair from getkeysFlow.
			Dim bulkFlowValues = New GroupedDictionaryBuilder(Of IFlowElement, IXmlTextSerializable)()

			If (flowVehicleType = VehicleType.Kind0) Then
				' A trafficType of -1 takes the normal flow in the traffic input unit:
				' NormalFlowVeh for vehicles, NormalFlowPCU for PCUs, and these are the only two
				' unit settings handled here. Single() throws unless each element has exactly one
				' FlowsAndResults entry for the segment.
				If (trafficType = -1) Then
					Select Case (transytDataFile.UnitManager.TrafficInput.FlowType)
						Case TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles
							flowsList = bulkFlowValues.BuildNestedDictionary(flows.Flowelement.ToList(), AddressOf getkeysFlow, Function(f) f.FlowsAndResults.Where(Function(y) y.AttTimesegment.Value = timeSegmentIndex).Single().NormalFlowVeh)
						Case TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
							flowsList = bulkFlowValues.BuildNestedDictionary(flows.Flowelement.ToList(), AddressOf getkeysFlow, Function(f) f.FlowsAndResults.Where(Function(y) y.AttTimesegment.Value = timeSegmentIndex).Single().NormalFlowPCU)
					End Select
				Else
					' For a specific traffic type, the first NormalFlows entry whose Type equals
					' trafficType supplies the value.
					flowsList = bulkFlowValues.BuildNestedDictionary(flows.Flowelement.ToList(), AddressOf getkeysFlow, Function(f) f.FlowsAndResults.Where(Function(y) y.AttTimesegment.Value = timeSegmentIndex).SingleOrDefault().NormalFlows.Where(Function(x) x.Type.Value = trafficType).Select(Function(x) x).FirstOrDefault().NormalFlow)
				End If

			Else
				' Other vehicle kinds get their field from
				' ReportPartialHelpers.ResolveVehicleCategory.
				flowsList = bulkFlowValues.BuildNestedDictionary(flows.Flowelement.ToList(), AddressOf getkeysFlow, Function(f) ReportPartialHelpers.ResolveVehicleCategory(f.FlowsAndResults.Where(Function(y) y.AttTimesegment.Value = timeSegmentIndex).Single(), flowVehicleType))
			End If
			' Every value is cast to DoubleField, and one non-zero value is enough to write the
			' table; for values 0, 0 and 12.5 the table is written, while all zeros give only the
			' note.
			Dim allValuesAreNothing As Boolean = True

			For Each dictin In flowsList.Values
				For Each flowvalue In dictin.Values
					If DirectCast(flowvalue, DoubleField).Value <> 0 Then
						allValuesAreNothing = False
					End If
				Next
			Next

			If allValuesAreNothing Then
				Dim message = String.Format(Translate("{0} Input Flows not shown as they are blank."), titleName)
				' The note is written straight to the context's writer between br tags, with no
				' table.
				context._writer.Write(String.Format("<br/>{0}<br/>", message))
			Else
				Dim Headerscols As List(Of String)

				' Matrix flows take their headers from the FlowMatrix parent. Any other
				' IFlowMatrix is cast to AssignmentFlowMatrix, so a third implementation would throw here.
				If (TypeOf flows Is FlowMatrix) Then
					Headerscols = MatrixHeadings.GetMatrixFlowHeaders(DirectCast(flows, FlowMatrix).Parent)
				Else
					Headerscols = MatrixHeadings.GetFlowHeaders(DirectCast(flows, AssignmentFlowMatrix).Parent)
				End If

				' The title joins the caller's name with the flow input units label, so a
				' titleName of Cars gives Cars Input Flows followed by the label in brackets.
				CrossTableWriter.WriteCrossTable(context, runSetItem, String.Format(Translate("{0} Input Flows ({1})"), titleName, transytDataFile.UnitManager.FlowInput.GetUnitsLabel()), Headerscols, flowsList, 1)
			End If
		End Sub
		''' <summary>
		''' Key function for BuildNestedDictionary: the pair of FromLocation and ToLocation values
		''' that places each flow in the two-level dictionary.
		''' </summary>
		Private Shared Function getkeysFlow(flowElement As IFlowElement) As Tuple(Of String, String)
			Return New Tuple(Of String, String)(flowElement.FromLocation.Value, flowElement.ToLocation.Value)
		End Function
	End Class
End Namespace
