Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Imports TRANSYT.DataFileNS

''' <summary>
''' Debugging > View XML writes the current file's XML to the temporary folder and hands that file
''' to the viewer through the file manager (the explorer.exe stand-in, which passes it to xdg-open).
''' </summary>
Public Class DebuggingMenuTests

    <Fact>
    Public Sub ViewXmlHandsTheViewerTheFileItWrote()
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Dim mainWindow = ProgramServices.MainWindow()
        App.Common.AppState.FileManager.SetCurrentFile(file, True, True)

        ' The program starts explorer.exe from its own folder (the main window makes it the current
        ' one); an xdg-open of the test's own, first on the path, notes the document it is given.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim opened As String = Path.Combine(folder, "opened.txt")
        System.IO.File.WriteAllText(Path.Combine(folder, "xdg-open"), "#!/bin/sh" & vbLf & "printf %s ""$1"" > """ & opened & """" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(folder, "xdg-open") & """").WaitForExit()
        Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
        Dim current As String = Environment.CurrentDirectory
        Environment.SetEnvironmentVariable("PATH", folder & ":" & searchPath)
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Try
            mainWindow.MainMenuStrip.Items.OfType(Of ToolStripMenuItem)().SelectMany(Function(menu) menu.DropDownItems.OfType(Of ToolStripItem)()).Single(Function(item) item.Name = "mnuViewXML").PerformClick()
            Dim waited As Stopwatch = Stopwatch.StartNew()
            While Not System.IO.File.Exists(opened) AndAlso waited.ElapsedMilliseconds < 30000
                Threading.Thread.Sleep(200)
            End While

            Dim viewed As String = System.IO.File.ReadAllText(opened)
            Assert.Equal(Path.Combine(Path.GetTempPath(), "temp.xml"), viewed)
            Assert.Contains("TRANSYTDATA", System.IO.File.ReadAllText(viewed))
        Finally
            Environment.SetEnvironmentVariable("PATH", searchPath)
            Environment.CurrentDirectory = current
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
