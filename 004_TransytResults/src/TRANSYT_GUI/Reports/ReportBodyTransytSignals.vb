' Writes the signals section of the TRANSYT report, with resultant offsets as a separate grid.
' WriteSignalsReport returns at once when the network has no controller streams. Otherwise it
' writes the section header and passes the streams to WriteControllerStreams, either one at a time
' under per-stream headings or all together. WriteControllerStreams reads the reporting options
' again and writes each enabled grid, then each stream's diagrams. Most grids go through the
' private WriteGrid, which puts the shared ControllerStreamColumn first, so every row names its
' controller stream.
Imports FrameworkGui.Reports.ReportInputs
Imports FrameworkGui.Reports.ReportWriters
Imports FrameworkGui.Reports.ReportWriters.BasicTableWriter
Imports FrameworkGui.Reports.ReportWriters.GridWriter
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Localisation.Translator
Imports Core
Imports App.Common
Imports ReportOutput
Imports ReportSections

Namespace TRANSYT_GUI.Reports
	''' <summary>
	''' The signals part of the report: controller stream input data, resultant signal timings and
	''' the signal diagrams, each switched on by the file's signals reporting options. With
	''' GroupByControllerStream each controller stream gets its own block of grids; otherwise each
	''' grid lists every controller stream.
	''' </summary>
	Friend Class ReportBodyTransytSignals

		''' <summary>
		''' The ancestor-or-self path finds the owning controller stream for items nested at any
		''' depth (phases, stages, delays, green periods) as well as for a stream itself.
		''' </summary>
		Private Shared ReadOnly ControllerStreamColumn As New GridColumn("ancestor-or-self::ControllerStream/ID", Translate("Controller Stream"), True, Nothing, "")
		''' <summary>
		''' Has a blank heading and keys rows by their Index attribute, for items that have no ID of
		''' their own.
		''' </summary>
		Private Shared ReadOnly IndexColumn As New GridColumn("attribute::Index", "", True, Nothing, "")
		Private Shared ReadOnly PhaseColumn As New GridColumn("ancestor-or-self::Phase/ID", Translate("Phase"), True, Nothing, "")

		Public Shared Sub WriteSignalsReport(ByVal context As ReportContext, ByVal runSetItem As ReportRunSetItem)
			' The cast assumes the master file holds a TRANSYT data file; any other type throws
			' InvalidCastException.
			Dim dataFile As DataFileTransyt = CType(runSetItem.MasterFile.DataFile, DataFileTransyt)
			Dim options = dataFile.TransytData.Options.Reporting.ReportSections.ReportSignals
			Dim streams As List(Of ControllerStream) = dataFile.TransytData.Network.ControllerStreams.ControllerStreams.ToList()
			If streams.Count = 0 Then Return

			SectionWriter.WriteSectionHeader(context, Translate("Signals"))
			If options.GroupByControllerStream.Value Then
				For Each stream As ControllerStream In streams
					' A page-break section is begun before each stream's heading and grids.
					context._pageBreaks.BeginSection()
					SectionWriter.WriteTableHeader(context, String.Format(Translate("Controller Stream {0}"), stream.UniqueID.Value), 1, True)
					' A one-item list lets the shared grid code write only this stream's rows.
					WriteControllerStreams(context, runSetItem, New List(Of ControllerStream) From {stream})
				Next
			Else
				WriteControllerStreams(context, runSetItem, streams)
			End If
			context._pageBreaks.EndSection()
		End Sub

		''' <summary>
		''' The resultant offsets of every controller stream.
		''' </summary>
		Public Shared Sub WriteResultantOffsets(ByVal context As ReportContext, ByVal runSetItem As ReportRunSetItem)
			Dim dataFile As DataFileTransyt = CType(runSetItem.MasterFile.DataFile, DataFileTransyt)
			' Gives one row per controller stream, taken from its Offsets object. An empty network
			' writes nothing, because WriteGrid returns on an empty list.
			Dim offsets As New List(Of IModelObject)(From stream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams Select CType(stream.Offsets, IModelObject))
			WriteGrid(context, runSetItem, Translate("Resultant Offsets"), offsets)
		End Sub

		Private Shared Sub WriteControllerStreams(ByVal context As ReportContext, ByVal runSetItem As ReportRunSetItem, ByVal streams As List(Of ControllerStream))
			Dim dataFile As DataFileTransyt = CType(runSetItem.MasterFile.DataFile, DataFileTransyt)
			Dim signals = dataFile.TransytData.Options.Reporting.ReportSections.ReportSignals
			Dim input = signals.ReportSignalsInput
			Dim output = signals.ReportSignalsOutput
			Dim diagrams = signals.ReportSignalsDiagrams

			If input.ControllerStreamData.Value Then
				' No extra key column is passed, so these rows are keyed by controller stream
				' only.
				WriteGrid(context, runSetItem, Translate("Controller Streams"), New List(Of IModelObject)(streams))
			End If
			If input.PhaseData.Value Then
				' Phases of all the given streams are flattened into one list and keyed by stream,
				' then phase ID. With grouping on, the list holds one stream's phases.
				WriteGrid(context, runSetItem, Translate("Phases"), New List(Of IModelObject)(From stream In streams From phase In stream.Phases.Phases Select CType(phase, IModelObject)), PhaseColumn)
			End If
			If input.LibraryStageData.Value Then
				WriteGrid(context, runSetItem, Translate("Library Stages"), New List(Of IModelObject)(From stream In streams From stage In stream.StageLibrary.LibraryStages Select CType(stage, IModelObject)), New GridColumn("ancestor-or-self::LibraryStage/ID", Translate("Stage"), True, Nothing, ""))
			End If
			If input.StageSequenceData.Value Then
				WriteGrid(context, runSetItem, Translate("Stage Sequences"), New List(Of IModelObject)(From stream In streams From sequence In stream.StageSequences.StageSequences Select CType(sequence, IModelObject)), New GridColumn("ancestor-or-self::StageSequence/ID", Translate("Sequence"), True, Nothing, ""))
			End If
			If input.ClearanceTimes.Value Then
				' The ClearanceTimes option switches on the Phase Delays grid.
				WriteGrid(context, runSetItem, Translate("Phase Delays"), New List(Of IModelObject)(From stream In streams From delay In stream.Delays.Delays Select CType(delay, IModelObject)), IndexColumn)
			End If
			If input.IntergreenMatrix.Value Then
				WriteGrid(context, runSetItem, Translate("Intergreen Matrix"), New List(Of IModelObject)(From stream In streams From element In stream.IntergreenMatrix.IGelements Select CType(element, IModelObject)), IndexColumn)
			End If
			' Either the input option for banned stage changes or the output option for resultant
			' interstages brings in this grid, and it is written once even when both are set.
			If input.BannedStageChangeMatrix.Value OrElse output.ResultantInterstageMatrix.Value Then
				WriteGrid(context, runSetItem, Translate("Interstage Matrix"), New List(Of IModelObject)(From stream In streams From element In stream.InterstageMatrix.ISelements Select CType(element, IModelObject)), IndexColumn)
			End If

			If output.ResultantStages.Value Then
				WriteGrid(context, runSetItem, Translate("Resultant Stages"), New List(Of IModelObject)(From stream In streams From stage In stream.Stages.Stages Select CType(stage, IModelObject)), IndexColumn)
			End If
			If output.ResultantGreenPeriod.Value Then
				' Green periods are two levels below the stream, so rows are keyed by stream,
				' phase and period index.
				WriteGrid(context, runSetItem, Translate("Resultant Phase Green Periods"), New List(Of IModelObject)(From stream In streams From phase In stream.Phases.Phases From period In phase.GreenPeriods.GreenPeriods Select CType(period, IModelObject)), PhaseColumn, IndexColumn)
			End If
			If output.TrafficStreamGreenTimes.Value Then
				Dim streamIds As New List(Of String)(From stream In streams Select stream.UniqueID.Value)
				' Traffic streams sit under arms rather than controller streams, so they are
				' matched by the ControllerStream value on their signals. For example, when only
				' stream "1" is reported, a traffic stream whose signals name stream "2" is left
				' out.
				Dim trafficStreamSignals As New List(Of IModelObject)(From arm In dataFile.TransytData.Network.Arms.Arms From trafficStream In arm.TrafficStreams.TrafficStreams Where streamIds.Contains(trafficStream.Signals.ControllerStream.Value) Select CType(trafficStream.Signals, IModelObject))
				' With no matching traffic streams, no grid is written.
				If trafficStreamSignals.Count > 0 Then
					' Arm and traffic stream columns replace the controller stream column, because
					' these rows lie under arms. For that reason GridWriter is called directly
					' rather than through WriteGrid.
					Dim columns As New List(Of GridColumn) From {New GridColumn("ancestor-or-self::Arm/ID", Translate("Arm"), True, Nothing, ""), New GridColumn("ancestor-or-self::TrafficStream/ID", Translate("Traffic Stream"), True, Nothing, "")}
					GridWriter.WriteGrid(context, runSetItem, Translate("Traffic Stream Green Times"), trafficStreamSignals, AppHost.ElvitroApplication.ComparerUniversal, columns, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
				End If
			End If
			If output.ResultantPenalties.Value Then
				' Writes one penalties grid per reported time segment, segment 0 included. Each
				' row is the stream's results for that segment, read by segment number from
				' Resultss.
				For Each timeSegment As Integer In context._timeSegments.TimeSegments
					Dim segment As Integer = timeSegment
					WriteGrid(context, runSetItem, String.Format(Translate("Penalties ({0})"), dataFile.TimeSegmentManager.FormatTimeSegment(segment, False)), New List(Of IModelObject)(From stream In streams Select CType(stream.Resultss(segment), IModelObject)))
				Next
			End If

			' Diagrams follow all the grids. For each stream, the phase timings diagram comes
			' before the stage sequence diagram.
			For Each stream As ControllerStream In streams
				If diagrams.PhaseTimingsDiagram.Value Then
					TransytReports.ControllerStreamDiagramReports.WritePhaseTimingsDiagram(context, runSetItem, stream)
				End If
				If diagrams.StageSequenceDiagram.Value Then
					TransytReports.ControllerStreamDiagramReports.WriteStageSequenceDiagram(context, runSetItem, stream)
				End If
			Next
		End Sub

		''' <summary>
		''' A grid keyed by controller stream and then by the given key columns. Nothing is written
		''' for an empty list.
		''' </summary>
		Private Shared Sub WriteGrid(ByVal context As ReportContext, ByVal runSetItem As ReportRunSetItem, ByVal title As String, ByVal items As List(Of IModelObject), ByVal ParamArray keyColumns As GridColumn())
			' With an empty list, nothing is written, not even the title.
			If items.Count = 0 Then Return
			Dim columns As New List(Of GridColumn) From {ControllerStreamColumn}
			' keyColumns may be empty, which leaves the controller stream column as the only key.
			columns.AddRange(keyColumns)
			GridWriter.WriteGrid(context, runSetItem, title, items, AppHost.ElvitroApplication.ComparerUniversal, columns, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
		End Sub

	End Class
End Namespace
