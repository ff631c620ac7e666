Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Aimsun.Session
Imports GARMEVEL

' The simulator stand-in saves its port into the settings file that the program's settings also
' save into (one per test assembly), so the test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' 004's simulator link end to end: its AimsunController connects over loopback to the simulator
''' stand-in (stubs/AimsunHost), whose plug-in runs on a thread of its own and is pumped there as the
''' stand-in program pumps it. The controller is called directly, behind the menu's licence check.
''' </summary>
Public Class AimsunLinkTests
    Implements IDisposable

    ''' <summary>
    ''' The stand-in's plug-in, keeping its link status to wait on.
    ''' </summary>
    Private Class Simulator
        Inherits AimsunHost.SimulatorHost

        Public status As String = ""

        Public Overrides Sub set_status(status As String)
            Me.status = status
        End Sub
    End Class

    ''' <summary>
    ''' Runs what the link posts back to the simulator's thread inside its pump loop.
    ''' </summary>
    Private Class PumpContext
        Inherits SynchronizationContext

        Private ReadOnly _posted As New Queue(Of Tuple(Of SendOrPostCallback, Object))

        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            SyncLock _posted
                _posted.Enqueue(Tuple.Create(d, state))
            End SyncLock
        End Sub

        Public Sub RunPosted()
            Do
                Dim item As Tuple(Of SendOrPostCallback, Object)
                SyncLock _posted
                    If _posted.Count = 0 Then Exit Do
                    item = _posted.Dequeue
                End SyncLock
                item.Item1.Invoke(item.Item2)
            Loop
        End Sub
    End Class

    Private ReadOnly _port As Integer
    Private ReadOnly _simulator_thread As Thread
    Private ReadOnly _started As New ManualResetEvent(False)
    Private _simulator As Simulator
    Private _running As Boolean = True
    Private ReadOnly _controller As New AimsunController

    Public Sub New()
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        _port = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()

        _simulator_thread = New Thread(AddressOf RunSimulator)
        _simulator_thread.IsBackground = True
        _simulator_thread.Start()
        Assert.True(_started.WaitOne(15000), "The simulator did not start its link.")
        WaitForSimulatorReady()
    End Sub

    Private Sub RunSimulator()
        Dim context As New PumpContext
        SynchronizationContext.SetSynchronizationContext(context)
        _simulator = New Simulator
        Dim old_port As Integer = _simulator.port
        _simulator.port = _port
        _simulator.startLink(False)
        _started.Set()
        While _running
            context.RunPosted()
            _simulator.processMessages_FromQT()
            Thread.Sleep(20)
        End While
        _simulator.stopLink()
        _simulator.port = old_port
    End Sub

    ''' <summary>
    ''' Waits until the simulator is listening for a connection. It finds a connection closed at
    ''' the other end only after trying to write to it for 5 s.
    ''' </summary>
    Private Sub WaitForSimulatorReady()
        Dim wait = Stopwatch.StartNew
        Do Until _simulator.status.StartsWith("Link: Ready") OrElse wait.ElapsedMilliseconds > 15000
            Thread.Sleep(10)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _controller.Disconnect()
        _running = False
        _simulator_thread.Join(15000)
    End Sub

    Private Shared Function NetworkDelay(results As TRANSYT_Aimsun_Results) As Double
        Return results.results.Single(Function(r) r.name.EndsWith("Delay Time - Network")).value
    End Function

    <Fact>
    Public Sub ConnectsReadsTheSignalsSendsChangedSignalsAndRuns()
        _controller.ConnectToAimsun("127.0.0.1", _port.ToString)

        Dim handshake = _controller.RequestHandshake()
        Assert.Equal({1, 2}, handshake.experiments.Select(Function(e) e.id))
        _controller.transyt_Aimsun_Experiment = handshake.experiments(0)
        _controller.transyt_Aimsun_ControlPlan = handshake.controlplans(0)
        _controller._selectedNodeIds = New List(Of Integer) From {101, 102}

        ' The morning plan runs junctions 101 and 102 at 90 s and 103, not selected, at 60 s.
        Dim signals = _controller.GetSelectedSignals()
        Assert.Equal({101, 102}, signals.Single(Function(s) s.cycletime = 90).nodes.Select(Function(n) n.id))
        Assert.Empty(signals.Single(Function(s) s.cycletime = 60).nodes)

        ' The simulator's error reply comes back as the exception's message.
        Dim notRun = Assert.Throws(Of Exception)(Sub() _controller.GetResults())
        Assert.Contains("Experiment 1 has not been run", notRun.Message)

        _controller.RunSimulationOnce(1, 42, False)
        Dim delayBefore = NetworkDelay(_controller.GetResults())

        ' High Street at junction 101 loses 30 s of its 50 s green to Mill Lane.
        Dim changed As New TRANSYT_Aimsun_Signals(1, 90, New List(Of TRANSYT_Aimsun_Node) From {
            New TRANSYT_Aimsun_Node(101, "", New List(Of TRANSYT_Aimsun_SignalGroup) From {
                New TRANSYT_Aimsun_SignalGroup("1", "", New List(Of TRANSYT_Aimsun_GreenPeriod) From {New TRANSYT_Aimsun_GreenPeriod(0, 20)}, New List(Of TRANSYT_Aimsun_SignalHead)),
                New TRANSYT_Aimsun_SignalGroup("2", "", New List(Of TRANSYT_Aimsun_GreenPeriod) From {New TRANSYT_Aimsun_GreenPeriod(26, 84)}, New List(Of TRANSYT_Aimsun_SignalHead))})})
        _controller.SendSignalUpdate(changed)

        Dim highStreet = _controller.GetSelectedSignals().Single(Function(s) s.cycletime = 90).nodes.Single(Function(n) n.id = 101).signal_groups.Single(Function(g) g.id = "1")
        Assert.Equal(20, highStreet.green_periods.Single.[end])

        _controller.RunSimulationOnce(1, 42, False)
        Assert.True(NetworkDelay(_controller.GetResults()) > delayBefore)
    End Sub

    <Fact>
    Public Sub AfterATimeOutTheSimulatorListensAgainAndTheControllerReconnects()
        _controller.ConnectToAimsun("127.0.0.1", _port.ToString)

        ' The simulator does not answer a request it does not know.
        _controller.SendMessage("<Action name='NOT_A_REQUEST'/>")
        Dim timeOut = Assert.Throws(Of Exception)(Function() _controller.ReceiveMessage("NOT_A_REQUEST", 0.01))
        Assert.Equal("Time-out waiting for Aimsun.", timeOut.Message)
        Assert.False(_controller.IsLinkActive())

        WaitForSimulatorReady()
        _controller.ConnectToAimsun("127.0.0.1", _port.ToString)
        Assert.Equal(2, _controller.RequestHandshake().experiments.Count)
    End Sub

    ''' <summary>
    ''' Runs an importer job as the Tools menu runs it behind its licence check: the confirmation
    ''' answered OK, the question whether to import the timings Yes (or the answer given), and in the
    ''' selection window the morning plan with every controller ("All").
    ''' </summary>
    Private Function AnsweringTheImportWindows(Of T)(job As Func(Of T), Optional timings As String = "Yes") As T
        ProgramServices.Start()
        Dim old_port As Integer = AppGlobals.GlobalSettings.settings.Port_number
        AppGlobals.GlobalSettings.settings.Port_number = _port
        Dim answer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each form As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().ToList()
                                        If form.GetType().Name = "MessageBoxForm" AndAlso {"TRANSYT-Aimsun", "Import Signal Timings"}.Contains(form.Text) Then
                                            form.Controls.OfType(Of System.Windows.Forms.Button)().Single(Function(b) b.Text = "OK" OrElse b.Text = timings).PerformClick()
                                        ElseIf TypeOf form Is Aimsun.AimsunExperimentSelect Then
                                            DirectCast(form.Controls.Find("comboCycletimes", True).Single(), System.Windows.Forms.ComboBox).SelectedIndex = 1
                                            DirectCast(form.Controls.Find("btnOK", True).Single(), System.Windows.Forms.Button).PerformClick()
                                        End If
                                    Next
                                End Sub
        answer.Start()
        Try
            Return job()
        Finally
            answer.Dispose()
            AppGlobals.GlobalSettings.settings.Port_number = old_port
        End Try
    End Function

    ''' <summary>
    ''' The import (Tools > TRANSYT - Aimsun > Connect to Aimsun) builds the file from the signals.
    ''' </summary>
    <Fact>
    Public Sub TheImportBuildsADataFileFromTheSimulatorsSignals()
        Dim dataFile = AnsweringTheImportWindows(AddressOf Aimsun.AimsunImporter.Connect)

        Dim network = dataFile.TransytData.Network
        Assert.Equal(TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN, network.NetworkOptions.TrafficOptions.TrafficModel.Value)
        Dim streams = network.ControllerStreams.ControllerStreams
        Assert.Equal({"101", "102", "103"}, streams.Select(Function(s) s.UniqueID.Value).OrderBy(Function(id) id).ToArray())
        Assert.Equal(60, streams.Single(Function(s) s.UniqueID.Value = "103").CycleTime.Value)
        Dim millLane = streams.Single(Function(s) s.UniqueID.Value = "101").Phases.Phases.Single(Function(p) p.UniqueID.Value = "2")
        Assert.Equal({56, 84}, {millLane.GreenPeriods.GreenPeriods.Single().StartTime.Value, millLane.GreenPeriods.GreenPeriods.Single().EndTime.Value})
        Assert.Equal(12, network.Links.Links.Count)
        Assert.True(network.Links.Links.All(Function(l) l.IsSignalControlled.Value))
        Assert.True(dataFile.AimsunConnector.IsLinkActive())

        ' The settings window (Tools > TRANSYT - Aimsun > Show Aimsun Dialog) opens on the file
        ' with a tab per result group, and its Discover button counts the simulator's results.
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(dataFile, True)
        ProgramServices.MainWindow()
        Try
            Dim settings As New Aimsun.AIMSUN_settings(dataFile)
            settings.Show()
            DirectCast(settings.Controls.Find("cmdDiscover", True).Single(), System.Windows.Forms.Button).PerformClick()
            Dim tabs = DirectCast(settings.Controls.Find("tabResults", True).Single(), System.Windows.Forms.TabControl)
            Assert.Equal(5, tabs.TabPages.Count)
            Assert.EndsWith("/2)", tabs.TabPages("ANetworkResults").Text)
        Finally
            dataFile.AimsunConnector.Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' The reconnect puts the file's own controller streams back, keeping what was set on them.
    ''' </summary>
    <Fact>
    Public Sub TheReconnectKeepsTheFilesControllerStreams()
        Dim dataFile = AnsweringTheImportWindows(AddressOf Aimsun.AimsunImporter.Connect)
        Dim highStreet = dataFile.TransytData.Network.ControllerStreams.ControllerStreams.Single(Function(s) s.UniqueID.Value = "101")
        highStreet.Description.Value = "kept"
        AnsweringTheImportWindows(Function()
                                      Aimsun.AimsunImporter.ReconnectAimsun(dataFile)
                                      Return True
                                  End Function)
        Assert.Same(highStreet, dataFile.TransytData.Network.ControllerStreams.ControllerStreams.Single(Function(s) s.UniqueID.Value = "101"))
        Assert.Equal("kept", highStreet.Description.Value)
        Assert.Equal(2, highStreet.Phases.Phases.Count)
        dataFile.AimsunConnector.Disconnect()
    End Sub

    ''' <summary>
    ''' A reconnect with the timings declined takes a new signal group's timings at its own junction
    ''' only: junction 102, after 101 in the plan, keeps the minimum green set in the file.
    ''' </summary>
    <Fact>
    Public Sub TheReconnectWithoutTimingsKeepsTheNextJunctionsMinimumGreen()
        Dim dataFile = AnsweringTheImportWindows(AddressOf Aimsun.AimsunImporter.Connect)
        Dim streams = dataFile.TransytData.Network.ControllerStreams.ControllerStreams
        streams.Single(Function(s) s.UniqueID.Value = "101").Phases.Phases.Single(Function(p) p.UniqueID.Value = "2").UniqueID.Value = "9"
        streams.Single(Function(s) s.UniqueID.Value = "102").Phases.Phases.Single(Function(p) p.UniqueID.Value = "1").MinimumGreen.Value = 7
        AnsweringTheImportWindows(Function()
                                      Aimsun.AimsunImporter.ReconnectAimsun(dataFile)
                                      Return True
                                  End Function, "No")
        dataFile.AimsunConnector.Disconnect()
        Assert.Equal(7, streams.Single(Function(s) s.UniqueID.Value = "102").Phases.Phases.Single(Function(p) p.UniqueID.Value = "1").MinimumGreen.Value)
    End Sub

End Class
