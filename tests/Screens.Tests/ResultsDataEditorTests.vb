Imports System.Windows.Forms
Imports TRANSYT.DataFileNS

''' <summary>
''' Open screens on results follow the demand set picked in the main window and the runs.
''' </summary>
Partial Public Class ResultsDataEditorTests

    ''' <summary>A File > New file, opened in the main window as its current file.</summary>
    Friend Shared Function NewCurrentFile() As DataFileTransyt
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        ProgramServices.MainWindow()
        App.Common.AppState.FileManager.SetCurrentFile(file, True, True)
        Return file
    End Function

    ''' <summary>The details of each program error window that shows while job runs, each closed as it shows.</summary>
    Private Shared Function ErrorsWhile(ByVal job As Action) As List(Of String)
        Dim details As New List(Of String)
        Using answer As New Timer() With {.Interval = 200}
            AddHandler answer.Tick, Sub()
                                        For Each window In Application.OpenForms.OfType(Of FrameworkGui.Forms.frmErrorLog)().ToList()
                                            details.Add(window.lblInfo2.Text)
                                            window.Close()
                                        Next
                                    End Sub
            answer.Start()
            job()
        End Using
        Return details
    End Function

    <Fact>
    Public Sub TheNetworkResultsEditorShowsThePickedSetsResults()
        Dim file As DataFileTransyt = NewCurrentFile()
        Dim mainWindow = ProgramServices.MainWindow()
        ' A second demand set, as the demand set menu's Add makes it.
        Utilities.DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(file, file.Data.DemandSets, file.DemandSetManager.CurrentDataSet.Schema, False, True)
        Dim kept As New Dictionary(Of String, Double)
        ' Each pair of sets run behind the demo gate (the demo refresh gives each set its own random flows).
        TRANSYT.ModelRunning.RunAllSetsTransyt.RunSets(file, True, Animation.ModelRunner.RunMode.Background, New ProgressReporting.ProgressReporter(Nothing, 1, ""),
            Function(working, mode, status)
                Dim ran As Boolean = working.Runner.ExecuteGuarded(True, mode, False, status, False)
                kept(working.DemandSetManager.CurrentDataSet.ID.Value) = working.TransytData.Network.NetworkResultss(1).PerformanceIndex.Value
                Return ran
            End Function)
        mainWindow.ctlDemandSets.SelectedIndex = 0
        ' Opened as a double click in the data outline opens it.
        App.Base.UtilityRegistry.UtilFormDisplayer.OpenItem(file, App.Common.AppHost.SettingsFramework.DefaultEditor, file.TransytData.Network.NetworkResultss(1), Nothing)
        Application.DoEvents()
        Dim editor = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows.OfType(Of FrameworkGui.Forms.frmDataEditor)().Last()

        mainWindow.ctlDemandSets.SelectedIndex = 1
        Application.DoEvents()

        ' Every field keeps its label (a field on a replaced node shows "<<No Validator>>") and shows the picked set's value.
        Dim fields = editor.pnlFields.Controls.OfType(Of FrameworkGui.Controls.XmlFields.XMLTextbox)().ToList()
        Assert.DoesNotContain(fields, Function(shown) shown.Validator Is Nothing)
        Dim field = fields.Single(Function(shown) shown.Name = "PerformanceIndex")
        Assert.Same(file.TransytData.Network.NetworkResultss(1).PerformanceIndex, field.Validator.DataItem)
        Assert.Equal(kept(file.DemandSetManager.CurrentDataSet.ID.Value), CDbl(field.InputBox.Text), 0.006)
    End Sub

    <Fact>
    Public Sub ARunShowsItsResultsOnTheOpenOdPathsAndStreamResultsTabs()
        Dim file As DataFileTransyt = NewCurrentFile()
        Dim mainWindow = ProgramServices.MainWindow()
        Dim windows = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows
        ' The first stream's screen on its Results tab, and the OD screen on its Paths tab.
        Dim stream = file.TransytData.Network.Arms.Arms.First().TrafficStreams.TrafficStreams.First()
        file.SelectedItems.SetActiveDataNode(Nothing, stream)
        mainWindow.cmdTrafficstreamsData.PerformClick()
        Dim streamScreen = windows.OfType(Of TRANSYT_GUI.Forms.DataEntry.frmTrafficStreamData)().Last()
        streamScreen.tabControlMain.SelectedTab = streamScreen.tabResults
        mainWindow.cmdOdmatrixData.PerformClick()
        Dim odScreen = windows.OfType(Of TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData)().Last()
        odScreen.TabFlows.SelectedTab = odScreen.tabPaths
        Dim view As DataGridView = odScreen.dgvPaths.Controls.OfType(Of DataGridView)().Single()
        Dim waited As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Do
            Application.DoEvents()
        Loop While view.Rows.Count = 0 AndAlso waited.ElapsedMilliseconds < 5000
        ' Run as the main window's Run runs once past the demo gate, in its progress window.
        Dim details = ErrorsWhile(Sub()
                                      Assert.True(file.Runner.ExecuteGuarded(False, Animation.ModelRunner.RunMode.Interactive, True))
                                      Application.DoEvents()
                                  End Sub)

        Assert.Empty(details)
        ' The paths' cells and the stream's result fields show the items that hold the run's results.
        Dim paths = file.TransytData.Network.ODMatrices.ODMatrixs.First().Paths.Paths.ToList()
        Dim shown = view.Rows.Cast(Of DataGridViewRow)().SelectMany(Function(row) row.Cells.Cast(Of DataGridViewCell)()).Select(Function(cell) TryCast(cell.Tag, CellFormatting.ValidatedCellFormatter)).Where(Function(cell) cell IsNot Nothing).Select(Function(cell) cell.validator.DataItem).ToList()
        For Each path In paths
            Assert.Contains(path.FlowsAndResultss(1).CalculatedTotalFlowPCU, shown)
            Assert.Contains(path.FlowsAndResultss(1).AvgJourneyTime, shown)
        Next
        Dim fields = streamScreen.tblResults1.Controls.OfType(Of FrameworkGui.Controls.XmlFields.XMLTextbox)().Concat(streamScreen.tblResults2.Controls.OfType(Of FrameworkGui.Controls.XmlFields.XMLTextbox)()).ToList()
        Assert.NotEmpty(fields)
        Assert.DoesNotContain(fields, Function(field) field.Validator Is Nothing OrElse field.Validator.DataItem.Parent Is Nothing)
        App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(file, True, True)
    End Sub

    <Fact>
    Public Sub TrafficStreamResultsWithAnArmWithoutStreamsSelectedShowNothing()
        Dim file As DataFileTransyt = NewCurrentFile()
        Dim windows = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows
        Dim arm = Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.Arm)(file, file.TransytData.Network.Arms, True)
        Utilities.DataModelUtilities.UtilDataModelModification.RemoveNode(file, arm.TrafficStreams.TrafficStreams.Single(), True)
        file.SelectedItems.SetActiveDataNode(Nothing, arm)
        Dim editors As Integer = windows.OfType(Of FrameworkGui.Forms.frmDataEditor)().Count()

        ProgramServices.MainWindow().cmdResultsTrafficStream.PerformClick()
        Application.DoEvents()

        Assert.Equal(editors, windows.OfType(Of FrameworkGui.Forms.frmDataEditor)().Count())
        App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(file, True, True)
    End Sub

End Class
