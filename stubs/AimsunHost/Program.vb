' Stand-in for the traffic simulator that hosts the TRANSYT link plug-in (run as
' "mono AimsunHost.exe [port]"): it loads the plug-in (SimulatorHost), starts its link on the port
' from the plug-in settings (a port given as the argument is stored there first) and pumps the
' received requests on its one thread, as the simulator's own event loop does, until Ctrl+C.

Imports System.Threading

Module Program

    ''' <summary>
    ''' Runs what the link posts back to the starting thread (its status and message events) inside
    ''' the pump loop, so the plug-in is only ever called on the main thread.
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

    Private _running As Boolean = True

    Sub Main(args As String())
        Dim context As New PumpContext
        SynchronizationContext.SetSynchronizationContext(context)

        Dim host As New SimulatorHost
        If args.Length > 0 Then host.port = CInt(args(0))
        AddHandler Console.CancelKeyPress, Sub(sender, e)
                                               e.Cancel = True
                                               _running = False
                                           End Sub
        host.startLink(False)
        host.log_message(String.Format("Simulator stand-in listening on 127.0.0.1 port {0}; Ctrl+C stops it.", host.port))
        While _running
            Try
                context.RunPosted()
                host.processMessages_FromQT()
            Catch ex As Exception
                host.log_message_tidy(String.Format("ERROR: {0}", ex.Message))
            End Try
            Thread.Sleep(20)
        End While
        host.stopLink()
    End Sub

End Module
