Imports System.Reflection
Imports System.Windows.Forms
Imports TRANSYT.DataFileNS
Imports TransytVissimLink
Imports Vissim.Results

''' <summary>
''' The microsimulator link through the stand-in (stubs/VissimHost), reached by CreateObject from
''' the test's folder. Both start behind the TRANSYT-VISSIM licence gate: they call the importer's
''' connected import and the model runner directly.
''' </summary>
Public Class VissimLinkTests

    ''' <summary>
    ''' The sample network copied to a folder of its own (the link writes its signal file).
    ''' </summary>
    Private Shared Function CopySample() As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "vissim-tests-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        For Each file As String In IO.Directory.GetFiles(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample"))
            IO.File.Copy(file, IO.Path.Combine(folder, IO.Path.GetFileName(file)))
        Next
        Return IO.Path.Combine(folder, "Junction.inpx")
    End Function

    ''' <summary>
    ''' Imports the network through the connected import (the controller choice accepted as it
    ''' opens, every fixed-time controller ticked, or those of the cycle time chosen).
    ''' </summary>
    Private Shared Function ImportSample(networkFile As String, Optional chosenCycleTime As Integer = 0) As DataFileTransyt
        ProgramServices.Start()
        Dim dataFile As New DataFileTransyt(False)
        Dim connector As New VissimConnector
        connector.ConnectAndLoadNetwork(networkFile)
        connector.EnableDataCollection()
        Import(dataFile, connector, New Dictionary(Of String, TRANSYTDataModel.TRANSYTData.ControllerStream), chosenCycleTime)
        Return dataFile
    End Function

    ''' <summary>
    ''' The connected import into a file, given the file's streams to reuse (a reconnect's resync).
    ''' </summary>
    Private Shared Sub Import(dataFile As DataFileTransyt, connector As VissimConnector, existing As Dictionary(Of String, TRANSYTDataModel.TRANSYTData.ControllerStream), Optional chosenCycleTime As Integer = 0)
        Dim accept As New Timer With {.Interval = 100}
        AddHandler accept.Tick, Sub()
                                    For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        If form.GetType().Name <> "VissimCycletimeSelect" Then Continue For
                                        If chosenCycleTime > 0 Then DirectCast(form.Controls.Find("drpCycleTime", True).Single(), ComboBox).SelectedItem = chosenCycleTime
                                        DirectCast(form.Controls.Find("cmdOK", True).Single(), Button).PerformClick()
                                    Next
                                End Sub
        accept.Start()
        Try
            GetType(VissimConnector).Assembly.GetType("App.VissimIntegration.VissimImporter").GetMethod("ImportVissim", BindingFlags.NonPublic Or BindingFlags.Static, Nothing,
                {GetType(DataFileTransyt), GetType(VissimConnector), GetType(Dictionary(Of String, TRANSYTDataModel.TRANSYTData.ControllerStream)), GetType(Boolean)}, Nothing) _
                .Invoke(Nothing, {dataFile, connector, existing, True})
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
        Finally
            accept.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The delay a fresh simulator measures on link 1 (signal group 1) from the signal file.
    ''' </summary>
    Private Shared Function GroupOneDelay(networkFile As String) As Double
        Dim simulator As Object = CreateObject("VISSIM.Vissim")
        simulator.LoadNet(networkFile, 0)
        simulator.Simulation.RunContinuous()
        Return CDbl(simulator.Net.DelayMeasurements.ItemByKey(1).AttValue("VehDelay(Avg,Avg,All)"))
    End Function

    <Fact>
    Public Sub TheLinkBuildsADataFileAndWritesTimingsTheSimulatorReadsBack()
        Dim networkFile As String = CopySample()
        Dim dataFile As DataFileTransyt = ImportSample(networkFile)
        Dim network = dataFile.TransytData.Network

        Assert.Equal(TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM, network.NetworkOptions.TrafficOptions.TrafficModel.Value)
        Dim stream = network.ControllerStreams.ControllerStreams.Single()
        Assert.Equal(60, stream.CycleTime.Value)
        Assert.Equal({"1", "2"}, stream.Phases.Phases.Select(Function(phase) phase.UniqueID.Value).ToArray())
        Dim greenOne = stream.Phases.Phases.First().GreenPeriods.GreenPeriods.Single()
        Assert.Equal({2, 22}, {greenOne.StartTime.Value, greenOne.EndTime.Value})
        Assert.Equal(2, network.Links.Links.Count)
        ' Group 1's stop bar ends at its head, 185 m along link 1's 190 m from (0, 200) to (0, 10),
        ' in diagram units of 5 to the metre.
        Dim stopBarEnd = dataFile.VissimConnector.GetSignalStopBars().Single(Function(bar) bar.Item2 = 1).Item4
        Assert.Equal(0.0, stopBarEnd.x, 6)
        Assert.Equal(75.0, stopBarEnd.y, 6)

        ' Stage 2 starts 8 s later (a longer green for group 1), written to the signal file; the
        ' simulator reads it back and measures less delay on link 1.
        Dim delayBefore As Double = GroupOneDelay(networkFile)
        stream.Stages.Stages.Single(Function(stage) stage.Index.Value = 2).TRANSYTStageStart.Value = 30
        GetType(VissimConnector).Assembly.GetType("App.VissimIntegration.VissimImporter").GetMethod("ExportSignalsNoCatch", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {dataFile})
        Dim reader As New VissimConnector
        reader.ConnectAndLoadNetwork(networkFile)
        Dim readBack As SignalGroupGreenPeriod = reader.GetFixedTimeSignalPlans().Single().SignalGroups(1).GreenPeriods.Single()
        Assert.Equal({2000, 30000}, {readBack.GreenStartMs, readBack.GreenEndMs})
        Assert.True(GroupOneDelay(networkFile) < delayBefore)
        IO.Directory.Delete(IO.Path.GetDirectoryName(networkFile), True)
    End Sub

    ''' <summary>
    ''' Adds a second controller to the network, a copy of the first in a signal file of its own
    ''' running the given cycle (the first runs 60 s).
    ''' </summary>
    Private Shared Sub AddSecondController(networkFile As String, cycleTimeMs As Integer)
        Dim folder As String = IO.Path.GetDirectoryName(networkFile)
        IO.File.WriteAllText(IO.Path.Combine(folder, "Second.sig"), IO.File.ReadAllText(IO.Path.Combine(folder, "Junction.sig")).Replace("<sc id=""1"">", "<sc id=""2"">").Replace("cycletime=""60000""", "cycletime=""" & cycleTimeMs & """"))
        Dim network As New Xml.XmlDocument
        network.Load(networkFile)
        Dim second As Xml.XmlElement = DirectCast(network.SelectSingleNode("/network/signalControllers/signalController").CloneNode(True), Xml.XmlElement)
        second.SetAttribute("No", "2")
        second.SetAttribute("SupplyFile1", "Second.sig")
        second.SetAttribute("SupplyFile2", "Second.sig")
        network.SelectSingleNode("/network/signalControllers").AppendChild(second)
        network.Save(networkFile)
    End Sub

    ''' <summary>
    ''' With a second controller whose stream is given a 90 s cycle, each controller's signal file
    ''' gets its own stream's cycle time.
    ''' </summary>
    <Fact>
    Public Sub EachControllerIsWrittenWithItsOwnStreamsCycleTime()
        Dim networkFile As String = CopySample()
        Dim folder As String = IO.Path.GetDirectoryName(networkFile)
        AddSecondController(networkFile, 60000)
        Dim dataFile As DataFileTransyt = ImportSample(networkFile)
        dataFile.TransytData.Network.ControllerStreams.ControllerStreams.Single(Function(stream) stream.UniqueID.Value = "2").CycleTime.Value = 90
        GetType(VissimConnector).Assembly.GetType("App.VissimIntegration.VissimImporter").GetMethod("ExportSignalsNoCatch", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {dataFile})
        Dim reader As New VissimConnector
        reader.ConnectAndLoadNetwork(networkFile)
        Assert.Equal({60000, 90000}, reader.GetFixedTimeSignalPlans().OrderBy(Function(controller) controller.Id).Select(Function(controller) controller.CycleTime).ToArray())
        IO.Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Choosing the second controller's 90 s cycle in the controller choice gives the network
    ''' that cycle time, not the first controller's 60 s.
    ''' </summary>
    <Fact>
    Public Sub TheChosenControllersCycleTimeBecomesTheNetworkCycleTime()
        Dim networkFile As String = CopySample()
        AddSecondController(networkFile, 90000)
        Dim network = ImportSample(networkFile, 90).TransytData.Network
        Assert.Equal("2", network.ControllerStreams.ControllerStreams.Single().UniqueID.Value)
        Assert.Equal(90, network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value)
        IO.Directory.Delete(IO.Path.GetDirectoryName(networkFile), True)
    End Sub

    <Fact>
    Public Sub ARunWithTrafficModelVissimGivesAPerformanceIndexThatFollowsTheTimings()
        Dim networkFile As String = CopySample()
        Dim dataFile As DataFileTransyt = ImportSample(networkFile)
        ' Discovery, as the settings window runs it, finds the result items (its report closed).
        Dim close As New Timer With {.Interval = 100}
        AddHandler close.Tick, Sub()
                                   For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If form.GetType().Name = "MessageBoxForm" Then form.Close()
                                   Next
                               End Sub
        close.Start()
        Try
            dataFile.VissimConnector.ShowDiscoveredMessages(dataFile.TransytData)
        Finally
            close.Dispose()
        End Try

        Dim data = dataFile.TransytData
        Dim before As Double = New VissimSession(New NetworkModel.NetworkPlan(data, SignalControl.TransytModelBuilder.BuildNetwork(data), False, 0), dataFile.VissimConnector, data).ComputeValue(0, False)
        data.Network.ControllerStreams.ControllerStreams.Single().Stages.Stages.Single(Function(stage) stage.Index.Value = 2).TRANSYTStageStart.Value = 30
        Dim after As Double = New VissimSession(New NetworkModel.NetworkPlan(data, SignalControl.TransytModelBuilder.BuildNetwork(data), False, 0), dataFile.VissimConnector, data).ComputeValue(0, False)

        Assert.True(before > 0)
        Assert.NotEqual(before, after)
        IO.Directory.Delete(IO.Path.GetDirectoryName(networkFile), True)
    End Sub

    ''' <summary>
    ''' The settings window (Tools > TRANSYT - VISSIM > Show VISSIM Dialog, behind its licence check)
    ''' opens on the imported file with a tab per result group, and its Discover button counts the
    ''' result items found in each.
    ''' </summary>
    <Fact>
    Public Sub TheSettingsWindowShowsTheDiscoveredResultItemsPerGroup()
        Dim networkFile As String = CopySample()
        Dim dataFile As DataFileTransyt = ImportSample(networkFile)
        App.Startup.AppState.settings.ShowWelcomeScreen = False
        App.Startup.AppState.settings.UsageTrackingRunCount = -1
        Dim main As New TRANSYT_GUI.Forms.frmTRANSYT()
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(dataFile, True)
        main.Show()
        Dim close As New Timer With {.Interval = 100}
        AddHandler close.Tick, Sub()
                                   For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If form.GetType().Name = "MessageBoxForm" Then form.Close()
                                   Next
                               End Sub
        close.Start()
        Try
            Dim settings As New App.VissimIntegration.VissimSettings(dataFile)
            settings.Show()
            DirectCast(settings.Controls.Find("cmdDiscover", True).Single(), Button).PerformClick()
            Dim tabs As TabControl = DirectCast(settings.Controls.Find("tabResults", True).Single(), TabControl)
            Assert.Equal(5, tabs.TabPages.Count)
            Assert.EndsWith("(6/6)", tabs.TabPages("VDelayResults").Text)
        Finally
            close.Dispose()
            main.Close()
        End Try
        IO.Directory.Delete(IO.Path.GetDirectoryName(networkFile), True)
    End Sub

    ''' <summary>
    ''' A reconnect's resync puts the file's own controller streams back, keeping what was set on them.
    ''' </summary>
    <Fact>
    Public Sub TheResyncKeepsTheFilesControllerStreams()
        Dim networkFile As String = CopySample()
        Dim dataFile As DataFileTransyt = ImportSample(networkFile)
        Dim stream = dataFile.TransytData.Network.ControllerStreams.ControllerStreams.Single()
        stream.Description.Value = "kept"
        Import(dataFile, dataFile.VissimConnector, dataFile.TransytData.Network.ControllerStreams.ControllerStreams.ToDictionary(Function(s) s.UniqueID.Value))
        Assert.Same(stream, dataFile.TransytData.Network.ControllerStreams.ControllerStreams.Single())
        Assert.Equal("kept", stream.Description.Value)
        Assert.Equal(2, stream.Phases.Phases.Count)
        IO.Directory.Delete(IO.Path.GetDirectoryName(networkFile), True)
    End Sub

    ''' <summary>
    ''' A simulator before version 7 writes its results to files; a run (not a discovery) takes a
    ''' queue counter field that is not a number as no queue.
    ''' </summary>
    <Fact>
    Public Sub AQueueLengthFieldThatIsNotANumberAddsNoQueueToTheAverage()
        Dim filePath As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(filePath, {"$QUEUECOUNTEREVALUATION:QUEUECOUNTER;QLEN;QLENMAX;QSTOPS", "1;4;10;2", "2;n/a;8;3"})

        Dim results = New VissimFileResultReader(Nothing).GetMessagesC(False, filePath)

        Assert.Equal(2.0, results("QLEN").Value, 6)
        IO.File.Delete(filePath)
    End Sub

End Class
