Imports TRANSYT.DataFileNS

''' <summary>
''' The file validation, as each refresh runs it, of an OD location's entries and exits on a
''' pedestrian crossing's side ends (what the diagram's Connect stores).
''' </summary>
Public Class OdCrossingEndValidationTests

    <Fact>
    Public Sub ACrossingsSideEndsAreNoWarningAndAnEndNamingNothingIs()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Dim crossing As String = CrossingSideTests.AddCrossing(file).UniqueID.Value
        Dim location = file.TransytData.Network.ODMatrices.ODMatrixs.Single().Locations.Locations.Last()
        Dim unknown = Function() file.Validator.Warnings.Where(Function(issue) issue.Problem.Contains("entry or exit")).Select(Function(issue) issue.Problem).ToList()

        location.Entries.ValueCsv = New List(Of String) From {crossing & ":2E"}
        location.Exits.ValueCsv = New List(Of String) From {crossing & ":2X"}
        file.RaiseRefresh(True, Nothing)
        Assert.Empty(unknown())

        ' An exit naming no crossing, found by the Errors and Warnings screen's Validate before a refresh drops it.
        location.Exits.ValueCsv = New List(Of String) From {crossing & ":2X", "Z:2X"}
        file.Validator.Revalidate(False, Nothing)
        Assert.Contains(unknown(), Function(problem) problem.Contains("Z:2X"))
        Assert.Single(unknown())
    End Sub

End Class
