Imports System.Windows.Forms
Imports TRANSYT.DataFileNS
Imports RunMode = Animation.ModelRunner.RunMode

Public Class CycleTimeOptimisationTests

    <Fact>
    Public Sub TheSweepRunsEachCycleTimeAndCountsOnlyOversaturatedStreams()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        file.TransytData.Network.NetworkOptions.OptimisationOptions.EnableOptimisation.Value = True
        Dim oversaturated As New Dictionary(Of Integer, Double)
        ' The sweep's runs behind the demo gate.
        Dim runs = TRANSYT_GUI.Forms.Graphs.frmCYOP.SweepCycleTimes(file, 40, 120, 40, oversaturated,
            Function(working) working.Runner.ExecuteGuarded(True, RunMode.Interactive, False, New TwoJunctions.Worker(), True))

        Assert.Equal({40, 80, 120}, runs.runs.Select(Function(run) run.cycletime).OrderBy(Function(cycle) cycle))
        Assert.All(runs.runs, Sub(run) Assert.True(run.pi > 0))
        ' The streams behind the first signals get no more than it lets through, so not every stream counts as oversaturated.
        Assert.All(oversaturated.Values, Sub(percentage) Assert.True(percentage < 100))
    End Sub

End Class

Public Class RouteTests

    <Fact>
    Public Sub StoringANewCollectionStoresTheSelectedStream()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Dim stream = file.TransytData.Network.Arms.Arms.First().TrafficStreams.TrafficStreams.First()
        file.SelectedItems.SetActiveDataNode(Nothing, stream)
        ' Answers the program's prompt for the new ID with "C9" and closes its message.
        Dim answerer As New Timer With {.Interval = 200}
        AddHandler answerer.Tick, Sub()
                                      For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                          Dim box = dialog.Controls.OfType(Of TextBox)().FirstOrDefault()
                                          If box IsNot Nothing AndAlso dialog.AcceptButton IsNot Nothing Then
                                              box.Text = "C9"
                                              dialog.AcceptButton.PerformClick()
                                          Else
                                              dialog.Close()
                                          End If
                                      Next
                                  End Sub
        answerer.Start()
        Try
            Global.App.RouteCreation.RouteCreator.AddCollection(file)
        Finally
            answerer.Dispose()
        End Try

        Dim stored = file.TransytData.Network.Collections.Collections.Single(Function(c) c.UniqueID.Value = "C9")
        Assert.Equal({stream.DisplayID.ToString()}, stored.CollectionItems.ValueCsv)
        ' The file runs with its collection behind the demo gate, which totals the stream's delay.
        TwoJunctions.SetDemand(file, 300, 1800)
        Assert.True(TwoJunctions.Run(file, RunMode.Background))
        Assert.True(stored.Resultss(1).StopsAndDelays.TotalDelay.Value.hour.hour > 0)
    End Sub

    <Fact>
    Public Sub CalculatingAllRoutesAddsARouteFromEachEntryToItsExit()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Dim mainWindow = ProgramServices.MainWindow()
        Global.App.Common.AppState.FileManager.SetCurrentFile(file, False, True)
        ' Closes the program's message with the number of routes added.
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                        dialog.Close()
                                    Next
                                End Sub
        closer.Start()
        Try
            mainWindow.mnuRoutesCalcAll.PerformClick()
        Finally
            closer.Dispose()
        End Try

        ' Arms 1 and 2 enter, each through both junctions to the exit arm opposite (4 and 3).
        Dim routes = file.TransytData.Network.Collections.Collections.ToList()
        Assert.Equal({"1/1,4/1", "2/1,3/1"}, routes.Select(Function(r) String.Join(",", r.CollectionItems.ValueCsv)).OrderBy(Function(text) text))
        Assert.All(routes, Sub(route) Assert.True(route.IsRoute.Value))

        ' A run straight after, behind the demo gate, totals each route over its own streams: its journey time is theirs added up.
        Dim network = file.TransytData.Network
        TwoJunctions.SetDemand(file, 300, 1800)
        Assert.True(TwoJunctions.Run(file, RunMode.Background))
        For Each route In routes
            Dim streams = route.CollectionItems.ValueCsv.Select(Function(id) network.FindTrafficStream(id).GetResultAt(1)).ToList()
            Assert.True(route.Resultss(1).JourneyTimes.RouteJourneyTime.Value > 0)
            Assert.Equal(streams.Sum(Function(stream) stream.JourneyTimes.RouteJourneyTime.Value), route.Resultss(1).JourneyTimes.RouteJourneyTime.Value, 6)
            Assert.True(route.Resultss(1).StopsAndDelays.TotalDelay.Value.hour.hour > 0)
        Next

        ' With its associated controller streams, the first route takes in the controllers of both junctions it passes.
        routes(0).IncludeAssociatedControllerStreams.Value = True
        file.RaiseRefresh(True, Nothing)
        Assert.Equal(network.ControllerStreams.ControllerStreams.Select(Function(c) c.UniqueID.Value), routes(0).ResultantControllerStreams.ValueCsv)
        Assert.Empty(routes(1).ResultantControllerStreams.ValueCsv)
    End Sub

End Class

Public Class AnalyserTests

    <Fact>
    Public Sub TheAnalysersOptimisationMovesTheInputUntilTheResultMeetsItsTarget()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Dim network = file.TransytData.Network
        ' Input: the network cycle time from 60 s to 120 s (the search starts at 120 s); result: the network's performance index, aimed at 40.
        Dim input As New OptimiserAnalysis.XParameter(file, network.NetworkOptions.NetworkTimings.NetworkCycleTime) With {.Min = 60, .Max = 120}
        Dim target As New OptimiserAnalysis.ResultTarget(file, network.NetworkResultss(1).PerformanceIndex) With {.Target = 40}
        Dim first As Double = 0

        ' The trial runs behind the demo gate, each on the working copy's flows set again (a demo refresh fills random ones).
        OptimiserAnalysis.Optimiser.RunOptimisation(file, {input}, {target}, 1, Nothing,
            Function(working, progress)
                TwoJunctions.SetDemand(DirectCast(working, DataFileTransyt), 600, 1800)
                Dim ran As Boolean = working.Runner.ExecuteGuarded(True, RunMode.Background, False, progress, False)
                If first = 0 Then first = DirectCast(working, DataFileTransyt).TransytData.Network.NetworkResultss(1).PerformanceIndex.Value
                Return ran
            End Function)

        ' Within 10 % of the target (accuracy 1), from a start well off it.
        Assert.True(Math.Abs(first - 40) > 4)
        Assert.InRange(target.Achieved, 36.0, 44.0)
        Assert.InRange(input.OptimisedValue, 60.0, 119.0)
    End Sub

End Class

Public Class ReduceCycleTimeTests

    <Fact>
    Public Sub ReducingToTheMinimumRetimesEveryControllerToTheMinimumCycleTime()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Dim mainWindow = ProgramServices.MainWindow()
        Global.App.Common.AppState.FileManager.SetCurrentFile(file, False, True)
        Dim timings = file.TransytData.Network.NetworkOptions.NetworkTimings

        mainWindow.mnuReduceCycleTimeToMinumum.PerformClick()

        ' Two stages of 1 s minimum green and 1 s intergreen each.
        Assert.Equal(4, timings.MinimumPossibleCycleTime.Value)
        Assert.Equal(4, timings.NetworkCycleTime.Value)
        Assert.All(file.TransytData.Network.ControllerStreams.ControllerStreams, Sub(controller) Assert.Equal(4, controller.CycleTime.Value))
        TwoJunctions.SetDemand(file, 300, 1800)
        Assert.True(TwoJunctions.Run(file, RunMode.Background))
    End Sub

End Class

Public Class AutomaticNamingTests

    <Fact>
    Public Sub NamingArmsFromTheToolsMenuKeepsTheirStreamsSourcesAndUndoBringsTheOldIdsBack()
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)
        ' The new file's four arms on one node, arms 3 and 4 fed by the streams of arms 2 and 1.
        Dim node = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.TrafficNode)(file, file.TransytData.Network.TrafficNodes, True, True)
        For Each arm In file.TransytData.Network.Arms.Arms
            arm.TrafficNode.Value = node.UniqueID.Value
        Next
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        Dim mainWindow = ProgramServices.MainWindow()
        Global.App.Common.AppState.FileManager.SetCurrentFile(file, True, True)
        Dim arms = Function() file.TransytData.Network.Arms.Arms.Select(Function(arm) CType(arm, Core.IUniquelyIdentified).UniqueID.Value).OrderBy(Function(id) id)
        Dim sources = Function() file.TransytData.Network.Arms.Arms.SelectMany(Function(arm) arm.TrafficStreams.TrafficStreams).SelectMany(Function(stream) stream.Sources.Sources).Select(Function(source) source.SourceTrafficStream.Value)
        Dim missing = Function() New ValidationRunner.DataFileValidationRunner().Validate(file, False, Nothing).Where(Function(issue) issue.Problem.Contains("does not exist"))

        mainWindow.mnuAutomaticNamingTool.PerformClick()
        Dim tool = Application.OpenForms.OfType(Of TRANSYT_GUI.Forms.frmAutomaticNamingTool)().Single()
        Dim layout = tool.Controls.OfType(Of FlowLayoutPanel)().Single()
        layout.Controls.OfType(Of CheckBox)().Single(Function(box) box.Text = "Arms and their traffic streams").Checked = True
        layout.Controls.OfType(Of Button)().Single().PerformClick()
        Dim preview = Application.OpenForms.OfType(Of TRANSYT_GUI.Forms.frmAutomaticNamingPreview)().Single()
        preview.Controls.OfType(Of Button)().Single().PerformClick()
        tool.Close()

        Assert.Equal({"101", "102", "103", "104"}, arms())
        Assert.Equal({"104/1", "102/1"}, sources())
        Assert.Empty(missing())

        mainWindow.MainMenuStrip.Items.OfType(Of ToolStripMenuItem)().SelectMany(Function(menu) menu.DropDownItems.OfType(Of ToolStripItem)()).Single(Function(item) item.Name = "mnuUndo").PerformClick()
        Assert.Equal({"1", "2", "3", "4"}, arms())
        Assert.Equal({"2/1", "1/1"}, sources())
        Assert.Empty(missing())
    End Sub

End Class

Public Class BatchRunTests

    <Fact>
    Public Sub BatchRunGivesARowForEachFile()
        ' Two files written as Save writes them once past the demo check.
        Dim paths As New List(Of String)
        For i As Integer = 1 To 2
            Dim file As DataFileTransyt = TwoJunctions.Load()
            file.Data.AttVersionLastSavedFrom.Value = Global.App.Common.AppHost.ElvitroApplication.Version.VersionText()
            paths.Add(ProgramServices.TempFileName())
            Framework.DataFileNS.DataFile.WriteFile(paths.Last(), Utilities.DataModelUtilities.UtilDataModelSerialisation.SerializeToStream(file.Data))
        Next
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(TwoJunctions.Load(), True)
        ProgramServices.MainWindow()
        ' The window Tools > Batch run opens once past the demo check; its file dialogue is given both files.
        Dim chooser As New Timer With {.Interval = 200}
        AddHandler chooser.Tick, Sub()
                                     For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                         dialog.Controls.OfType(Of ComboBox)().First(Function(box) box.DropDownStyle = ComboBoxStyle.DropDown).Text = String.Join(" ", paths.Select(Function(path) """" & path & """"))
                                         dialog.Controls.OfType(Of Button)().First(Function(button) button.Text = "Open").PerformClick()
                                     Next
                                 End Sub
        chooser.Start()
        Using runner As New TRANSYT_GUI.Forms.frmBatchRunner
            runner.Show()
            Try
                runner.btnSelectfiles.PerformClick()
            Finally
                chooser.Dispose()
            End Try
            runner.btnDoBatchRun.PerformClick()

            ' In demo mode the program refuses each file (its demo warning stops a run): a row for each.
            Dim rows = runner.dgvOutput.Rows.Cast(Of DataGridViewRow)().ToList()
            Assert.Equal(paths.Select(Function(path) IO.Path.GetFileName(path)), rows.Select(Function(row) CStr(row.Cells("FileName").Value)))
            Assert.All(rows, Sub(row) Assert.Equal("Invalid File", row.Cells("ErrorMessage").Value))
        End Using
        paths.ForEach(AddressOf IO.File.Delete)
    End Sub

End Class
