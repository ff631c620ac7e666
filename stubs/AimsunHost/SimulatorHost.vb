' Stand-in for the traffic simulator with the TRANSYT link plug-in loaded: the plug-in's
' AIMSUN_eventhandler subclass, doing the simulator's work on the small network it holds
' (SmallNetwork) and writing the plug-in's log to the console.

''' <summary>
''' Answers every request of the link from its SmallNetwork.
''' </summary>
Public Class SimulatorHost
    Inherits AIMSUN_eventhandler

    Private ReadOnly _network As New SmallNetwork

    Public Overrides Sub run_simulation(experiment_id As Integer)
        run_simulation(experiment_id, SmallNetwork.default_seed, SmallNetwork.default_resolution, False)
    End Sub

    Public Overrides Sub run_simulation(experiment_id As Integer, seed As Integer, res As Double, visualisation As Boolean)
        log_message(String.Format("Running experiment {0}, seed {1}, resolution {2}, visualisation {3}", experiment_id, seed, res, visualisation))
        _network.Run(experiment_id, seed, res)
    End Sub

    Public Overrides Function get_handshake() As TRANSYT_Aimsun_Handshake
        Return _network.Handshake()
    End Function

    Public Overrides Function get_results(experiment_id As Integer) As TRANSYT_Aimsun_Results
        Return _network.Results(experiment_id)
    End Function

    Public Overrides Function get_network_overlay() As TRANSYT_Aimsun_Overlay
        Return _network.Overlay()
    End Function

    Public Overrides Sub update_signals(signals As TRANSYT_Aimsun_Signals, use_sg_names As Boolean)
        _network.UpdateSignals(signals, use_sg_names)
    End Sub

    Public Overrides Function get_signals(controlplan_id As Integer, cycletime As Integer, use_sg_names As Boolean) As TRANSYT_Aimsun_Signals
        Return _network.Signals(controlplan_id, cycletime, use_sg_names)
    End Function

    Public Overrides Sub log_message(message As String)
        Console.WriteLine("{0:HH:mm:ss} {1}", Date.Now, message)
    End Sub

    ''' <summary>
    ''' The status text has just been logged by updateStatusDisplay; a console has no status bar
    ''' to show it in as well.
    ''' </summary>
    Public Overrides Sub set_status(status As String)
    End Sub
End Class
