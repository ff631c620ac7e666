Imports TRANSYT.DataFileNS

Public Class SummaryTableTests

    <Fact> Public Sub SummaryTableShowsTheNetworksHighestDegreeOfSaturationAndItsStream()
        Dim file As DataFileTransyt = RunNetwork.Load()
        file.TransytData.Options.SummaryResults.SummaryResultsShowHighestDOS.Value = True
        Dim results = file.TransytData.Network.NetworkResultss(1)

        Dim settings As New SummaryTables.SummaryTableSettings(file, False, False, Drawing.Color.White)
        Dim html As String = New SummaryResultsTables.TransytSummaryResultsTable().RenderHtml(file, settings, False, New ProgressReporting.ProgressReporter(Nothing, 1))

        Assert.Contains(String.Format("{0}% ", Math.Round(results.HighestDOS.Value, 0)), html)
        Assert.Contains(results.LTSWithHighestDOS.Value, html)
    End Sub

End Class
