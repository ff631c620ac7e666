Imports TRANSYT.DataFileNS

''' <summary>
''' The data buttons on the left of the main window open windows of the current file: they are
''' enabled only while a file is current.
''' </summary>
Public Class DataButtonsTests

    <Fact>
    Public Sub DataButtonsFollowTheCurrentFile()
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Dim mainWindow = ProgramServices.MainWindow()

        ' No file current, as when the last one has been closed.
        App.Common.AppState.FileManager.SetCurrentFile(Nothing, False, True)
        System.Windows.Forms.Application.DoEvents()
        Assert.False(mainWindow.ToolStrip1.Enabled)

        App.Common.AppState.FileManager.SetCurrentFile(file, False, True)
        System.Windows.Forms.Application.DoEvents()
        Assert.True(mainWindow.ToolStrip1.Enabled)
    End Sub

End Class
