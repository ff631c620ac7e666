Imports TRANSYT.DataFileNS
Imports RunMode = Animation.ModelRunner.RunMode

' The program's registries and caches are shared and single-threaded: the tests take turns.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class EvaluationTests

    Private Class Outcome
        Public PerformanceIndex As Double
        Public Delay As Double
        Public Queue As Double
    End Class

    Private Shared Function Evaluate(file As DataFileTransyt, flow As Double, saturationFlow As Double) As Outcome
        TwoJunctions.SetDemand(file, flow, saturationFlow)
        Assert.True(TwoJunctions.Run(file, RunMode.Background))
        Dim network = file.TransytData.Network.NetworkResultss(1)
        Dim streams = file.TransytData.Network.Arms.Arms.SelectMany(Function(a) a.TrafficStreams.TrafficStreams).Select(Function(s) s.Resultss(1))
        Return New Outcome With {
            .PerformanceIndex = network.PerformanceIndex.Value,
            .Delay = streams.Sum(Function(r) r.StopsAndDelays.MeanDelayPerPCU.Value.second),
            .Queue = streams.Sum(Function(r) r.QueuesAndBlocking.MeanMaxQueue.Value.value)}
    End Function

    <Fact>
    Public Sub MoreFlowGivesMoreDelayAndQueueAndMoreSaturationFlowLess()
        Dim file As DataFileTransyt = TwoJunctions.Load()

        Dim light As Outcome = Evaluate(file, 300, 1800)
        Dim heavy As Outcome = Evaluate(file, 600, 1800)
        Dim wider As Outcome = Evaluate(file, 600, 2400)

        Assert.True(light.PerformanceIndex > 0)
        Assert.True(heavy.Delay > light.Delay)
        Assert.True(heavy.Queue > light.Queue)
        Assert.True(heavy.PerformanceIndex > light.PerformanceIndex)
        Assert.True(wider.Delay < heavy.Delay)
        Assert.True(wider.Queue < heavy.Queue)
    End Sub

    <Fact>
    Public Sub EveryStreamPassesOnWhatEntersItWithinItsCapacity()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        TwoJunctions.SetDemand(file, 600, 1800)
        Assert.True(TwoJunctions.Run(file, RunMode.Background))

        For Each stream In file.TransytData.Network.Arms.Arms.SelectMany(Function(a) a.TrafficStreams.TrafficStreams)
            Dim flows = stream.Resultss(1).FlowsAndSignals
            Assert.Equal(600, flows.CalculatedFlowEnteringLTS.Value.hour, 0)
            Assert.Equal(flows.CalculatedFlowEnteringLTS.Value.hour, flows.CalculatedFlowOutOfLTS.Value.hour, 0)
            ' Up to half the cycle green (less the intergreen) at 1800 pcu/h.
            Assert.InRange(flows.CalculatedCapacity.Value.hour, 601.0, 900.0)
        Next
    End Sub

End Class

Public Class OptimisationTests

    <Fact>
    Public Sub OptimisationLowersThePerformanceIndexOfAPoorTiming()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Dim network = file.TransytData.Network
        ' Both entries carry the same flow, but the first junction gives one 80 s of the cycle.
        network.ControllerStreams.ControllerStreams.First().StageSequences.StageSequences.First().StageEnds.ValueCsv = New List(Of String) From {"0", "80"}
        file.RaiseRefresh(True, Nothing)
        network.NetworkOptions.OptimisationOptions.EnableOptimisation.Value = True

        TwoJunctions.SetDemand(file, 600, 1800)
        Assert.True(TwoJunctions.Run(file, RunMode.Background))
        Dim poor As Double = network.NetworkResultss(1).PerformanceIndex.Value
        TwoJunctions.SetDemand(file, 600, 1800)
        Assert.True(TwoJunctions.Run(file, RunMode.Interactive))
        Dim optimised As Double = network.NetworkResultss(1).PerformanceIndex.Value

        Assert.True(poor > 0)
        Assert.True(optimised < poor)
    End Sub

    <Fact>
    Public Sub AShiftedOffsetEvaluatedWithAnAccuracyReachesTheNextJunctionAsAFreshEvaluationDoes()
        ' As the hill climb evaluates a shift with an OUT profile accuracy: the second evaluation
        ' simulates the changed junction and what its changed out-flow reaches.
        Dim file As DataFileTransyt = TwoJunctions.Load()
        TwoJunctions.SetDemand(file, 600, 1800)
        TRANSYT.Model.TrafficStreams.ConvertTrafficStreamsToPathSegments.BuildPathSegments(file)
        Dim plan = Global.SignalControl.TransytModelBuilder.BuildNetwork(file.TransytData)
        Dim runs = PerformanceCalculation.OptimisationRunner.BuildModelRuns(file, plan, False)
        runs.ComputeTotalFlow(0.05, False)
        plan.ControllerStreams.Values.First().ShiftStages(20)

        Dim shifted As Double = runs.ComputeTotalFlow(0.05, False)

        Assert.Equal(PerformanceCalculation.OptimisationRunner.BuildModelRuns(file, plan, False).ComputeTotalFlow(0.05, False), shifted, 6)
    End Sub

End Class

Public Class RefusedRunTests

    <Fact>
    Public Sub ControllerWithOneStageIsRefusedWithTheValidatorsMessage()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Dim second = file.TransytData.Network.ControllerStreams.ControllerStreams.Last()
        Dim sequence = second.StageSequences.StageSequences.First()
        sequence.StageIDs.ValueCsv = New List(Of String) From {sequence.StageIDs.ValueCsv.First()}
        sequence.StageEnds.ValueCsv = New List(Of String) From {"0"}
        file.RaiseRefresh(True, Nothing)
        file.Validator.Revalidate(True, Nothing)

        Assert.False(TwoJunctions.Run(file, RunMode.Background))
        Assert.Contains(file.Validator.Errors, Function(issue) issue.Problem.Contains("less than 2 stages"))
    End Sub

    <Fact>
    Public Sub AFailedRunGivesItsErrorToTheProgramsErrorWindow()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Dim modify = Global.Utilities.DataModelUtilities.UtilDataModelModification
        Dim crossing = modify.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(file, file.TransytData.Network.PedestrianCrossings, True, True)
        crossing.Signals.Phase.Value = "A"
        file.RaiseRefresh(True, Nothing)
        ' After the refresh a side's link is held on a phase its controller lacks: the model cannot be built.
        crossing.Sides.First().EntryLink.Signals.Phase.Value = "Z"
        ' The program's error window, closed as it shows; its details.
        Dim details As New List(Of String)
        Using answer As New System.Windows.Forms.Timer() With {.Interval = 200}
            AddHandler answer.Tick, Sub()
                                        For Each window In System.Windows.Forms.Application.OpenForms.OfType(Of FrameworkGui.Forms.frmErrorLog)().ToList()
                                            details.Add(window.lblInfo2.Text)
                                            window.Close()
                                        Next
                                    End Sub
            answer.Start()
            ' The run command's run past the demo gate, in its progress window.
            Assert.False(file.Runner.ExecuteGuarded(False, RunMode.Interactive, True, Nothing, False))
        End Using

        Assert.Equal("Details: TRANSYT Analysis Error" & vbNewLine & "The given key 'Z' was not present in the dictionary.", details.Single())
    End Sub

End Class

Public Class RunAllSetsTests

    ''' <summary>
    ''' The two junctions added as the main window's current file, with a second demand set.
    ''' </summary>
    Private Shared Function OpenWithTwoDemandSets() As DataFileTransyt
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        ProgramServices.MainWindow()
        Global.App.Common.AppState.FileManager.SetCurrentFile(file, True, True)
        Global.Utilities.DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(file, file.Data.DemandSets, file.DemandSetManager.CurrentDataSet.Schema, False, True)
        Return file
    End Function

    ''' <summary>
    ''' The file written to a new temporary path as Save writes it once past the demo gate.
    ''' </summary>
    Friend Shared Function SaveAsSaveSaves(ByVal file As DataFileTransyt) As String
        Dim path As String = ProgramServices.TempFileName()
        file.PrepareSetsForSave()
        ' Save stamps the version with updates off, so the stamp marks no results changed.
        file.UpdatesEnabled = False
        file.Data.AttVersionLastSavedFrom.Value = Global.App.Common.AppHost.ElvitroApplication.Version.VersionText()
        file.UpdatesEnabled = True
        Framework.DataFileNS.DataFile.WriteFile(path, Global.Utilities.DataModelUtilities.UtilDataModelSerialisation.SerializeToStream(file.Data))
        Return path
    End Function

    ''' <summary>
    ''' Saves the file as Save writes it, closes it and reopens it as File > Open opens it, hands the
    ''' reopened file to check and closes it as File > Close does (the program holds at most 10 open files).
    ''' </summary>
    Friend Shared Sub SaveAndReopen(ByVal file As DataFileTransyt, ByVal check As Action(Of DataFileTransyt))
        Dim path As String = SaveAsSaveSaves(file)
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(file, True, True)
        Try
            Global.App.FileLoading.DataFileUtilities.UtilDataFile.OpenFileByName(path, True, True)
            Dim opened = DirectCast(Global.App.Common.AppState.FileManager.CurrentFile, DataFileTransyt)
            check(opened)
            Global.App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(opened, True, True)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub RunningAllSetsKeepsTheStreamNetworkAndCollectionResultsOfEachDemandSet()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Dim mainWindow = ProgramServices.MainWindow()
        Global.App.Common.AppState.FileManager.SetCurrentFile(file, True, True)
        ' A second demand set, as the demand set menu's Add makes it.
        Global.Utilities.DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(file, file.Data.DemandSets, file.DemandSetManager.CurrentDataSet.Schema, False, True)
        Dim stream = file.TransytData.Network.Arms.Arms.First().TrafficStreams.TrafficStreams.First()
        Dim collection = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.Collection)(file, file.TransytData.Network.Collections, True, True)
        collection.CollectionItems.ValueCsv = New List(Of String) From {stream.DisplayID.ToString()}
        ' The stream's mean delay, the network's performance index and the collection's total delay.
        Dim results = Function() New Double() {stream.Resultss(1).StopsAndDelays.MeanDelayPerPCU.Value.second, file.TransytData.Network.NetworkResultss(1).PerformanceIndex.Value, collection.Resultss(1).StopsAndDelays.TotalDelay.Value.hour.hour}
        Dim kept As New Dictionary(Of String, Double())

        ' Each pair of sets is run behind the demo gate (the demo refresh before each run gives each set its own random flows).
        TRANSYT.ModelRunning.RunAllSetsTransyt.RunSets(file, True, RunMode.Background, New TwoJunctions.Worker(),
            Function(working, mode, status)
                Dim ran As Boolean = working.Runner.ExecuteGuarded(True, mode, False, status, False)
                kept(working.DemandSetManager.CurrentDataSet.ID.Value) = results()
                Return ran
            End Function)

        Assert.Equal(2, kept.Count)
        ' Each set was run: its network performance index is set (a stream's random flow may be too small for delay).
        Assert.True(kept.Values.All(Function(values) values(1) > 0))
        ' Each set picked in the main window's demand set box.
        Assert.Equal(2, mainWindow.ctlDemandSets.Items.Count)
        For Each selected As Integer In {1, 0}
            mainWindow.ctlDemandSets.SelectedIndex = selected
            Assert.Same(mainWindow.ctlDemandSets.Items(selected).Tag, file.DemandSetManager.CurrentDataSet)
            Dim id As String = file.DemandSetManager.CurrentDataSet.ID.Value
            ' Its results up to date, as the status bar reads them (the later set's run left them so).
            Assert.True(file.ResultsUptoDate)
            Dim shown = results()
            For index As Integer = 0 To 2
                Assert.Equal(kept(id)(index), shown(index), 3)
            Next
        Next
    End Sub

    <Fact>
    Public Sub AFileSavedWithSeveralSetsReopensWithEachSetsOwnValuesAndResults()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Dim mainWindow = ProgramServices.MainWindow()
        Global.App.Common.AppState.FileManager.SetCurrentFile(file, True, True)
        ' Each set added is selected, which makes it current; the first is picked again in the main window's demand set box.
        For Each added As Integer In {2, 3}
            Global.Utilities.DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(file, file.Data.DemandSets, file.DemandSetManager.CurrentDataSet.Schema, False, True)
        Next
        mainWindow.ctlDemandSets.SelectedIndex = 0
        ' The stream's initial queue made independent in the first demand set.
        Dim queue = Function(data As DataFileTransyt) data.TransytData.Network.Arms.Arms.First().TrafficStreams.TrafficStreams.First().Modelling.Advanced.InitialQueue
        Dim globalQueue As Double = queue(file).Value.value
        file.DemandSetManager.ActivateIndependence(queue(file))
        queue(file).Value = New MeasureModel.Occupancy(globalQueue + 7)
        Dim kept As New Dictionary(Of String, Double)
        TRANSYT.ModelRunning.RunAllSetsTransyt.RunSets(file, True, RunMode.Background, New TwoJunctions.Worker(),
            Function(working, mode, status)
                Dim ran As Boolean = working.Runner.ExecuteGuarded(True, mode, False, status, False)
                kept(working.DemandSetManager.CurrentDataSet.ID.Value) = working.TransytData.Network.NetworkResultss(1).PerformanceIndex.Value
                Return ran
            End Function)
        Dim path As String = SaveAsSaveSaves(file)
        Try
            ' The file fixer run on opening finds nothing to change in it.
            Dim document As New Xml.XmlDocument()
            document.Load(Framework.DataFileNS.DataFile.OpenFileStream(path))
            Dim changes As New Global.App.Serialization.XmlDocumentNormalizer.ChangeLog()
            Global.App.Serialization.XmlHelpers.UtilXmlValidation.SyncNodeWithSchema(document, document.DocumentElement, Global.App.Common.AppHost.ElvitroApplication.Schema.Root, changes)
            Assert.Equal(0, changes.GetChangeCount())

            ' Reopened as File > Open opens it; each set picked in the main window's demand set box.
            Global.App.FileLoading.DataFileUtilities.UtilDataFile.OpenFileByName(path, True, True)
            Dim opened = DirectCast(Global.App.Common.AppState.FileManager.CurrentFile, DataFileTransyt)
            Assert.Equal(3, mainWindow.ctlDemandSets.Items.Count)
            For Each selected As Integer In {2, 0, 1}
                mainWindow.ctlDemandSets.SelectedIndex = selected
                Dim id As String = opened.DemandSetManager.CurrentDataSet.ID.Value
                Assert.Equal(kept(id), opened.TransytData.Network.NetworkResultss(1).PerformanceIndex.Value, 3)
                Assert.Equal(If(id = "1", globalQueue + 7, globalQueue), queue(opened).Value.value)
            Next
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub AFileSavedAfterRunningTwoTimeSegmentsReopensWithEachSetsSegmentAndSummaryResults()
        Dim file As DataFileTransyt = OpenWithTwoDemandSets()
        Dim mainWindow = ProgramServices.MainWindow()
        file.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = 2
        file.RaiseRefresh(True, Nothing)
        ' The network's performance index and the first stream's mean delay: summary, segment 1 and segment 2.
        Dim results = Function(data As DataFileTransyt) data.TransytData.Network.NetworkResultss.Select(Function(r) r.PerformanceIndex.Value).Concat(
            data.TransytData.Network.Arms.Arms.First().TrafficStreams.TrafficStreams.First().Resultss.Select(Function(r) r.StopsAndDelays.MeanDelayPerPCU.Value.second)).ToArray()
        Dim kept As New Dictionary(Of String, Double())
        TRANSYT.ModelRunning.RunAllSetsTransyt.RunSets(file, True, RunMode.Background, New TwoJunctions.Worker(),
            Function(working, mode, status)
                Dim ran As Boolean = working.Runner.ExecuteGuarded(True, mode, False, status, False)
                kept(working.DemandSetManager.CurrentDataSet.ID.Value) = results(working)
                Return ran
            End Function)
        Assert.True(kept.Values.All(Function(values) values.Length = 6 AndAlso values(1) > 0 AndAlso values(2) > 0))
        Assert.NotEqual(kept("1"), kept("2"))
        ' Reopened, each set picked in the main window's demand set box.
        SaveAndReopen(file,
            Sub(opened)
                Assert.NotSame(file, opened)
                For Each selected As Integer In {1, 0}
                    mainWindow.ctlDemandSets.SelectedIndex = selected
                    ' Up to date as saved, as the status bar reads them (set 1 was run before set 2).
                    Assert.True(opened.ResultsUptoDate)
                    Dim shown = results(opened)
                    For index As Integer = 0 To shown.Length - 1
                        Assert.Equal(kept(opened.DemandSetManager.CurrentDataSet.ID.Value)(index), shown(index), 3)
                    Next
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub AnODEntryFlowMadeIndependentInADemandSetIsRunAndReopenedWithItsOwnValue()
        Dim file As DataFileTransyt = OpenWithTwoDemandSets()
        Dim mainWindow = ProgramServices.MainWindow()
        ' The entry flow (of the first traffic type) from the first path's origin to its destination.
        Dim element = Function(data As DataFileTransyt) data.TransytData.Network.ODMatrices.ODMatrixs.First().FlowMatrix.Flowelements.First(Function(e) e.FromLocation.Value = data.TransytData.Network.ODMatrices.ODMatrixs.First().Paths.Paths.First().FromLocation.Value AndAlso e.ToLocation.Value = data.TransytData.Network.ODMatrices.ODMatrixs.First().Paths.Paths.First().ToLocation.Value)
        Dim entry = Function(data As DataFileTransyt) element(data).FlowsAndResultss(1).NormalFlowss.First().NormalFlow
        ' 300 typed in set 1; in set 2, made independent, 500.
        For Each selected As Integer In {0, 1}
            mainWindow.ctlDemandSets.SelectedIndex = selected
            If selected = 1 Then file.DemandSetManager.ActivateIndependence(entry(file))
            entry(file).Value = New Cpdm.Units.FlowValue(300 + 200 * selected, Cpdm.Units.Kind.Hours)
        Next
        ' Each set's run: the flow its allocation shares among the pair's paths.
        Dim allocated As New Dictionary(Of String, Double)
        TRANSYT.ModelRunning.RunAllSetsTransyt.RunSets(file, True, RunMode.Background, New TwoJunctions.Worker(),
            Function(working, mode, status)
                Dim ran As Boolean = working.Runner.ExecuteGuarded(True, mode, False, status, False)
                Dim demand = TransytFlowAllocation.AllocationNetwork.Factories.NetworkFactory.BuildAllocationWithSides(working.TransytData, 1).ODMatrices.First().FlowMatrix.Single(Function(od) od.Origin.Id = element(working).FromLocation.Value AndAlso od.Destination.Id = element(working).ToLocation.Value)
                allocated(working.DemandSetManager.CurrentDataSet.ID.Value) = DirectCast(demand, FlowAllocation.Paths.IFlowAllocation).Flow(TRANSYTDataModel.Utilities.VehicleType.Kind0).pcu.hour
                Return ran
            End Function)
        Assert.Equal({300.0, 500.0}, {allocated("1"), allocated("2")})
        SaveAndReopen(file,
            Sub(opened)
                For Each selected As Integer In {1, 0}
                    mainWindow.ctlDemandSets.SelectedIndex = selected
                    Assert.Equal(300 + 200 * selected, entry(opened).Value.hour)
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub ACrossingSidesResultsFollowTheDemandSetPicked()
        Dim file As DataFileTransyt = OpenWithTwoDemandSets()
        Dim mainWindow = ProgramServices.MainWindow()
        Dim crossing = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(file, file.TransytData.Network.PedestrianCrossings, True, True)
        Dim performance = Function() crossing.Sides.First().Resultss(1).PedestrianSummary.PerformanceIndex

        ' A value written under each set picked in the main window's demand set box.
        For Each selected As Integer In {0, 1}
            mainWindow.ctlDemandSets.SelectedIndex = selected
            performance().Value = 5 + selected
        Next
        mainWindow.ctlDemandSets.SelectedIndex = 0

        Assert.Equal(5.0, performance().Value)
    End Sub

    ''' <summary>
    ''' Each set's pedestrians, 200 an hour at each side of the crossing in set 1 and 600 in set 2, given either on the
    ''' sides' entry links after each set's refresh, or through the OD matrix as the program offers it: its two locations
    ''' on the crossing's two ends (OD Flows > Locations, as the diagram's Connect stores them) and the pedestrians between
    ''' them typed on OD Flows > Pedestrians in each set (made independent in set 2).
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ACrossingGivenItsPhaseRunsInEachDemandSetWithItsSidesPedestrianResults(throughTheOdMatrix As Boolean)
        Dim file As DataFileTransyt = OpenWithTwoDemandSets()
        Dim mainWindow = ProgramServices.MainWindow()
        ' A crossing as the diagram's Crossing mode adds it, on phase A of controller 1 (Crossings > Signals).
        Dim crossing = CrossingSideTests.AddCrossing(file)
        Dim pedestrians = Function(id As String) New FrameworkModelUnits.Flow.UnitFlowPCU(If(id = "1", 200, 600), Cpdm.Units.Kind.Hours)
        If throughTheOdMatrix Then
            Dim matrix = CrossingRunTests.PlaceLocationsOnTheCrossingsEnds(file)
            For Each selected As Integer In {0, 1}
                mainWindow.ctlDemandSets.SelectedIndex = selected
                For Each element In matrix.FlowMatrix.Flowelements.Where(Function(e) e.FromLocation.Value <> e.ToLocation.Value)
                    If selected = 1 Then file.DemandSetManager.ActivateIndependence(element.FlowsAndResultss(1).PedestrianFlow)
                    element.FlowsAndResultss(1).PedestrianFlow.Value = pedestrians(file.DemandSetManager.CurrentDataSet.ID.Value)
                Next
                file.RaiseRefresh(True, Nothing)
            Next
        End If
        ' Each side's degree of saturation and mean delay.
        Dim results = Function() crossing.Sides.SelectMany(Function(side) {side.Resultss(1).PedestrianSummary.DegreeOfSaturation.Value, side.Resultss(1).PedestrianSummary.MeanDelayPerPCU.Value.second}).ToArray()
        Dim kept As New Dictionary(Of String, Double())

        TRANSYT.ModelRunning.RunAllSetsTransyt.RunSets(file, True, RunMode.Background, New TwoJunctions.Worker(),
            Function(working, mode, status)
                Dim id As String = working.DemandSetManager.CurrentDataSet.ID.Value
                If Not throughTheOdMatrix Then
                    For Each side In crossing.Sides
                        side.EntryLink.GetFlow(1).TotalFlowPCU.Value = pedestrians(id)
                    Next
                End If
                Assert.True(working.Runner.ExecuteGuarded(True, mode, False, status, False))
                kept(id) = results()
                Return True
            End Function)

        Assert.Equal(2, kept.Count)
        Assert.True(kept.Values.All(Function(values) values.All(Function(value) value > 0)))
        Assert.True(kept("2")(0) > kept("1")(0))
        ' The set run last, still current, keeps its results up to date (as the status bar reads them) past the next refresh.
        file.RaiseRefresh(True, Nothing)
        Assert.True(file.ResultsUptoDate)
        ' Each set picked in the main window's demand set box shows its own results.
        For Each selected As Integer In {1, 0}
            mainWindow.ctlDemandSets.SelectedIndex = selected
            Dim shown = results()
            For index As Integer = 0 To shown.Length - 1
                Assert.Equal(kept(file.DemandSetManager.CurrentDataSet.ID.Value)(index), shown(index), 3)
            Next
        Next
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.CloseFile(file, True, True)
    End Sub

    ''' <summary>
    ''' Two crossings added as the diagram's Crossing mode adds them, on phase A, the first's side 2
    ''' joined to the second's side 1 as the diagram's connect mode joins them, 35 m long.
    ''' </summary>
    Friend Shared Function JoinTwoCrossings(ByVal file As DataFileTransyt) As TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector
        Dim modify = Global.Utilities.DataModelUtilities.UtilDataModelModification
        Dim crossings As New List(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)
        For Each added As Integer In {1, 2}
            crossings.Add(CrossingSideTests.AddCrossing(file))
        Next
        Dim connector = modify.CreateChildNode(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector)(file.TransytData.Network.PedestrianCrossingConnectors)
        connector.PedestrianCrossing1.Value = crossings(1).UniqueID.Value & ":1"
        connector.PedestrianCrossing2.Value = crossings(0).UniqueID.Value & ":2"
        modify.AttachNode(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector)(file, connector, False, True, False, True)
        connector.Length.Value = New FrameworkModelUnits.UnitDistance(35, Cpdm.Units.Phase.Metre)
        Return connector
    End Function

    <Fact>
    Public Sub TwoCrossingsJoinedByAConnectorRunAndTheConnectorKeepsItsLengthWhenReopened()
        Dim file As DataFileTransyt = OpenWithTwoDemandSets()
        Dim connector = JoinTwoCrossings(file)
        Dim crossings = file.TransytData.Network.PedestrianCrossings.PedestrianCrossings.ToList()

        Assert.True(TwoJunctions.Run(file, RunMode.Background))
        ' The run fed the second crossing's side 1 from the first's side 2 across the connector.
        Assert.Contains(crossings(1).Sides.First().EntryLink.Sources.Sources, Function(source) source.SourceLink.Value = crossings(0).Sides.Last().ExitLink.UniqueID.Value)
        Dim ends As String() = {connector.PedestrianCrossing1.Value, connector.PedestrianCrossing2.Value}
        SaveAndReopen(file,
            Sub(opened)
                Dim reopened = opened.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors.Single()
                Assert.Equal(ends, {reopened.PedestrianCrossing1.Value, reopened.PedestrianCrossing2.Value})
                Assert.Equal(35, reopened.Length.Value.metre, 6)
            End Sub)
    End Sub

End Class
