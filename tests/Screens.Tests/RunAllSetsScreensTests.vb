Imports System.Windows.Forms
Imports TRANSYT.DataFileNS

' Run all Data Sets with the open screens on the items each demand set replaces (beside the other tests of the
' screens that follow the sets and the runs, which share the main window the program makes once).
Partial Public Class ResultsDataEditorTests

    ''' <summary>
    ''' A File > New file with a second demand set in which the entry flow of the first path's pair is its own (300
    ''' an hour in set 1, 500 in set 2), set 1 current, the first stream's screen on its Results tab and the OD screen
    ''' on the tab with the grid. Run all Data Sets as its toolbar item runs it once past the demo gate: each pair of
    ''' sets switched to and run behind the gate on the progress window's worker, then the file refreshed.
    ''' </summary>
    <Theory>
    <InlineData("tabPaths", "dgvPaths")>
    <InlineData("tabInput", "dmFlowEntry")>
    Public Sub RunAllSetsWithTheOdScreenOpenEndsAndItsScreensShowTheCurrentSet(ByVal tabName As String, ByVal gridName As String)
        Dim file As DataFileTransyt = NewCurrentFile()
        Dim mainWindow = ProgramServices.MainWindow()
        Utilities.DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(file, file.Data.DemandSets, file.DemandSetManager.CurrentDataSet.Schema, False, True)
        Dim matrix = Function() file.TransytData.Network.ODMatrices.ODMatrixs.First()
        Dim entry = Function() matrix().FlowMatrix.Flowelements.First(Function(e) e.FromLocation.Value = matrix().Paths.Paths.First().FromLocation.Value AndAlso e.ToLocation.Value = matrix().Paths.Paths.First().ToLocation.Value).FlowsAndResultss(1).NormalFlowss.First().NormalFlow
        For Each selected As Integer In {1, 0}
            mainWindow.ctlDemandSets.SelectedIndex = selected
            If selected = 1 Then file.DemandSetManager.ActivateIndependence(entry())
            entry().Value = New Cpdm.Units.FlowValue(300 + 200 * selected, Cpdm.Units.Kind.Hours)
        Next
        Dim windows = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows
        file.SelectedItems.SetActiveDataNode(Nothing, file.TransytData.Network.Arms.Arms.First().TrafficStreams.TrafficStreams.First())
        mainWindow.cmdTrafficstreamsData.PerformClick()
        Dim streamScreen = windows.OfType(Of TRANSYT_GUI.Forms.DataEntry.frmTrafficStreamData)().Last()
        streamScreen.tabControlMain.SelectedTab = streamScreen.tabResults
        mainWindow.cmdOdmatrixData.PerformClick()
        Dim odScreen = windows.OfType(Of TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData)().Last()
        odScreen.TabFlows.SelectedTab = odScreen.TabFlows.TabPages(tabName)
        Dim view As DataGridView = odScreen.Controls.Find(gridName, True).Single().Controls.OfType(Of DataGridView)().Single()
        Dim waited As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Do
            Application.DoEvents()
        Loop While view.Rows.Count = 0 AndAlso waited.ElapsedMilliseconds < 5000

        ' The threads the file's refreshes reach the open screens on.
        Dim threads As New HashSet(Of Threading.Thread)
        Dim onRefresh As Framework.DataFileNS.DataFile.RefreshFileDataHandler = Sub(hard, activatedBy) threads.Add(Threading.Thread.CurrentThread)
        AddHandler file.RefreshFileData, onRefresh
        Dim progressStayed As Boolean = False
        Dim details = ErrorsWhile(
            Sub()
                file.AutoRecalculate = False
                Using progress As New FrameworkGui.Forms.frmCalcProgress(Of Object, Object, Boolean)(Nothing) With {.StopEnabled = True}, stuck As New Timer() With {.Interval = 60000}
                    AddHandler progress.RunCalculate, Sub(worker, payload) TRANSYT.ModelRunning.RunAllSetsTransyt.RunSets(file, True, Animation.ModelRunner.RunMode.Interactive, worker,
                                                          Function(working, mode, status) working.Runner.ExecuteGuarded(True, mode, False, status, False))
                    ' A progress window still open a minute on (the end of its run lost under an error window) is closed, so that the test ends.
                    AddHandler stuck.Tick, Sub()
                                               progressStayed = True
                                               progress.Close()
                                           End Sub
                    stuck.Start()
                    progress.ShowDialog()
                End Using
                file.AutoRecalculate = True
                file.RaiseRefresh(True, Nothing)
                waited.Restart()
                Do
                    Application.DoEvents()
                Loop While waited.ElapsedMilliseconds < 500
            End Sub)
        RemoveHandler file.RefreshFileData, onRefresh

        Assert.Empty(details)
        Assert.False(progressStayed)
        Assert.Equal({Threading.Thread.CurrentThread}, threads)
        ' Set 1 again, its grid cells and the stream's result fields showing the items that hold its values.
        Assert.Equal(300, entry().Value.hour)
        Dim cells = view.Rows.Cast(Of DataGridViewRow)().SelectMany(Function(row) row.Cells.Cast(Of DataGridViewCell)()).Where(Function(cell) TypeOf cell.Tag Is CellFormatting.ValidatedCellFormatter).ToList()
        Dim shown = cells.Select(Function(cell) CType(cell.Tag, CellFormatting.ValidatedCellFormatter).validator.DataItem).ToList()
        Assert.Contains(If(tabName = "tabInput", entry(), CType(matrix().Paths.Paths.First().FlowsAndResultss(1).CalculatedTotalFlowPCU, Core.IDataItem)), shown)
        Assert.All(cells, Sub(cell) Assert.Equal(CType(cell.Tag, CellFormatting.ValidatedCellFormatter).validator.DisplayValue, CStr(cell.FormattedValue)))
        Dim fields = streamScreen.tblResults1.Controls.OfType(Of FrameworkGui.Controls.XmlFields.XMLTextbox)().Concat(streamScreen.tblResults2.Controls.OfType(Of FrameworkGui.Controls.XmlFields.XMLTextbox)()).ToList()
        Assert.NotEmpty(fields)
        Assert.DoesNotContain(fields, Function(field) field.Validator Is Nothing OrElse Utilities.DataModelUtilities.UtilDataModel.IsOutsideDataRoot(file, field.Validator.DataItem))
        App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(file, True, True)
    End Sub

End Class
