Imports System.Reflection
Imports System.Windows.Forms
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

''' <summary>
''' An OD location added to a file with two time segments as the diagram adds it: the main window's
''' Diagram button, then Add a new... OD > New Local Location and a click on the diagram.
''' </summary>
Public Class OdLocationSegmentsTests

    <Fact>
    Public Sub ALocationAddedInTheDiagramToATwoSegmentFileTakesFlowsInBothSegments()
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)
        file.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = 2
        file.RaiseRefresh(True, Nothing)
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Dim mainWindow = ProgramServices.MainWindow()
        Global.App.Common.AppState.FileManager.SetCurrentFile(file, True, True)
        mainWindow.cmdNetcon.PerformClick()
        Application.DoEvents()
        Dim diagram = Global.App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows.OfType(Of TRANSYTNetcon.Netcon.frmNetcon)().Single()
        Dim matrix As ODMatrix = file.TransytData.Network.ODMatrices.ODMatrixs.Single()
        Dim count As Integer = matrix.Locations.Locations.Count

        ' The menu item pressed, then a click at the diagram's middle and a right click to end the mode.
        diagram.OpenGlControl.Render()
        Dim args As New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)
        GetType(ToolStripItem).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(diagram.cmdAddODLocation, {args})
        GetType(ToolStripItem).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(diagram.cmdAddODLocation, {args})
        Dim surface As System.Windows.Forms.Control = diagram.OpenGlControl.Controls.OfType(Of Panel)().First()
        For Each button As MouseButtons In {MouseButtons.Left, MouseButtons.Right}
            GetType(System.Windows.Forms.Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(surface, {New MouseEventArgs(button, 1, surface.Width \ 2, surface.Height \ 2, 0)})
        Next
        Application.DoEvents()

        Assert.Equal(count + 1, matrix.Locations.Locations.Count)
        Dim added As String = matrix.Locations.Locations.Last().UniqueID.Value
        Dim elements = matrix.FlowMatrix.Flowelements.Where(Function(e) e.FromLocation.Value <> e.ToLocation.Value AndAlso (e.FromLocation.Value = added OrElse e.ToLocation.Value = added)).ToList()
        Assert.Equal(2 * count, elements.Count)
        ' Each segment's flow typed into the location's cells, kept through the refresh an edit starts.
        For Each segment As Integer In {1, 2}
            For Each element In elements
                element.FlowsAndResultss(segment).NormalFlowss.Single().NormalFlow.Value = New Cpdm.Units.FlowValue(100 * segment, Cpdm.Units.Kind.Hours)
            Next
        Next
        file.RaiseRefresh(True, Nothing)
        For Each element In elements
            Assert.Equal({100.0, 200.0}, {1, 2}.Select(Function(segment) element.FlowsAndResultss(segment).NormalFlowss.Single().NormalFlow.Value.hour))
        Next
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(file, True, True)
    End Sub

End Class
