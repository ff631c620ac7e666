Imports TRANSYT.DataFileNS

Public Class SummaryTableTests

    ''' <summary>
    ''' The summary results window's table (its collation switches the file's sets, which refreshes
    ''' the window itself) holds the network's highest degree of saturation and its stream.
    ''' </summary>
    <Fact> Public Sub SummaryWindowShowsTheNetworksHighestDegreeOfSaturationAndItsStream()
        Dim file As DataFileTransyt = RunNetwork.Load()

        Using window As New ns28.frmSummaryResultsAPP(file)
            ' Read after the collation: switching sets loads the network's results anew, as a stream's.
            Dim results = file.TransytData.Network.NetworkResultss(1)
            Assert.Contains(String.Format("{0}% ", Math.Round(results.HighestDOS.Value, 0)), window.Html)
            Assert.Contains(results.LTSWithHighestDOS.Value, window.Html)
        End Using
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
