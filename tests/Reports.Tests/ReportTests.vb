Imports TRANSYT.DataFileNS
Imports ReportOutput
Imports App.RunSets

Public Class ReportTests

    ''' <summary>Opens the report body's section hook to the test.</summary>
    Private Class OpenReport
        Inherits TRANSYT_GUI.Reports.ReportBodyTransyt

        Public Function Write(runSet As RunSetBuilder, context As ReportContext) As String
            Dim item = runSet.RunSetItems.First()
            context._timeSegments.SetListsFromTuple(GetSeriesIndexes(item))
            WriteDataSetSection(New ProgressReporting.ProgressReporter(Nothing, 1), context, runSet, item)
            Dim body As String = context._writer.GetTextWriters().Values.First().ToString()
            Dim populated = FrameworkGui.Reports.PostProcessing.ReportPopulating.PopulateReport(Me, New HtmlBuffer("<html><body>" & body & "</body></html>"), context._sections, runSet, False, False, New ProgressReporting.ProgressReporter(Nothing, 1))
            Return populated.Html
        End Function
    End Class

    <Fact> Public Sub ReportOfRunNetworkHoldsInputAndResultSectionsWithTheRunsNumbers()
        Dim file As DataFileTransyt = RunNetwork.Load()
        Dim reporting = file.TransytData.Options.Reporting
        reporting.ReportSections.ReportSummary.Value = True
        reporting.ReportSections.ReportInput.LTSBasicData.Value = True
        reporting.ReportSections.ReportOutput.LTSResultSummary.Value = True
        reporting.ReportSections.ReportOutput.NetworkResultSummary.Value = True
        reporting.ReportSections.ReportNetCon.ReportNetConDiagram.Value = False
        reporting.ReportSections.ReportNetCon.ReportNetConViews.Value = False
        reporting.ReportSections.ReportSignals.ReportSignalsDiagrams.PhaseTimingsDiagram.Value = False
        reporting.ReportSections.ReportSignals.ReportSignalsDiagrams.StageSequenceDiagram.Value = False

        Dim report As New OpenReport()
        report.ProcessDataFile(file)
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ReportTests" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim context As New ReportContext(report.CreateWriter().CloneEmpty(), New TimeSegmentOptions(True, True), New ReportFileTracker(folder, IO.Path.Combine(folder, "test_")), False)
        Dim group As New ComparisonGroup(New ComparisonFile(file, Drawing.Color.Black, file.AnalysisSetManager.CurrentDataSet, file.DemandSetManager.CurrentDataSet), New List(Of ComparisonFile))
        Using runSet As RunSetBuilder = RunSetBuilder.BuildRunSets(group, False, True)
            Dim html As String = report.Write(runSet, context)

            Assert.Contains("Traffic Streams", html)
            Assert.Contains("Results", html)
            Dim cycleTime As Integer = file.TransytData.Network.NetworkResultss(1).CycleTimeUsed.Value
            Assert.True(cycleTime > 0)
            Assert.Contains(">" & cycleTime & "<", html)
        End Using
    End Sub

    <Fact> Public Sub ReportViewerSavesTheGeneratedReportAsPdf()
        Dim file As DataFileTransyt = RunNetwork.Load()
        file.TransytData.Options.Reporting.ReportSections.ReportOutput.NetworkResultSummary.Value = True
        Dim pdf As String = IO.Path.Combine(IO.Path.GetTempPath(), "ReportTests" & Guid.NewGuid().ToString("N") & ".pdf")

        Using viewer As New ns42.frmReportViewer(file)
            viewer.GenerateReport(False)
            Assert.True(IO.File.Exists(viewer.ReportPath))
            viewer.SavePdf(pdf)
        End Using

        Dim bytes As Byte() = IO.File.ReadAllBytes(pdf)
        Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(bytes, 0, 4))
    End Sub

    <Fact> Public Sub ReportGridColumnsAreFieldsNotChildSections()
        Dim file As DataFileTransyt = RunNetwork.Load()
        Dim stream = file.TransytData.Network.GetAllTrafficStreams().First()

        Dim columns = FrameworkGui.Reports.ReportWriters.GridWriter.BuildColumnsFromSchema(file, stream, False)

        Assert.Contains(columns, Function(c) c.FieldXPath = "SaturationFlow")
        Assert.DoesNotContain(columns, Function(c) c.FieldXPath = "Flows")
    End Sub

    ''' <summary>Report cells find their values by the item's path: each traffic stream's path leads back to that stream, not the first.</summary>
    <Fact> Public Sub ReportCellPathOfEachTrafficStreamLeadsToThatStream()
        Dim file As DataFileTransyt = RunNetwork.Load()
        Dim xpath = Utilities.DataModelUtilities.UtilDataModelXPathHelper
        Dim streams = file.TransytData.Network.GetAllTrafficStreams().ToList()
        Assert.True(streams.Count > 1)

        For Each stream In streams
            Assert.Same(stream, xpath.SelectNode(file.Data, xpath.GetXPath(stream)))
        Next
    End Sub

End Class
