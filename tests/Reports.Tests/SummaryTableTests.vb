Imports TRANSYT.DataFileNS

Public Class SummaryTableTests

    ''' <summary>
    ''' The summary results window's table (its collation switches the file's sets, which refreshes
    ''' the window itself) holds the network's highest degree of saturation and its stream.
    ''' </summary>
    <Fact> Public Sub SummaryWindowShowsTheNetworksHighestDegreeOfSaturationAndItsStream()
        Dim file As DataFileTransyt = RunNetwork.Load()

        Using window As New TRANSYT_GUI.Forms.frmSummaryResultsAPP(file)
            ' Read after the collation: switching sets loads the network's results anew, as a stream's.
            Dim results = file.TransytData.Network.NetworkResultss(1)
            Assert.Contains(String.Format("{0}% ", Math.Round(results.HighestDOS.Value, 0)), window.Html)
            Assert.Contains(results.LTSWithHighestDOS.Value, window.Html)
        End Using
    End Sub

    ''' <summary>
    ''' The main window's Summary Results button opens the window on a new file that has not been run,
    ''' and after a run (behind the demo gate) its highest degree of saturation links its stream.
    ''' </summary>
    <Fact> Public Sub SummaryResultsButtonOpensOnAFileNotRunAndLinksTheHighestStreamAfterARun()
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Dim mainWindow = ProgramServices.MainWindow()
        App.Common.AppState.FileManager.SetCurrentFile(file, True, True)

        mainWindow.cmdSummaryResults.PerformClick()
        Dim window = DirectCast(FrameworkGui.Forms.frmTemplateMDIChild.FindOpenForm(file, GetType(TRANSYT_GUI.Forms.frmSummaryResultsAPP)), TRANSYT_GUI.Forms.frmSummaryResultsAPP)
        ' Its highest degree of saturation names no stream or link yet.
        Assert.Contains("Highest DOS", window.Html)
        Assert.DoesNotContain("(L )", window.Html)

        Assert.True(file.Runner.ExecuteGuarded(False, Global.Animation.ModelRunner.RunMode.Background, False))
        Dim highest As String = file.TransytData.Network.NetworkResultss(1).LTSWithHighestDOS.Value
        Dim link = Text.RegularExpressions.Regex.Match(window.Html, "CLICK_XPATH=""([^""]*)"">\(TS " & highest & "\)")
        Assert.True(link.Success, window.Html)
        Assert.Same(file.TransytData.Network.FindTrafficStream(highest), Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectNode(file.Data, link.Groups(1).Value))
        window.Close()
    End Sub

    ''' <summary>The report's (not interactive) summary table, with the run's warning line, is well-formed XML for the report's populating.</summary>
    <Fact> Public Sub ReportSummaryTableWithRunWarningsIsWellFormed()
        Dim file As DataFileTransyt = RunNetwork.Load()
        Dim settings As New SummaryTables.SummaryTableSettings(file, False, False, Drawing.Color.White)

        Dim html As String = New SummaryResultsTables.TransytSummaryResultsTable().RenderHtml(file, settings, False, New ProgressReporting.ProgressReporter(Nothing, 1, ""))

        Assert.Contains("There are warnings", html)
        Dim document As New Xml.XmlDocument()
        document.LoadXml(html.Replace("&nbsp;", "&#160;"))
    End Sub

End Class
