Imports System.Windows.Forms
Imports TRANSYT.DataFileNS

''' <summary>
''' Edit > Copy and Paste on the OD flows window (behind the demo gate, which refuses both): the
''' entry flows copied from the window paste back into it.
''' </summary>
Public Class OdCopyPasteTests

    <Fact>
    Public Sub CopiedEntryFlowsPasteBack()
        ProgramServices.Start()
        App.Startup.AppState.settings.ShowWelcomeScreen = False
        App.Startup.AppState.settings.UsageTrackingRunCount = -1
        Dim mainWindow As New TRANSYT_GUI.Forms.frmTRANSYT()
        Try
            Dim file As New DataFileTransyt(True)
            App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
            mainWindow.Show()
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
            ' The rows may come back in another order once the window refreshes.
            Assert.Equal(edited.Split({vbCrLf}, StringSplitOptions.None).OrderBy(Function(row) row), odWindow.CopyData().Split({vbCrLf}, StringSplitOptions.None).OrderBy(Function(row) row))
        Finally
            mainWindow.Close()
        End Try
    End Sub

End Class
