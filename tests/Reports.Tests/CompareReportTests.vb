Imports TRANSYT.DataFileNS
Imports App.RunSets

Public Class CompareReportTests

    <Fact> Public Sub CompareReportOfTwoRunFilesHoldsBothFilesNumbers()
        ' Two files of their own (other tests edit the shared run file after its run).
        RunNetwork.Load()
        Dim basis As New DataFileTransyt(True)
        Dim other As New DataFileTransyt(True)
        other.TransytData.Network.ControllerStreams.ControllerStreams.First().CycleTime.Value = 60
        For Each file As DataFileTransyt In {basis, other}
            Assert.True(file.Runner.ExecuteGuarded(False, Global.Animation.ModelRunner.RunMode.Background, False))
        Next
        basis.TransytData.Options.Reporting.ReportSections.ReportOutput.NetworkResultSummary.Value = True

        ' Both entries as the compare dialog gives them by default: the entire file (all analysis and demand sets).
        Dim group As New ComparisonGroup(New ComparisonFile(basis, Drawing.Color.DarkBlue, Nothing, Nothing), New List(Of ComparisonFile) From {New ComparisonFile(other, Drawing.Color.Red, Nothing, Nothing)})
        ' The report window's steps (frmReportViewer.RunReport) for the group the compare dialog hands on.
        Dim report As FrameworkGui.Reports.Report = Global.App.Base.UtilityRegistry.UtilReport.CreateReport(basis)
        report.ProcessDataFile(basis)
        Assert.True(report.CreateReportFolder(basis))
        Using runSet As RunSetBuilder = RunSetBuilder.BuildRunSets(group, False, Global.App.Base.UtilityRegistry.UtilReport.GetScope() = Global.App.Base.ReportProviderBase.ReportScope.Unscoped)
            Assert.NotEmpty(runSet.RunSetItems)
            Dim outcome = report.RunWithProgress(runSet, False)
            Assert.True(outcome.Succeeded, If(outcome.Error Is Nothing, "", outcome.Error.ToString()))
        End Using
        Dim html As String = IO.File.ReadAllText(report.GetReportFullPath(report.GetImageFormat(basis)))
        ' Report sections chosen after the run leave the results up to date.
        Assert.DoesNotContain("Results are NOT up to date", html)
        Assert.NotEqual(basis.TransytData.Network.NetworkResultss(1).PerformanceIndex.Value, other.TransytData.Network.NetworkResultss(1).PerformanceIndex.Value)
        For Each file As DataFileTransyt In {basis, other}
            Assert.Contains(">" & Math.Round(file.TransytData.Network.NetworkResultss(1).PerformanceIndex.Value, 2).ToString("0.00") & "<", html)
        Next
    End Sub

    ''' <summary>
    ''' A compare report against two files, the first refused by validation (a stream naming a controller stream it
    ''' lacks) and the last fine, says the compare file could not be run and writes no results for the set.
    ''' </summary>
    <Fact> Public Sub CompareReportWithAnEarlierCompareFileRefusedSaysSo()
        RunNetwork.Load()
        Dim basis As New DataFileTransyt(True)
        Dim refused As New DataFileTransyt(True)
        refused.TransytData.Network.GetAllTrafficStreams().First().Signals.ControllerStream.Value = "9"
        basis.TransytData.Options.Reporting.ReportSections.ReportOutput.NetworkResultSummary.Value = True
        Dim group As New ComparisonGroup(New ComparisonFile(basis, Drawing.Color.DarkBlue, Nothing, Nothing), New List(Of ComparisonFile) From {New ComparisonFile(refused, Drawing.Color.Red, Nothing, Nothing), New ComparisonFile(New DataFileTransyt(True), Drawing.Color.Green, Nothing, Nothing)})
        Dim report As FrameworkGui.Reports.Report = Global.App.Base.UtilityRegistry.UtilReport.CreateReport(basis)
        report.ProcessDataFile(basis)
        Assert.True(report.CreateReportFolder(basis))
        Using runSet As RunSetBuilder = RunSetBuilder.BuildRunSets(group, False, Global.App.Base.UtilityRegistry.UtilReport.GetScope() = Global.App.Base.ReportProviderBase.ReportScope.Unscoped)
            Assert.True(report.RunWithProgress(runSet, False).Succeeded)
        End Using

        Assert.Contains("Unable to run analysis set for compare data file.", IO.File.ReadAllText(report.GetReportFullPath(report.GetImageFormat(basis))))
    End Sub

End Class
