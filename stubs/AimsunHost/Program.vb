' Stand-in for the traffic simulator that hosts the TRANSYT link plug-in (run as
' "mono AimsunHost.exe [port]"): it loads the plug-in (SimulatorHost), starts its link on the port
' from the plug-in settings (a port given as the argument is stored there first) and pumps the
' received requests, as the simulator's own event loop does, until Ctrl+C.

Module Program

    Private _running As Boolean = True

    Sub Main(args As String())
        Dim host As New SimulatorHost
        If args.Length > 0 Then host.port = CInt(args(0))
        AddHandler Console.CancelKeyPress, Sub(sender, e)
                                               e.Cancel = True
                                               _running = False
                                           End Sub
        host.startLink(False)
        host.log_message(String.Format("Simulator stand-in listening on 127.0.0.1 port {0}; Ctrl+C stops it.", host.port))
        While _running
            host.processMessages_FromQT()
            Threading.Thread.Sleep(20)
        End While
        host.stopLink()
    End Sub

End Module
