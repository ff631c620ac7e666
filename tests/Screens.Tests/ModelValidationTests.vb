Imports TRANSYT.DataFileNS

''' <summary>
''' Model validation reports a value outside the range its schema allows.
''' </summary>
Public Class ModelValidationTests

    <Fact>
    Public Sub AValueOutOfRangeIsReported()
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)
        Dim validator As New ValidationRunner.DataFileValidationRunner()
        Assert.DoesNotContain(validator.Validate(file, False, Nothing), Function(issue) issue.Problem.Contains("outside its range"))

        ' The modelled time period may be at most a day.
        file.TransytData.Network.NetworkOptions.NetworkTimings.ModelledTimePeriod.Value = 2000

        Dim issues = validator.Validate(file, False, Nothing)
        Assert.Contains(issues, Function(issue) issue.Problem.Contains("outside its range") AndAlso issue.Problem.Contains("2000"))
    End Sub

End Class
