Imports TRANSYT.DataFileNS
Imports ReportOutput
Imports App.RunSets
Imports FrameworkGui.Reports.ReportWriters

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

        Dim html As String = WriteReport(file)

        Assert.Contains("Traffic Streams", html)
        Assert.Contains("Results", html)
        Dim cycleTime As Integer = file.TransytData.Network.NetworkResultss(1).CycleTimeUsed.Value
        Assert.True(cycleTime > 0)
        Assert.Contains(">" & cycleTime & "<", html)
    End Sub

    ''' <summary>The report of the file's current sets, as the report window writes it, without its diagrams.</summary>
    Friend Shared Function WriteReport(file As DataFileTransyt) As String
        Dim reporting = file.TransytData.Options.Reporting.ReportSections
        reporting.ReportNetCon.ReportNetConDiagram.Value = False
        reporting.ReportNetCon.ReportNetConViews.Value = False
        reporting.ReportSignals.ReportSignalsDiagrams.PhaseTimingsDiagram.Value = False
        reporting.ReportSignals.ReportSignalsDiagrams.StageSequenceDiagram.Value = False
        Dim report As New OpenReport()
        report.ProcessDataFile(file)
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ReportTests" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim context As New ReportContext(report.CreateWriter().CloneEmpty(), New TimeSegmentOptions(True, True), New ReportFileTracker(folder, IO.Path.Combine(folder, "test_")), False)
        Dim group As New ComparisonGroup(New ComparisonFile(file, Drawing.Color.Black, file.AnalysisSetManager.CurrentDataSet, file.DemandSetManager.CurrentDataSet), New List(Of ComparisonFile))
        Using runSet As RunSetBuilder = RunSetBuilder.BuildRunSets(group, False, True)
            Return report.Write(runSet, context)
        End Using
    End Function

    ''' <summary>
    ''' The summary's Data Errors and Warnings table shows an error's problem text as its words: a traffic
    ''' stream naming a controller stream with an ampersand in its name reads so on the page, not as markup.
    ''' </summary>
    <Fact> Public Sub ReportDataErrorsTableShowsTheProblemTextAsWords()
        RunNetwork.Load()
        Dim file As New DataFileTransyt(True)
        file.TransytData.Network.GetAllTrafficStreams().First().Signals.ControllerStream.Value = "A&B"
        file.TransytData.Options.Reporting.ReportSections.ReportSummary.Value = True

        Assert.Contains("Controller Stream A&amp;B is missing.", WriteReport(file))
    End Sub

    ''' <summary>A table written in two parts, opened with its headings and then finished with its body, holds its heading row once.</summary>
    <Fact> Public Sub ReportTableWrittenInTwoPartsHoldsItsHeadingRowOnce()
        RunNetwork.Load()
        Dim context As New ReportContext(New OpenReport().CreateWriter().CloneEmpty(), New TimeSegmentOptions(True, True), New ReportFileTracker(IO.Path.GetTempPath(), IO.Path.Combine(IO.Path.GetTempPath(), "test_")), False)
        Dim rows = Function(text As String, type As BasicTableWriter.CellItemBase.CellItemType) New List(Of List(Of BasicTableWriter.CellItemBase)) From {New List(Of BasicTableWriter.CellItemBase) From {New BasicTableWriter.BasicTableCellItemText(text, type)}}
        Dim headings = rows("Stream", BasicTableWriter.CellItemBase.CellItemType.ColumnTitle)

        BasicTableWriter.WriteTable(context, Nothing, headings, rows("1", BasicTableWriter.CellItemBase.CellItemType.Standard), BasicTableWriter.TableSectionMode.HeaderOpen)
        BasicTableWriter.WriteTable(context, Nothing, headings, rows("2", BasicTableWriter.CellItemBase.CellItemType.Standard), BasicTableWriter.TableSectionMode.BodyClose)

        Dim html As String = context._writer.GetTextWriters().Values.First().ToString()
        Assert.Equal(1, Text.RegularExpressions.Regex.Matches(html, ">Stream</td>").Count)
        Assert.EndsWith(">2</td></tr></table>", html)
    End Sub

    ''' <summary>A report beside a file whose folder holds a temp.txt of the user's keeps that file.</summary>
    <Fact> Public Sub ReportFolderBesideTheFileKeepsTheUsersTempTxt()
        RunNetwork.Load()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ReportTests" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        IO.File.WriteAllText(IO.Path.Combine(folder, "temp.txt"), "kept")
        Dim file As New DataFileTransyt(True)
        file.FileName.FileName = IO.Path.Combine(folder, "net.t16")

        Assert.True(Global.App.Base.UtilityRegistry.UtilReport.CreateReport(file).CreateReportFolder(file))
        Assert.Equal("kept", IO.File.ReadAllText(IO.Path.Combine(folder, "temp.txt")))
    End Sub

    ''' <summary>A new file's report with the reporting options as they start: its signals section holds no table.</summary>
    <Fact> Public Sub ReportOfNewFileWithTheStartingOptionsIsWritten()
        RunNetwork.Load()
        Dim file As New DataFileTransyt(True)

        Assert.Contains("Signals", WriteReport(file))
    End Sub

    <Fact> Public Sub ReportViewerSavesTheGeneratedReportAsPdf()
        Dim file As DataFileTransyt = RunNetwork.Load()
        file.TransytData.Options.Reporting.ReportSections.ReportOutput.NetworkResultSummary.Value = True
        Dim pdf As String = IO.Path.Combine(IO.Path.GetTempPath(), "ReportTests" & Guid.NewGuid().ToString("N") & ".pdf")

        Using viewer As New FrameworkGui.Forms.frmReportViewer(file)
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

    ''' <summary>The rows of each report table whose title starts so, in order: each row as its cells' texts joined by |.</summary>
    Friend Shared Function Tables(html As String, title As String) As List(Of List(Of String))
        Dim cells = Function(row As String) String.Join("|", From cell As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(row, "<td[^>]*>(.*?)</td>")
                                                            Select Text.RegularExpressions.Regex.Replace(cell.Groups(1).Value, "<[^>]*>", "").Trim(ChrW(160), " "c))
        Return (From table As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(html, ">" & Text.RegularExpressions.Regex.Escape(title) & "[^<]*</p><table.*?</table>")
                Select (From row As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(table.Value, "<tr>.*?</tr>") Select cells(row.Value)).ToList()).ToList()
    End Function

    ''' <summary>
    ''' The OD matrix's input flows table (File > New: two locations) shows in each cell the flow typed
    ''' from that origin to that destination (PCU/h, in the report's PCU/min).
    ''' </summary>
    <Fact> Public Sub ReportInputFlowsTableShowsTheFlowTypedForEachOdPair()
        RunNetwork.Load()
        Dim file As New DataFileTransyt(True)
        For Each element In file.TransytData.Network.ODMatrices.ODMatrixs.Single().FlowMatrix.Flowelements.Where(Function(e) e.FromLocation.Value <> e.ToLocation.Value)
            element.FlowsAndResultss(1).NormalFlowss.Single().NormalFlow.Value = New Cpdm.Units.FlowValue(If(element.FromLocation.Value = "1", 120, 360), Cpdm.Units.Kind.Hours)
        Next
        file.RaiseRefresh(True, Nothing)
        file.TransytData.Options.Reporting.ReportSections.ReportInput.LocalMatrices.Value = True
        file.TransytData.Options.Reporting.ReportSections.ReportOutput.NetworkResultSummary.Value = True

        Dim table = Tables(WriteReport(file), "Matrix 1 Input Flows").Single()

        Assert.Equal({"1|0.00|2.00", "2|6.00|0.00"}, table.Skip(2))
    End Sub

    ''' <summary>A new file run with two time segments, its report showing the Flows table of each segment, the summary first.</summary>
    Friend Shared Function RunTwoSegments() As DataFileTransyt
        RunNetwork.Load()
        Dim file As New DataFileTransyt(True)
        file.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = 2
        file.RaiseRefresh(True, Nothing)
        Assert.True(file.Runner.ExecuteGuarded(False, Global.Animation.ModelRunner.RunMode.Background, False))
        file.TransytData.Options.Reporting.ReportSections.ReportInput.LTSFlowData.Value = True
        file.TransytData.Options.Reporting.ReportSections.ReportOutput.NetworkResultSummary.Value = True
        file.TransytData.Options.Reporting.ReportStyles.ShowTimeSegments.Value = True
        file.TransytData.Options.Reporting.ReportStyles.ShowSummaryTimeSegments.Value = True
        Return file
    End Function

    ''' <summary>
    ''' After a run of two time segments the input report's Flows table of each segment, the summary
    ''' first, shows each traffic stream's flows of that segment.
    ''' </summary>
    <Fact> Public Sub ReportFlowsTableOfEachTimeSegmentShowsTheStreamsFlowsOfThatSegment()
        Dim file As DataFileTransyt = RunTwoSegments()

        Dim flowTables = Tables(WriteReport(file), "Flows")

        Assert.Equal(3, flowTables.Count)
        For segment As Integer = 0 To 2
            For Each arm In file.TransytData.Network.Arms.Arms
                Dim stream = arm.TrafficStreams.TrafficStreams.Single()
                Dim row = flowTables(segment).Single(Function(r) r.StartsWith(DirectCast(arm, Core.IUniquelyIdentified).UniqueID.Value & "|" & stream.UniqueID.Value & "|"))
                Assert.Equal(stream.Flowss(segment).TotalFlowPCU.Value.minute.ToString("0.00"), row.Split("|"c)(3))
            Next
        Next
    End Sub

    ''' <summary>
    ''' The run network's report with its Network Diagrams section, made with the main window's Report button
    ''' (as after the report was configured once); the report viewer it opens.
    ''' </summary>
    Private Shared Function ReportWithNetworkDiagram() As FrameworkGui.Forms.frmReportViewer
        Dim file As DataFileTransyt = RunNetworkInMainWindow()
        Dim mainWindow = ProgramServices.MainWindow()
        file.TransytData.Options.Reporting.ReportSections.ReportNetCon.ReportNetConDiagram.Value = True
        file.ReportConfigurationInitialised = True
        Dim reportButton = GetType(FrameworkGui.Forms.frmMain).GetProperty("cmdGenerateReport", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        DirectCast(reportButton.GetValue(mainWindow), Windows.Forms.ToolStripButton).PerformClick()
        Return OpenViewer(file)
    End Function

    ''' <summary>The run network, made the main window's current file.</summary>
    Private Shared Function RunNetworkInMainWindow() As DataFileTransyt
        Dim file As DataFileTransyt = RunNetwork.Load()
        If App.Common.AppState.FileManager.CurrentFile IsNot file Then App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        ProgramServices.MainWindow()
        App.Common.AppState.FileManager.SetCurrentFile(file, True, True)
        Return file
    End Function

    ''' <summary>The file's open report viewer, if any.</summary>
    Private Shared Function OpenViewer(file As DataFileTransyt) As FrameworkGui.Forms.frmReportViewer
        Return DirectCast(FrameworkGui.Forms.frmTemplateMDIChild.FindOpenForm(file, GetType(FrameworkGui.Forms.frmReportViewer)), FrameworkGui.Forms.frmReportViewer)
    End Function

    ''' <summary>The pictures the report's page names in its IMG tags.</summary>
    Private Shared Function PictureNames(viewer As FrameworkGui.Forms.frmReportViewer) As List(Of String)
        Return (From image As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(IO.File.ReadAllText(viewer.ReportPath), "<IMG [^>]*SRC=[""']([^""']*)[""']")
                Select image.Groups(1).Value).ToList()
    End Function

    ''' <summary>
    ''' The report's whole-network picture (the first of its Network Diagrams section) shows the whole network as
    ''' the diagram window's Fit shows it: its streams drawn, clear of the picture's sides.
    ''' </summary>
    <Fact> Public Sub ReportsWholeNetworkPictureShowsTheWholeNetwork()
        Dim viewer = ReportWithNetworkDiagram()

        Using picture As New Drawing.Bitmap(IO.Path.Combine(IO.Path.GetDirectoryName(viewer.ReportPath), PictureNames(viewer).First()))
            ' The columns that hold the streams' green.
            Dim green = (From x In Enumerable.Range(0, picture.Width) From y In Enumerable.Range(0, picture.Height)
                         Let colour = picture.GetPixel(x, y) Where colour.G > 100 AndAlso colour.R < 100 AndAlso colour.B < 100 Select x).ToList()
            Assert.NotEmpty(green)
            Assert.InRange(green.Min(), 1, picture.Width \ 2)
            Assert.InRange(green.Max(), picture.Width \ 2, picture.Width - 2)
        End Using
    End Sub

    ''' <summary>
    ''' Every picture the report's page names lies in the report's folder, and the report saved as PDF holds it
    ''' (an image of its size).
    ''' </summary>
    <Fact> Public Sub ReportsPicturesLieInItsFolderAndShowInItsPdf()
        Dim viewer = ReportWithNetworkDiagram()
        Dim folder As String = IO.Path.GetDirectoryName(viewer.ReportPath)
        Dim pdf As String = IO.Path.Combine(IO.Path.GetTempPath(), "ReportTests" & Guid.NewGuid().ToString("N") & ".pdf")

        viewer.SavePdf(pdf)

        Dim images As String = PrintTests.Run("pdfimages", "-list """ & pdf & """")
        Assert.NotEmpty(PictureNames(viewer))
        Assert.All(PictureNames(viewer), Sub(name)
                                             Assert.True(IO.File.Exists(IO.Path.Combine(folder, name)), name)
                                             Using picture As New Drawing.Bitmap(IO.Path.Combine(folder, name))
                                                 Assert.Matches(" image +" & picture.Width & " +" & picture.Height & " ", images)
                                             End Using
                                         End Sub)
    End Sub

    ''' <summary>
    ''' The main window's Config report button opens the Report Configurator on the run network: its Generate
    ''' Report and Close buttons and its layouts drop-down lie whole inside it, and Close closes it with no report.
    ''' </summary>
    <Fact> Public Sub ReportConfiguratorShowsItsFootWholeAndCloseMakesNoReport()
        Dim file As DataFileTransyt = RunNetworkInMainWindow()
        ' A report page that an earlier test wrote is removed, so a page there now was written by this click.
        Dim earlier = OpenViewer(file)
        If earlier?.ReportPath IsNot Nothing Then IO.File.Delete(earlier.ReportPath)
        Dim outside As List(Of String) = Nothing
        Using closer As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        Dim configurator = Windows.Forms.Application.OpenForms.OfType(Of TRANSYT_GUI.Forms.frmReportConfigurator)().FirstOrDefault()
                                        If configurator Is Nothing Then Return
                                        closer.Stop()
                                        outside = (From control As Windows.Forms.Control In {configurator.btnGenerateReport, configurator.btnClose, configurator.Panel1}
                                                   Where Not configurator.ClientRectangle.Contains(control.Bounds) Select control.Name).ToList()
                                        configurator.btnClose.PerformClick()
                                    End Sub
            closer.Start()
            ProgramServices.MainWindow().cmdConfigureReport.PerformClick()
        End Using

        Assert.Empty(outside)
        Dim viewer = OpenViewer(file)
        Assert.False(viewer.ReportPath IsNot Nothing AndAlso IO.File.Exists(viewer.ReportPath))
    End Sub

End Class
