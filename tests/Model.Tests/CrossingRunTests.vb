Imports TRANSYT.DataFileNS
Imports RunMode = Animation.ModelRunner.RunMode

''' <summary>
''' A file with a crossing, run as the main window's Run button runs it, with what the main window
''' does after a run.
''' </summary>
Public Class CrossingRunTests

    ''' <summary>
    ''' The OD matrix's two locations placed on the crossing's two ends (OD Flows > Locations: entries and
    ''' exits "1:1E"/"1:1X", "1:2E"/"1:2X", as the diagram's Connect stores them), then the refresh that
    ''' gives them their paths; the matrix.
    ''' </summary>
    Friend Shared Function PlaceLocationsOnTheCrossingsEnds(ByVal file As DataFileTransyt) As TRANSYTDataModel.TRANSYTData.ODMatrix
        Dim matrix = file.TransytData.Network.ODMatrices.ODMatrixs.Single()
        For Each location In matrix.Locations.Locations
            location.Entries.ValueCsv = New List(Of String) From {"1:" & location.UniqueID.Value & "E"}
            location.Exits.ValueCsv = New List(Of String) From {"1:" & location.UniqueID.Value & "X"}
        Next
        file.RaiseRefresh(True, Nothing)
        Return matrix
    End Function

    <Fact>
    Public Sub AFileWithACrossingIsUpToDateAfterTheRunButtonsRunAndItsSummaryResults()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        ProgramServices.MainWindow()
        Global.App.Common.AppState.FileManager.SetCurrentFile(file, True, True)
        CrossingSideTests.AddCrossing(file)
        ' Its pedestrians given through the OD matrix, 200 an hour between its locations on the crossing's ends.
        Dim matrix = PlaceLocationsOnTheCrossingsEnds(file)
        For Each element In matrix.FlowMatrix.Flowelements.Where(Function(e) e.FromLocation.Value <> e.ToLocation.Value)
            element.FlowsAndResultss(1).PedestrianFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(200, Cpdm.Units.Kind.Hours)
        Next

        ' The Run button's run once past the demo gate, then the Summary Results window it opens after a run.
        Assert.True(file.Runner.ExecuteGuarded(False, RunMode.Interactive, True))
        Dim summary = FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(file, GetType(TRANSYT_GUI.Forms.frmSummaryResultsAPP), False, True, True)

        ' Up to date, as the status bar and the Report button read it.
        Assert.True(file.ResultsUptoDate)
        summary.Close()
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(file, True, True)
    End Sub

End Class
