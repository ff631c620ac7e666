Imports TRANSYT.DataFileNS

''' <summary>
''' Save As Library File stores a picture of the network in the file description; the template
''' screen shows it for each library file. The save is refused in demo mode, so the file is written
''' by the code the save runs once past the demo check.
''' </summary>
Public Class LibraryFileTests

    <Fact> Public Sub LibraryFilesTemplateImageIsShownOnTheTemplateScreen()
        ProgramServices.Start()
        Dim file = DirectCast(Global.App.FileLoading.DataFileUtilities.UtilDataFile.LoadFile(FileImportTests.TestFilePath("t12-two-links.dat"), True), DataFileTransyt)

        ' File > Save As Library File in the main window (a user who has run the program before):
        ' the picture is made, and the save that follows is refused in demo mode.
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Dim mainWindow = ProgramServices.MainWindow()
        System.Windows.Forms.Application.DoEvents()
        FileImportTests.WithoutDialogues(Function()
                                             mainWindow.mnuSaveTemplate.PerformClick()
                                             Return True
                                         End Function)
        ' The diagram on a 700 x 600 canvas.
        Dim image As Drawing.Bitmap = Global.App.FileLoading.FileIo.LoadBitmap(file.Data.FileDescription.TemplateImage.Value)
        Assert.Equal(New Drawing.Size(700, 600), image.Size)

        Dim settings = Global.App.Common.AppHost.SettingsFramework
        Dim libraryFolder As String = settings.LibraryFileFolderPath
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "LibraryFiles" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Try
            file.Data.AttVersionLastSavedFrom.Value = Global.App.Common.AppHost.ElvitroApplication.Version.VersionText()
            Framework.DataFileNS.DataFile.WriteFile(IO.Path.Combine(folder, "Two links.t16"), Global.Utilities.DataModelUtilities.UtilDataModelSerialisation.SerializeToStream(file.Data))
            settings.LibraryFileFolderPath = folder

            Using templateScreen As New FrameworkGui.Forms.frmFileTemplate()
                templateScreen.Show()
                Dim shown As Drawing.Bitmap = DirectCast(templateScreen.PictureBox1.Image, Drawing.Bitmap)
                Dim centre As Drawing.Color = shown.GetPixel(shown.Width \ 2, shown.Height \ 2)
                ' A file without a picture would show an empty (transparent) one.
                Assert.Equal(255, CInt(centre.A))
                Assert.Equal("Two links", templateScreen.listLibraryfiles.SelectedItem.ToString())

                ' The filter box finds a file by the bracketed part of its name.
                IO.File.Copy(IO.Path.Combine(folder, "Two links.t16"), IO.Path.Combine(folder, "Two links [AM].t16"))
                templateScreen.txtFilter.Text = "[am"
                Assert.Equal({"Two links [AM]"}, templateScreen.listLibraryfiles.Items.Cast(Of Object)().Select(Function(item) item.ToString()))
            End Using
        Finally
            settings.LibraryFileFolderPath = libraryFolder
            IO.Directory.Delete(folder, True)
        End Try

        ' The picture holds the network's links, drawn on white.
        Dim drawn As Integer = 0
        For x As Integer = 0 To image.Width - 1 Step 4
            For y As Integer = 0 To image.Height - 1 Step 4
                If image.GetPixel(x, y).ToArgb() <> Drawing.Color.White.ToArgb() Then drawn += 1
            Next
        Next
        Assert.True(drawn > 0)
    End Sub

End Class
