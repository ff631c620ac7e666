' Builds the body of the TRANSYT report for one file. ProcessDataFile reads the file's metafile
' style option into _imageFormat, and CreateWriter then makes a writer for that one format, so
' ProcessDataFile has to run first for metafile output. GetSeriesIndexes turns the time-segment
' style options into the lists of segment numbers to report. WriteDataSetSection writes the
' sections in order and checks the reporting options for each one. WriteResults goes through
' context._timeSegments and writes one grid of rows for each result group that is switched on.
Imports FrameworkGui.Reports.ReportInputs
Imports FrameworkGui.Reports.ReportWriters
Imports FrameworkGui.Reports.ReportWriters.BasicTableWriter
Imports FrameworkGui.Reports.ReportWriters.GridWriter
Imports FrameworkGui.Reports.ReportGeneration
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Localisation.Translator
Imports Core
Imports App.Common
Imports App.RunSets
Imports ProgressReporting
Imports ReportOutput
Imports ReportSections

Namespace TRANSYT_GUI.Reports
	''' <summary>
	''' The TRANSYT report. Each analysis / demand set pair gets the sections switched on in the
	''' file's reporting options, in a fixed order: file summary, summary results table, input data,
	''' network diagrams, signals, link and traffic stream results, cyclic flow profile graphs and
	''' the user's grid layouts.
	''' </summary>
	Friend Class ReportBodyTransyt
		Inherits FrameworkGui.Reports.Report

		''' <summary>
		''' The image format of the file the report is limited to, set by ProcessDataFile. Only this
		''' format's page is written.
		''' </summary>
		Private _imageFormat As EnumReportImageFormat = EnumReportImageFormat.UseBitmaps

		''' <summary>
		''' Metafile pages embed EMF pictures and bitmap pages embed PNG pictures, each written into
		''' its own StringWriter.
		''' </summary>
		Public Overrides Function CreateWriter() As MultiFormatWriter
			' The dictionary holds exactly one entry: EMF for metafiles and PNG in every other
			' case. Because _imageFormat starts as UseBitmaps, a writer made before
			' ProcessDataFile always gets the PNG page.
			Dim writers As New Dictionary(Of EnumReportImageFormat, MultiFormatWriter.FormatWriter)
			If _imageFormat = EnumReportImageFormat.UseMetafiles Then
				writers.Add(EnumReportImageFormat.UseMetafiles, New MultiFormatWriter.FormatWriter(New IO.StringWriter, Drawing.Imaging.ImageFormat.Emf))
			Else
				writers.Add(EnumReportImageFormat.UseBitmaps, New MultiFormatWriter.FormatWriter(New IO.StringWriter, Drawing.Imaging.ImageFormat.Png))
			End If
			Return New MultiFormatWriter(writers)
		End Function

		Public Overrides Function GetImageFormat(ByVal dataFile As Framework.DataFileNS.DataFile) As EnumReportImageFormat
			' CType throws if the file is not a DataFileTransyt, so only TRANSYT files can choose
			' an image format.
			If CType(dataFile, DataFileTransyt).TransytData.Options.Reporting.ReportStyles.UseMetaFiles.Value Then
				Return EnumReportImageFormat.UseMetafiles
			End If
			Return EnumReportImageFormat.UseBitmaps
		End Function

		Public Overrides Sub ProcessDataFile(ByVal dataFile As Framework.DataFileNS.DataFile)
			_imageFormat = GetImageFormat(dataFile)
		End Sub

		Protected Overrides Sub WriteReportHeader(ByVal writer As MultiFormatWriter)
		End Sub

		Protected Overrides Sub WritePreBody(ByVal context As ReportContext, ByVal runSet As RunSetBuilder, ByVal progressIPC As IWorkerBase)
		End Sub

		''' <summary>
		''' The time segments each section loops over: the summary segment 0 when summary segments
		''' are shown and the file has several segments, then every segment or only the current one.
		''' The second list holds the summary segment alone when it is shown.
		''' </summary>
		Protected Overrides Function GetSeriesIndexes(ByVal reportRunSetItem As ReportRunSetItem) As Tuple(Of List(Of Integer), List(Of Integer))
			Dim dataFile As DataFileTransyt = CType(reportRunSetItem.MasterFile.DataFile, DataFileTransyt)
			Dim styles = dataFile.TransytData.Options.Reporting.ReportStyles
			Dim manager = dataFile.TimeSegmentManager
			Dim timeSegments As New List(Of Integer)
			Dim summarySegments As New List(Of Integer)
			' Segment 0 is added only when the style option is on and the manager allows it. It
			' goes into both lists, so the summary segment is also reported in the main segment
			' loop.
			If styles.ShowSummaryTimeSegments.Value AndAlso manager.ShouldShowSegment(0) Then
				timeSegments.Add(0)
				summarySegments.Add(0)
			End If
			If styles.ShowTimeSegments.Value Then
				' The loop runs from 1 up to the segment count. For example, with 3 segments and
				' both options on, the result is timeSegments {0,1,2,3} and summarySegments {0}.
				' With 0 segments the loop adds nothing.
				For segment As Integer = 1 To manager.NumberOfTimeSegments
					timeSegments.Add(segment)
				Next
			Else
				' Math.Max sends a current segment of 0 or less to segment 1, so exactly one real
				' segment is reported. A current segment of 2 stays 2, and 0 becomes 1.
				timeSegments.Add(Math.Max(1, manager.CurrentTimeSegment))
			End If
			Return New Tuple(Of List(Of Integer), List(Of Integer))(timeSegments, summarySegments)
		End Function

		Protected Overrides Sub WriteDataSetSection(ByVal progress As ProgressReporter, ByVal context As ReportContext, ByVal runSet As RunSetBuilder, ByVal runSetItem As ReportRunSetItem)
			Dim dataFile As DataFileTransyt = CType(runSetItem.MasterFile.DataFile, DataFileTransyt)
			Dim sections = dataFile.TransytData.Options.Reporting.ReportSections

			' One option controls two writes: the file summary comes first and the summary second.
			If sections.ReportSummary.Value Then
				TransytReports.FileSummaryReports.WriteFileSummary(context, runSetItem)
				TransytReports.FileSummaryReports.WriteSummary(context, runSetItem)
			End If
			If sections.ReportSummaryResultsTable.Value Then
				' This table comes after the summaries and before the input data, which keeps the
				' fixed section order.
				WriteSummaryResultsTable(context, runSetItem)
			End If
			' The input report is called on every pass, with no option check at this level. The
			' signals report below is handled the same way.
			ReportBodyTransytInput.WriteInputReport(context, runSetItem)
			' Either of the two network options is enough to start the whole diagram report.
			If sections.ReportNetCon.ReportNetConDiagram.Value OrElse sections.ReportNetCon.ReportNetConViews.Value Then
				TransytReports.NetworkDiagramReport.Generate(context, runSetItem)
			End If
			ReportBodyTransytSignals.WriteSignalsReport(context, runSetItem)
			' Resultant offsets depend on their own output option, and they are always written
			' after the main signals report.
			If sections.ReportSignals.ReportSignalsOutput.ResultantOffSets.Value Then
				ReportBodyTransytSignals.WriteResultantOffsets(context, runSetItem)
			End If
			' No check here, because WriteResults tests its own output options and returns early
			' when none of them is on.
			WriteResults(context, runSetItem)
			If sections.ReportOutput.CFPGraphs.Value Then
				TransytReports.CfpGraphReportWriter.AddCfpGraphsSection(context, runSetItem)
			End If
			If sections.ReportCustomGrids.Value Then
				ReportSections.GridLayoutWriter.WriteLayouts(context, runSetItem, Nothing)
			End If
		End Sub

		''' <summary>
		''' The summary results table for the report's analysis and demand sets, as the summary
		''' results window shows it.
		''' </summary>
		Private Shared Sub WriteSummaryResultsTable(ByVal context As ReportContext, ByVal runSetItem As ReportRunSetItem)
			Dim dataFile As DataFileTransyt = CType(runSetItem.MasterFile.DataFile, DataFileTransyt)
			SectionWriter.WriteSectionHeader(context, Translate("Summary Results"))
			' Result highlighting follows the report style option, so the table looks the way the
			' report style asks.
			Dim settings As New SummaryTables.SummaryTableSettings(dataFile, False, dataFile.TransytData.Options.Reporting.ReportStyles.HighlightResultFields.Value, Color.White)
			' A new progress reporter is made here because this method does not get the report's
			' progress object.
			Dim html As String = New SummaryResultsTables.TransytSummaryResultsTable().RenderHtml(dataFile, settings, False, New ProgressReporter(Nothing, 1, ""))
			' The rendered page is a whole document; only its body goes into the report.
			context._writer.WriteLine(html.Replace("<html>", "").Replace("</html>", ""))
		End Sub

		''' <summary>
		''' One grid per results group switched on in the output options, for links, traffic streams,
		''' pedestrian crossing sides and the network, in each reported time segment.
		''' </summary>
		Private Shared Sub WriteResults(ByVal context As ReportContext, ByVal runSetItem As ReportRunSetItem)
			Dim dataFile As DataFileTransyt = CType(runSetItem.MasterFile.DataFile, DataFileTransyt)
			Dim output = dataFile.TransytData.Options.Reporting.ReportSections.ReportOutput
			Dim network As Network = dataFile.TransytData.Network
			Dim comparer = AppHost.ElvitroApplication.ComparerUniversal

			' Each tuple holds the option flag, the translated title, and a selector that picks
			' one result group out of a results object. The link list and the stream list use the
			' same eight options in the same order.
			Dim linkGroups As New List(Of Tuple(Of Boolean, String, Func(Of LinkResults, IModelObject)))
			linkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of LinkResults, IModelObject))(output.LTSResultSummary.Value, Translate("Summary"), Function(r) r.VehicleSummary))
			linkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of LinkResults, IModelObject))(output.LTSFlowsAndSignals.Value, Translate("Flows and Signals"), Function(r) r.FlowsAndSignals))
			linkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of LinkResults, IModelObject))(output.LTSStopsAndDelay.Value, Translate("Stops and Delays"), Function(r) r.StopsAndDelays))
			linkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of LinkResults, IModelObject))(output.LTSQueuesAndBlocking.Value, Translate("Queues and Blocking"), Function(r) r.QueuesAndBlocking))
			linkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of LinkResults, IModelObject))(output.OutputFuelConsumption.Value, Translate("Fuel Consumption"), Function(r) r.FuelConsumption))
			linkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of LinkResults, IModelObject))(output.LTSJourneyTimes.Value, Translate("Journey Times"), Function(r) r.JourneyTimes))
			linkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of LinkResults, IModelObject))(output.LTSFlare.Value, Translate("Flare"), Function(r) r.Flare))
			linkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of LinkResults, IModelObject))(output.IndividualAdvanced.Value, Translate("Advanced"), Function(r) r.Advanced))

			Dim streamGroups As New List(Of Tuple(Of Boolean, String, Func(Of TrafficStreamResults, IModelObject)))
			streamGroups.Add(Tuple.Create(Of Boolean, String, Func(Of TrafficStreamResults, IModelObject))(output.LTSResultSummary.Value, Translate("Summary"), Function(r) r.VehicleSummary))
			streamGroups.Add(Tuple.Create(Of Boolean, String, Func(Of TrafficStreamResults, IModelObject))(output.LTSFlowsAndSignals.Value, Translate("Flows and Signals"), Function(r) r.FlowsAndSignals))
			streamGroups.Add(Tuple.Create(Of Boolean, String, Func(Of TrafficStreamResults, IModelObject))(output.LTSStopsAndDelay.Value, Translate("Stops and Delays"), Function(r) r.StopsAndDelays))
			streamGroups.Add(Tuple.Create(Of Boolean, String, Func(Of TrafficStreamResults, IModelObject))(output.LTSQueuesAndBlocking.Value, Translate("Queues and Blocking"), Function(r) r.QueuesAndBlocking))
			streamGroups.Add(Tuple.Create(Of Boolean, String, Func(Of TrafficStreamResults, IModelObject))(output.OutputFuelConsumption.Value, Translate("Fuel Consumption"), Function(r) r.FuelConsumption))
			streamGroups.Add(Tuple.Create(Of Boolean, String, Func(Of TrafficStreamResults, IModelObject))(output.LTSJourneyTimes.Value, Translate("Journey Times"), Function(r) r.JourneyTimes))
			streamGroups.Add(Tuple.Create(Of Boolean, String, Func(Of TrafficStreamResults, IModelObject))(output.LTSFlare.Value, Translate("Flare"), Function(r) r.Flare))
			streamGroups.Add(Tuple.Create(Of Boolean, String, Func(Of TrafficStreamResults, IModelObject))(output.IndividualAdvanced.Value, Translate("Advanced"), Function(r) r.Advanced))

			' The network list has seven groups and its own options. It has no Flare group, and
			' its titles already name the network.
			Dim networkGroups As New List(Of Tuple(Of Boolean, String, Func(Of NetworkResults, IModelObject)))
			networkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of NetworkResults, IModelObject))(output.NetworkResultSummary.Value, Translate("Network Results - Summary"), Function(r) r.VehicleSummary))
			networkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of NetworkResults, IModelObject))(output.NetworkFlowsAndSignals.Value, Translate("Network Results - Flows and Signals"), Function(r) r.FlowsAndSignals))
			networkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of NetworkResults, IModelObject))(output.NetworkStopsAndDelay.Value, Translate("Network Results - Stops and Delays"), Function(r) r.StopsAndDelays))
			networkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of NetworkResults, IModelObject))(output.NetworkQueueAndBlocking.Value, Translate("Network Results - Queues and Blocking"), Function(r) r.QueuesAndBlocking))
			networkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of NetworkResults, IModelObject))(output.NetworkFuelConsumption.Value, Translate("Network Results - Fuel Consumption"), Function(r) r.FuelConsumption))
			networkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of NetworkResults, IModelObject))(output.NetworkJourneyTimes.Value, Translate("Network Results - Journey Times"), Function(r) r.JourneyTimes))
			networkGroups.Add(Tuple.Create(Of Boolean, String, Func(Of NetworkResults, IModelObject))(output.NetworkAdvanced.Value, Translate("Network Results - Advanced"), Function(r) r.Advanced))

			' The stream groups share their flags with the link groups, so testing linkGroups
			' covers them too. If every option is off, not even the Results header is written.
			If Not (linkGroups.Any(Function(g) g.Item1) OrElse networkGroups.Any(Function(g) g.Item1) OrElse output.ShowPedestrianCrossingResults.Value) Then Return

			SectionWriter.WriteSectionHeader(context, Translate("Results"))
			' Each key column uses an ancestor-or-self path to read the owning link, the arm and
			' stream, or the crossing and side ID for each row.
			Dim linkColumns As New List(Of GridColumn) From {New GridColumn("ancestor-or-self::Link/ID", Translate("Link"), True, Nothing, "")}
			Dim streamColumns As New List(Of GridColumn) From {New GridColumn("ancestor-or-self::Arm/ID", Translate("Arm"), True, Nothing, ""), New GridColumn("ancestor-or-self::TrafficStream/ID", Translate("Traffic Stream"), True, Nothing, "")}
			Dim sideColumns As New List(Of GridColumn) From {New GridColumn("ancestor-or-self::PedestrianCrossing/ID", Translate("Crossing"), True, Nothing, ""), New GridColumn("ancestor-or-self::Side/ID", Translate("Side"), True, Nothing, "")}

			For Each timeSegment As Integer In context._timeSegments.TimeSegments
				context._pageBreaks.BeginSection()
				' The segment title is written only when more than one segment is reported. For
				' example, {0,1,2} gives three titles and {1} gives none.
				If context._timeSegments.TimeSegments.Count > 1 Then
					SectionWriter.WriteTitle(context, String.Format(Translate("Time segment: {0}"), dataFile.TimeSegmentManager.FormatTimeSegment(timeSegment, False)))
				End If
				' The queries below capture this local copy of the segment rather than the loop
				' variable.
				Dim segment As Integer = timeSegment

				For Each group In networkGroups.Where(Function(g) g.Item1)
					' Each enabled network group is written as one node table taken from the
					' network results for this segment, so the results list must have an entry at
					' that segment index, including 0.
					GridWriter.WriteNode(context, runSetItem, group.Item2, group.Item3(network.NetworkResultss(segment)), Nothing, Nothing, Nothing, Nothing, False, False, 4, TableSectionMode.Full, "", False, False)
				Next

				' With no links, the link grids are skipped, so no empty tables are written.
				If network.Links.Links.Count > 0 Then
					For Each group In linkGroups.Where(Function(g) g.Item1)
						' Each link gives one row, which is the selected group from its results
						' for this segment.
						Dim items As New List(Of IModelObject)(From link In network.Links.Links Select group.Item3(link.Resultss(segment)))
						GridWriter.WriteGrid(context, runSetItem, String.Format(Translate("Links - {0}"), group.Item2), items, comparer, linkColumns, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					Next
				End If

				' Streams from all arms are joined into one list in arm order, so each stream grid
				' covers the whole network.
				Dim streams As List(Of TrafficStream) = (From arm In network.Arms.Arms From stream In arm.TrafficStreams.TrafficStreams Select stream).ToList()
				If streams.Count > 0 Then
					For Each group In streamGroups.Where(Function(g) g.Item1)
						Dim items As New List(Of IModelObject)(From stream In streams Select group.Item3(stream.Resultss(segment)))
						GridWriter.WriteGrid(context, runSetItem, String.Format(Translate("Traffic Streams - {0}"), group.Item2), items, comparer, streamColumns, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					Next
				End If

				If output.ShowPedestrianCrossingResults.Value Then
					' Crossings report only their pedestrian summary, with one row per side of
					' each crossing. When there are no sides, no grid is written, even though the
					' Results header may already be there.
					Dim sides As New List(Of IModelObject)(From crossing In network.PedestrianCrossings.PedestrianCrossings From side In crossing.Sides Select CType(side.Resultss(segment).PedestrianSummary, IModelObject))
					If sides.Count > 0 Then
						GridWriter.WriteGrid(context, runSetItem, Translate("Pedestrian Crossings - Summary"), sides, comparer, sideColumns, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
					End If
				End If
			Next
			' The page-break section is closed once, after the last segment.
			context._pageBreaks.EndSection()
		End Sub

	End Class
End Namespace
