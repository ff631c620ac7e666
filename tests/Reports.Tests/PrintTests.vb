Imports System.Drawing
Imports System.Windows.Forms
Imports TRANSYT.DataFileNS

''' <summary>
''' Printing the time-distance diagram, the flow graph and the signals log, opened from the main window, through the program's
''' print path (behind the demo gate) to the CUPS printer PDF, which writes each job as a PDF into
''' the user's ~/PDF. The print dialogue is answered OK, a preview is closed once drawn.
''' </summary>
Public Class PrintTests

    Private Shared ReadOnly PdfFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")

    Private Shared Function OpenDiagram() As TRANSYT_GUI.Forms.TimeDistance.frmTimeDistance
        Dim file As DataFileTransyt = RunNetwork.Load()
        If App.Common.AppState.FileManager.CurrentFile IsNot file Then App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        ProgramServices.MainWindow().mnuTimeDistanceDiagram.PerformClick()
        file.SelectedItems.SetActiveDataNode(Nothing, file.TransytData.Network.ODMatrices.ODMatrixs.First().Paths.Paths.First())
        Application.DoEvents()
        Return App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows.OfType(Of TRANSYT_GUI.Forms.TimeDistance.frmTimeDistance)().Last()
    End Function

    ''' <summary>The PDFs that the jobs sent by print make, once the printer's queue is empty.</summary>
    Private Shared Function Printed(print As Action) As List(Of String)
        IO.Directory.CreateDirectory(PdfFolder)
        Dim before = IO.Directory.GetFiles(PdfFolder, "*.pdf")
        Dim closePreview As Printing.PrintEventHandler = Sub(s, e) Application.OpenForms.OfType(Of PrintPreviewDialog)().ToList().ForEach(Sub(f) f.BeginInvoke(New Action(AddressOf f.Close)))
        Dim answer As New Timer With {.Interval = 200}
        AddHandler answer.Tick, Sub(s, e)
                                    For Each dialog As Form In Application.OpenForms.OfType(Of Form)().Where(Function(f) f.Text = "Print" AndAlso f.AcceptButton IsNot Nothing).ToList()
                                        dialog.AcceptButton.PerformClick()
                                    Next
                                End Sub
        AddHandler App.Common.AppState.PrintDocument.EndPrint, closePreview
        answer.Start()
        Try
            print()
        Finally
            answer.Dispose()
            RemoveHandler App.Common.AppState.PrintDocument.EndPrint, closePreview
        End Try
        For wait As Integer = 1 To 120
            If Run("lpstat", "-o PDF") = "" Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Return IO.Directory.GetFiles(PdfFolder, "*.pdf").Except(before).ToList()
    End Function

    Friend Shared Function Run(program As String, arguments As String) As String
        Using process As Diagnostics.Process = Diagnostics.Process.Start(New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim output As String = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ''' <summary>The one page that print sends, read at 100 dots per inch.</summary>
    Private Shared Function PrintedPage(print As Action) As Bitmap
        Dim pdf As String = Printed(print).Single()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Run("pdftoppm", "-r 100 -png """ & pdf & """ " & IO.Path.Combine(folder, "page"))
        Using file As New Bitmap(IO.Directory.GetFiles(folder).Single())
            PrintedPage = New Bitmap(file)
        End Using
        IO.Directory.Delete(folder, True)
    End Function

    <Fact> Public Sub PrintedPageHoldsTheWholeCycleAndItsTimeLabelsWithinTheMargins()
        Dim window = OpenDiagram()

        ' The one page at 100 dots per inch: nothing is drawn in its one-inch margins.
        Using page As Bitmap = PrintedPage(AddressOf window.Print)
            Dim inked = Function(x As Integer, y As Integer) page.GetPixel(x, y).GetBrightness() < 0.97
            Dim dark = Function(x As Integer, y As Integer) page.GetPixel(x, y).GetBrightness() < 0.5
            Dim xs = Enumerable.Range(0, page.Width)
            Dim ys = Enumerable.Range(0, page.Height)
            Assert.False(xs.Any(Function(x) ys.Any(Function(y) (x < 95 OrElse y < 95 OrElse x >= page.Width - 95 OrElse y >= page.Height - 95) AndAlso inked(x, y))))
            ' The time axis is the lowest long dark line, across the middle; its labels stand below both its ends.
            Dim axis As Integer = ys.Last(Function(y) xs.Count(Function(x) dark(x, y)) > page.Width / 3)
            Dim axisLeft As Integer = page.Width \ 2 - xs.TakeWhile(Function(x) dark(page.Width \ 2 - x, axis)).Count() + 1
            Dim axisRight As Integer = page.Width \ 2 + xs.TakeWhile(Function(x) dark(page.Width \ 2 + x, axis)).Count() - 1
            For Each axisEnd As Integer In {axisLeft, axisRight}
                Assert.True(Enumerable.Range(axis + 7, 8).Any(Function(y) Enumerable.Range(axisEnd - 5, 11).Any(Function(x) dark(x, y))), "no label below " & axisEnd)
            Next
        End Using
    End Sub

    <Fact> Public Sub PrintedFlowGraphLiesWithinTheMargins()
        Dim file As DataFileTransyt = RunNetwork.Load()
        If App.Common.AppState.FileManager.CurrentFile IsNot file Then App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        ProgramServices.MainWindow().cmdFlowGraph.PerformClick()
        Application.DoEvents()
        Dim window = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows.OfType(Of TRANSYT_GUI.Forms.Graphs.frmGraphFlow)().Last()

        ' What is drawn reaches to within 40 dots of each side of the margin box (the heading above,
        ' the legend on the left, the file name and date on the right, the time axis label below)
        ' and no further.
        Using page As Bitmap = PrintedPage(AddressOf window.Print)
            Dim ink = Enumerable.Range(0, page.Width).SelectMany(Function(x) Enumerable.Range(0, page.Height).Where(Function(y) page.GetPixel(x, y).GetBrightness() < 0.97).Select(Function(y) New Point(x, y))).ToList()
            Assert.InRange(ink.Min(Function(p) p.X), 95, 135)
            Assert.InRange(ink.Min(Function(p) p.Y), 95, 135)
            Assert.InRange(ink.Max(Function(p) p.X), page.Width - 135, page.Width - 96)
            Assert.InRange(ink.Max(Function(p) p.Y), page.Height - 135, page.Height - 96)
        End Using
    End Sub

    <Fact> Public Sub PrintedSignalsLogHasItsHeadingOnThePageAndItsPhasesBesideTheirBars()
        RunNetwork.Load()
        ' The starter network run by the lane simulation, each entry holding 500 PCU (no demo flow locks it up).
        Dim file As New DataFileTransyt(True)
        DirectCast(file.AnalysisSetManager.CurrentDataSet, TRANSYTDataModel.TRANSYTData.AnalysisSet).UseEntryLaneSimulation.Value = True
        For Each entry In file.TransytData.Network.Arms.Arms.SelectMany(Function(a) a.TrafficStreams.TrafficStreams).Where(Function(s) s.IsSignalControlled.IsTrue)
            entry.Modelling.MaxQueueStorage.Value = New MeasureModel.Occupancy(500)
        Next
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Assert.True(file.Runner.ExecuteGuarded(False, Global.Animation.ModelRunner.RunMode.Background, False, New ProgressReporting.ProgressReporter(Nothing, 1), False))
        ' Opened as Simulation > Signals log opens it.
        Dim window = DirectCast(FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(file, GetType(TRANSYT_GUI.Forms.frmSignalsCheck), True, True, True), TRANSYT_GUI.Forms.frmSignalsCheck)

        Using page As Bitmap = PrintedPage(AddressOf window.Print)
            ' The heading's black text ends with the file name and date at the right margin.
            Dim black = Enumerable.Range(0, page.Width).Where(Function(x) Enumerable.Range(0, page.Height \ 4).Any(Function(y) page.GetPixel(x, y).GetBrightness() < 0.2))
            Assert.InRange(black.Max(), page.Width - 135, page.Width - 96)
            ' Each phase's white name, left of the bars, stands beside its row of bars (not on the grey page).
            Dim named = Enumerable.Range(30, 70).Where(Function(y) Enumerable.Range(0, 28).Any(Function(x) page.GetPixel(x, y).R > 235)).ToList()
            Assert.NotEmpty(named)
            Assert.All(named, Sub(y) Assert.True(Enumerable.Range(30, 30).Any(Function(x) page.GetPixel(x, y).ToArgb() <> Color.LightGray.ToArgb()), "no bar beside the name at " & y))
        End Using
    End Sub

    <Fact> Public Sub PreviewPrintsNothingAndPrintOneJobWhicheverComesFirst()
        Dim window = OpenDiagram()

        Dim pdfs = Printed(Sub()
                               window.PrintPreview()
                               window.Print()
                               window.PrintPreview()
                           End Sub)

        Assert.Single(pdfs)
    End Sub

End Class
