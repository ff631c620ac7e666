Imports System.Windows.Forms
Imports TRANSYT.DataFileNS

''' <summary>
''' The diagram of a file just run, opened from the main window.
''' </summary>
Partial Public Class DiagramWindowTests

    <Fact>
    Public Sub OpeningTheDiagramOfARunFileLeavesItsResultsUpToDate()
        Dim file As New DataFileTransyt(True)
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Try
            ' The Run button's run, called behind the demo gate.
            Assert.True(file.Runner.ExecuteGuarded(False, Global.Animation.ModelRunner.RunMode.Background, False))

            _window.MainWindow.cmdNetcon.PerformClick()
            Application.DoEvents()

            ' The window stores its camera as the "Zoom Out" view, a view of the diagram: the results
            ' stay up to date, as the status bar and the Report button read them.
            Assert.Single(App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows.OfType(Of TRANSYTNetcon.Netcon.frmNetcon)())
            Assert.True(file.ResultsUptoDate)
            ' A change to the network still leaves them out of date.
            file.TransytData.Network.ControllerStreams.ControllerStreams.First().CycleTime.Value = 60
            Assert.False(file.ResultsUptoDate)
        Finally
            Global.App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(file, True, True)
            Global.App.Common.AppState.FileManager.SetCurrentFile(_window.File, True, True)
        End Try
    End Sub

    <Fact>
    Public Sub ValueComparisonOverlayColoursAStreamByItsResultInTheTimeSegmentShown()
        Dim file As New DataFileTransyt(True)
        file.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = 2
        file.RaiseRefresh(True, Nothing)
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Try
            Assert.True(file.Runner.ExecuteGuarded(False, Global.Animation.ModelRunner.RunMode.Background, False))
            _window.MainWindow.cmdNetcon.PerformClick()
            Application.DoEvents()
            Dim diagram = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows.OfType(Of TRANSYTNetcon.Netcon.frmNetcon)().Single()
            Dim stream = file.TransytData.Network.Arms.Arms.First().TrafficStreams.TrafficStreams.First()

            ' The Value comparison overlay on the streams' degree of saturation, its path relative to
            ' the stream as picked in segment 1, then segment 2 shown.
            diagram.NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = TransytResults.OverlayBoxOption.OverlayBoxType.ValueComparison
            diagram.NetconDataTransyt.GraphicsOptionsTransyt.FlowVariable = "Results[@TimeSegment='1']/VehicleSummary/DegreeOfSaturation"
            file.TimeSegmentManager.SetCurrentTimeSegment(2)

            Dim colour = TRANSYTNetcon.Netcon.ViewDataNS.CellOverlayRenderer.GetOverlayColour(diagram.NetconDataTransyt, stream)
            Dim root = diagram.NetconDataTransyt.GraphicsOptionsFileTransyt.OverlayBoxRootColour.Value
            Assert.NotNull(colour)
            Assert.Equal({root.RedGdi, root.GreenGdi, root.BlueGdi}, {colour.RedGdi, colour.GreenGdi, colour.BlueGdi})
        Finally
            Global.App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(file, True, True)
            Global.App.Common.AppState.FileManager.SetCurrentFile(_window.File, True, True)
        End Try
    End Sub

End Class
