' Builds the report body for a TRANSYT data file, adding VISSIM input and result sections to the
' standard report. CreateWriter supplies a multi-format writer with two in-memory writers, one for
' EMF images and one for PNG images. WriteDataSetSection reads the reporting toggles from the run
' set item's master data file and writes sections in a fixed order: file summary, VISSIM settings,
' VISSIM results, network diagram, signals, then custom grids. Both VISSIM helpers read from the
' VISSIM node under the network's traffic options.
Imports ReportSections
Imports ReportOutput
Imports FrameworkGui.Reports.ReportWriters
Imports FrameworkGui.Reports.ReportInputs
Imports TRANSYT.DataFileNS
Imports Utilities
Imports FrameworkGui.Reports
Imports FrameworkGui.Reports.ReportGeneration
Imports TRANSYT_GUI.Reports
Imports Core
Imports TransytResults

Namespace App.VissimIntegration
Friend Class TransytReportBody
    Inherits ReportBodyTransyt


    ''' <summary>
    ''' Each image-format setting gets its own fresh StringWriter, so the report text is built in
    ''' memory rather than written to a file.
    ''' </summary>
    Public Overrides Function CreateWriter() As ReportOutput.MultiFormatWriter
        Dim writers As New Dictionary(Of FrameworkGui.Reports.ReportGeneration.EnumReportImageFormat, MultiFormatWriter.FormatWriter)
        writers.Add(FrameworkGui.Reports.ReportGeneration.EnumReportImageFormat.UseMetafiles, New MultiFormatWriter.FormatWriter(New IO.StringWriter, System.Drawing.Imaging.ImageFormat.Emf))
        writers.Add(FrameworkGui.Reports.ReportGeneration.EnumReportImageFormat.UseBitmaps, New MultiFormatWriter.FormatWriter(New IO.StringWriter, System.Drawing.Imaging.ImageFormat.Png))
        Return New ReportOutput.MultiFormatWriter(writers)
    End Function

    ''' <summary>
    ''' The order of the blocks below sets the order of sections in the report, so moving a block
    ''' moves its section.
    ''' </summary>
    Protected Overrides Sub WriteDataSetSection(progress As ProgressReporting.ProgressReporter, context As ReportOutput.ReportContext, runSets As App.RunSets.RunSetBuilder, runSetItem As FrameworkGui.Reports.ReportInputs.ReportRunSetItem)
        ' The master file's data is treated as a DataFileTransyt, and every toggle tested below
        ' comes from its reporting options.
        Dim ltmdatafile As DataFileTransyt = runSetItem.MasterFile.DataFile

		If ltmdatafile.TransytData.Options.Reporting.ReportSections.ReportSummary.Value Then
			TransytReports.FileSummaryReports.WriteFileSummary(context, runSetItem)
		End If

        If ltmdatafile.TransytData.Options.Reporting.ReportVISSIMInput.Value Then
            WriteVISSIMInputTable(context, runSetItem)
        End If

        If ltmdatafile.TransytData.Options.Reporting.ReportVISSIMOutput.Value Then
            WriteVISSIMOutputTable(context, runSetItem)
        End If

		If ltmdatafile.TransytData.Options.Reporting.ReportSections.ReportNetCon.ReportNetConDiagram.Value Then
			TransytReports.NetworkDiagramReport.Generate(context, runSetItem)
		End If

		' Unlike the other sections, the signals report has no option check and is always written.
		ReportBodyTransytSignals.WriteSignalsReport(context, runSetItem)

		If ltmdatafile.TransytData.Options.Reporting.ReportSections.ReportCustomGrids.Value Then
			ReportSections.GridLayoutWriter.WriteLayouts(context, runSetItem, Nothing)
		End If
	End Sub

    Private Shared Sub WriteVISSIMInputTable(ByVal globalLayout As ReportContext, ByVal runSetItem As ReportRunSetItem)
        ' Run settings and post-run settings are each wrapped in a one-item list because WriteGrid
        ' takes a list of model objects.
        Dim vissimData As LinkSourceNode = CType(runSetItem.MasterFile.DataFile, DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.VISSIM
        SectionWriter.WriteSectionHeader(globalLayout, "VISSIM Settings")
        GridWriter.WriteGrid(globalLayout, runSetItem, "", New List(Of IModelObject)(New IModelObject() {vissimData.RunSettings}), Nothing, Nothing, Nothing, Nothing, False, False, 4, BasicTableWriter.TableSectionMode.Full, "", False, False, False, False, "")
        GridWriter.WriteGrid(globalLayout, runSetItem, "", New List(Of IModelObject)(New IModelObject() {vissimData.PostRunSettings}), Nothing, Nothing, Nothing, Nothing, False, False, 4, BasicTableWriter.TableSectionMode.Full, "", False, False, False, False, "")
    End Sub

    Private Shared Sub WriteVISSIMOutputTable(ByVal globalLayout As ReportContext, ByVal runSetItem As ReportRunSetItem)
        Dim ltmdatafile As DataFileTransyt = runSetItem.MasterFile.DataFile
        Dim options As LinkSourceNode = ltmdatafile.TransytData.Network.NetworkOptions.TrafficOptions.VISSIM
        SectionWriter.WriteSectionHeader(globalLayout, "VISSIM Results")

        ' Only children whose schema element type is VISSIMResultItems produce a grid and all
        ' others are skipped, so with none of them the section is just its header.
        For Each locationToRecord As IModelObject In DataModelUtilities.UtilDataModelExploring.GetChildObjects(options.RunSettings.VResults)
            If locationToRecord.Schema.ElementType = "b:VISSIMResultItems" Then
                ' The grid title comes from the item's presentation style, and its rows come from
                ' the item's ResultItem, reached through the IResultsFile cast.
                GridWriter.WriteGrid(globalLayout, runSetItem, DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(ltmdatafile, locationToRecord, True), CType(locationToRecord, IResultsFile).ResultItem, Nothing, Nothing, Nothing, Nothing, False, False, 4, BasicTableWriter.TableSectionMode.Full, "", False, False, False, False, "")
            End If
        Next
    End Sub

End Class
End Namespace
