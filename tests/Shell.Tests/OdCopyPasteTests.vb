Imports System.Windows.Forms
Imports TRANSYT.DataFileNS

''' <summary>
''' Edit > Copy and Paste on the OD flows window (behind the demo gate, which refuses both): the
''' entry flows and the locations copied from the window paste back into it.
''' </summary>
Public Class OdCopyPasteTests

    <Fact>
    Public Sub CopiedEntryFlowsPasteBack()
        ProgramServices.Start()
        ' The run's one main window (closing a window of its own disposed what the other tests' one
        ' uses), there before the file is added, as File > New adds it.
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(New DataFileTransyt(True), True)
        Dim mainWindow = ProgramServices.MainWindow()
        Dim file As New DataFileTransyt(True)
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Application.DoEvents()
        mainWindow.cmdOdmatrixData.PerformClick()
        Application.DoEvents()
        Dim odWindow = App.Managers.AppManagers.WindowManagerManager.GetWindowManager(file).windows.OfType(Of TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData)().Single()
        odWindow.TabFlows.SelectedTab = odWindow.tabInput
        Application.DoEvents()

        Dim copied As String = odWindow.CopyData()
        Dim firstFlow As String = copied.Split({vbCrLf}, StringSplitOptions.None)(1).Split(vbTab(0))(1)
        Dim edited As String = copied.Replace(vbCrLf & "1" & vbTab & firstFlow & vbTab, vbCrLf & "1" & vbTab & "7.50" & vbTab)
        Assert.NotEqual(copied, edited)

        Clipboard.SetText(edited)
        odWindow.PasteData()
        Application.DoEvents()
        ' The rows may come back in another order once the window refreshes; the totals follow the pasted flows.
        Assert.Equal(Flows(edited), Flows(odWindow.CopyData()))

        ' The Locations tab's copy has no "From \ To" row; it pastes back as one block.
        odWindow.TabFlows.SelectedTab = odWindow.tabLocations
        Application.DoEvents()
        Dim locations As String = odWindow.CopyData().Replace(vbCrLf & "1" & vbTab & vbTab, vbCrLf & "1" & vbTab & "North" & vbTab)
        Assert.Contains("North", locations)
        Clipboard.SetText(locations)
        odWindow.PasteData()
        Application.DoEvents()
        Assert.Equal(locations, odWindow.CopyData())
    End Sub

    ''' <summary>The copied rows of flows, in order, without the Total row and column.</summary>
    Private Shared Function Flows(copied As String) As IEnumerable(Of String)
        Return copied.Split({vbCrLf}, StringSplitOptions.None).Where(Function(row) Not row.StartsWith("Total")).Select(Function(row) row.Substring(0, row.LastIndexOf(vbTab(0)))).OrderBy(Function(row) row)
    End Function

End Class
