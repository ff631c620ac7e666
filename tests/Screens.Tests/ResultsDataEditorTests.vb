Imports System.Windows.Forms
Imports TRANSYT.DataFileNS

''' <summary>
''' An open data editor on the network results follows the demand set picked in the main window.
''' </summary>
Public Class ResultsDataEditorTests

    <Fact>
    Public Sub TheNetworkResultsEditorShowsThePickedSetsResults()
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Dim mainWindow = ProgramServices.MainWindow()
        App.Common.AppState.FileManager.SetCurrentFile(file, True, True)
        ' A second demand set, as the demand set menu's Add makes it.
        Utilities.DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(file, file.Data.DemandSets, file.DemandSetManager.CurrentDataSet.Schema, False, True)
        Dim kept As New Dictionary(Of String, Double)
        ' Each pair of sets run behind the demo gate (the demo refresh gives each set its own random flows).
        TRANSYT.ModelRunning.RunAllSetsTransyt.RunSets(file, True, Animation2.ModelRunner.RunMode.Background, New ProgressReporting.ProgressReporter(Nothing, 1, ""),
            Function(working, mode, status)
                Dim ran As Boolean = working.Runner.ExecuteGuarded(True, mode, False, status, False)
                kept(working.DemandSetManager.CurrentDataSet.ID.Value) = working.TransytData.Network.NetworkResultss(1).PerformanceIndex.Value
                Return ran
            End Function)
        mainWindow.ctlDemandSets.SelectedIndex = 0
        ' Opened as a double click in the data outline opens it.
        App.Base.UtilityRegistry.UtilFormDisplayer.OpenItem(file, App.Common.AppHost2.SettingsFramework.DefaultEditor, file.TransytData.Network.NetworkResultss(1), Nothing)
        Application.DoEvents()
        Dim editor = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows.OfType(Of ns35.frmDataEditor)().Last()

        mainWindow.ctlDemandSets.SelectedIndex = 1
        Application.DoEvents()

        ' Every field keeps its label (a field on a replaced node shows "<<No Validator>>") and shows the picked set's value.
        Dim fields = editor.pnlFields.Controls.OfType(Of ns135.XMLTextbox)().ToList()
        Assert.DoesNotContain(fields, Function(shown) shown.Validator Is Nothing)
        Dim field = fields.Single(Function(shown) shown.Name = "PerformanceIndex")
        Assert.Same(file.TransytData.Network.NetworkResultss(1).PerformanceIndex, field.Validator.DataItem)
        Assert.Equal(kept(file.DemandSetManager.CurrentDataSet.ID.Value), CDbl(field.InputBox.Text), 0.006)
    End Sub

End Class
