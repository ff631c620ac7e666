' Writes the cyclic flow profile graphs section of a report as HTML tables. AddCfpGraphsSection
' loops over each non-zero time segment and each configured CFP graph. It lays out one bordered
' cell per listed link or traffic stream in one or two columns. WriteCfpGraph fills a cell by
' resolving the identifier to a model object, rendering graph images through a graph form and
' writing them out. No section is written when no graphs are configured.
Imports ActiveDataNavigation
Imports App.TransytHelpers
Imports Core
Imports FrameworkGui.Reports.ReportInputs
Imports Localisation
Imports ReportOutput
Imports ReportSections
Imports TRANSYT.DataFileNS
Imports TRANSYT_GUI.Forms.Graphs
Imports TRANSYTDataModel.TRANSYTData
Imports TransytResults

Namespace TransytReports
Friend Class CfpGraphReportWriter
	''' <summary>
	''' Identifiers containing the separator are parsed as arm and traffic stream, and others are
	''' treated as link identifiers. The image name follows from the parsed parts, so arm 1 stream 2
	''' gives "CFPGraph_A_1_TS_2".
	''' </summary>
	Private Shared Sub WriteCfpGraph(ByVal report As ReportContext, ByVal runSetItem As ReportRunSetItem, ByVal linkOrStream As String, ByVal cfpGraph As CFPGraph, ByVal timeSegment As Integer)
		Dim dataFileTransyt As DataFileTransyt = CType(runSetItem.MasterFile.DataFile, DataFileTransyt)
		Dim imageName As String = ""
		Dim item As IModelObject = Nothing
		If ArmTrafficStreamId.HasSeparator(linkOrStream) Then
			Dim streamId As New ArmTrafficStreamId(linkOrStream)
			item = ArmTrafficStreamId.GetTrafficStream(dataFileTransyt.TransytData, New ArmTrafficStreamId(linkOrStream))
			imageName = String.Format("CFPGraph_A_{0}_TS_{1}", streamId.Arm, streamId.TrafficStream)
		Else
			item = ArmTrafficStreamId.GetLink(dataFileTransyt.TransytData, linkOrStream)
			imageName = String.Format("CFPGraph_L_{0}", linkOrStream)
		End If
		' If the data file's entry at index 1 is Nothing, the cell gets a translated not-run
		' message instead of graphs.
		If dataFileTransyt(1) Is Nothing Then
			report._writer.Write(String.Format(Translator.Translate("No data - file not run?")))
			Return
		End If
		' An identifier that resolves to no object leaves an empty cell.
		If item Is Nothing Then
			report._writer.Write("")
			Return
		End If
		Dim graphImages As List(Of ImageReport.ImageOutput) = ImageReport.CreateImageOutputs(report, imageName, New Size(500, 400), False, 2.0)
		' Each image output gets its own graph form, which is disposed after saving. Graph types
		' other than Cfp and Traffic render nothing, but the outputs are still written below.
		For Each current As ImageReport.ImageOutput In graphImages
			Dim graphForm As frmGraphSpecialised = Nothing
			If cfpGraph.GraphType.Value = GraphTypeSetting.CfpGraphType.Cfp Then
				graphForm = New frmGraphFlow(dataFileTransyt)
				CType(graphForm, frmGraphFlow).GraphType = frmGraphFlow.FlowGraphType.Flow_InProfile
			ElseIf cfpGraph.GraphType.Value = GraphTypeSetting.CfpGraphType.Traffic Then
				graphForm = New frmGraphSpatial(dataFileTransyt)
				CType(graphForm, frmGraphSpatial).GraphType = frmGraphSpatial.SpatialGraphValue.flow_In_Green
			End If
			If graphForm IsNot Nothing Then
				Dim activeElement As New ActiveElement(dataFileTransyt, item, False)
				graphForm.SaveGraphImage(activeElement, timeSegment, current.FileName, current.Format, current.Size)
				graphForm.Dispose()
				graphForm = Nothing
			End If
		Next
		' Two-by-two layouts display images at 333 by 267 and one-column layouts at 600 by 480;
		' any other layout writes no images.
		If cfpGraph.LayoutType.Value = LayoutTypeSetting.LayoutType.TwoByTwo Then
			ImageReport.WriteImages(report, graphImages, False, 333, 267)
			Return
		End If
		If cfpGraph.LayoutType.Value = LayoutTypeSetting.LayoutType.OneColumn Then
			ImageReport.WriteImages(report, graphImages, False, 600, 480)
		End If
	End Sub

	Public Shared Sub AddCfpGraphsSection(ByVal report As ReportContext, ByVal runSetItem As ReportRunSetItem)
		Dim dataFileTransyt As DataFileTransyt = CType(runSetItem.MasterFile.DataFile, DataFileTransyt)
		If dataFileTransyt.TransytData.Options.Reporting.CFPGraphs.CFPGraphs.Count = 0 Then
			Return
		End If
		report._pageBreaks.BeginSection()
		SectionWriter.WriteSectionHeader(report, Translator.Translate("Cyclic Flow Profile Graphs"))
		For Each timeSegment As Integer In report._timeSegments.TimeSegments
			' Time segment 0 is skipped.
			If timeSegment = 0 Then
				Continue For
			End If
			report._pageBreaks.BeginSection()
			' A time segment title is written only when the report covers more than one segment.
			If report._timeSegments.TimeSegments.Count > 1 Then
				SectionWriter.WriteTitle(report, String.Format(Translator.Translate("Time segment: {0}"), dataFileTransyt.TimeSegmentManager.FormatTimeSegment(timeSegment, False)))
			End If
			report._writer.Write("")
			For Each cfpGraph As CFPGraph In dataFileTransyt.TransytData.Options.Reporting.CFPGraphs.CFPGraphs
				report._writer.Write("<table class='keeptogether' style='border-style:none' no-collapse='true'>")
				Dim column As Integer = 1
				' For layouts other than OneColumn and TwoByTwo, columns stays 0, so every cell
				' opens and closes its own row.
				Dim columns As Integer
				If cfpGraph.LayoutType.Value = LayoutTypeSetting.LayoutType.OneColumn Then
					columns = 1
				ElseIf cfpGraph.LayoutType.Value = LayoutTypeSetting.LayoutType.TwoByTwo Then
					columns = 2
				End If
				For Each linkOrStream As String In cfpGraph.LinksAndTrafficStreams.ValueCsv
					If column = 1 Then
						report._writer.Write("<tr>")
					End If
					report._writer.Write("<td style='border-style:solid;border-color:black;border-width:1'>")
					WriteCfpGraph(report, runSetItem, linkOrStream, cfpGraph, timeSegment)
					report._writer.Write("</td>")
					column += 1
					If column > columns Then
						column = 1
						report._writer.Write("</tr>")
					End If
				Next
				' After the loop, column is one past the last filled cell, so decrementing gives
				' the number of cells in an unfinished row. With two columns and two identifiers
				' it ends at 0 and no padding is written; otherwise empty cells pad the row before
				' it is closed.
				column -= 1
				If column > 0 And column < columns Then
					For i As Integer = column To columns
						report._writer.Write("<td></td>")
					Next
					report._writer.Write("</tr>")
				End If
				report._writer.Write("</table>")
			Next
		Next
		report._pageBreaks.EndSection()
	End Sub
End Class
End Namespace
