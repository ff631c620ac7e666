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

            ' The stream's degree of saturation picked in segment 1, then the Value comparison overlay
            ' chosen: its path is taken relative to the stream and its range from the streams' values.
            Dim picked = "Results[@TimeSegment='1']/VehicleSummary/DegreeOfSaturation"
            file.SelectedItems.SetActiveDataField(Me, CType(Global.Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(stream, picked), Core.IDataItem))
            diagram.cmdValueComparisonTool.PerformClick()
            Assert.Equal(picked, diagram.NetconDataTransyt.GraphicsOptionsTransyt.FlowVariable)
            Assert.True(diagram.NetconDataTransyt.GraphicsOptionsTransyt.MaxFlow >= diagram.NetconDataTransyt.GraphicsOptionsTransyt.MinFlow)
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
