' Runs the link managers end to end over loopback TCP: one manager wraps a server connection and
' the other a client connection. Their StatusChanged and NewMessageList handlers append to lists.
' Callbacks posted to the PumpedContext installed on the test thread run only while PumpUntil
' waits for a condition on those lists. The tests check that messages cross in both directions
' intact and in order, that a message with the wrong root does not arrive, the order of status
' changes on each side, and that send is refused before Manage and after close.
Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports CytaFen.ELVITROProductLink

Public Class LinkTests

    ''' <summary>
    ''' Stands for the program's UI thread: the link's events queue here and run on the test thread
    ''' while it waits.
    ''' </summary>
    Private Class PumpedContext
        Inherits SynchronizationContext

        ''' <summary>
        ''' Post can add from link threads while PumpUntil takes items on the test thread.
        ''' </summary>
        Private ReadOnly _queue As New BlockingCollection(Of Action)

        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            ' The callback is only queued here; it runs later inside PumpUntil.
            _queue.Add(Sub() d(state))
        End Sub

        Public Sub PumpUntil(condition As Func(Of Boolean))
            Dim waited = Diagnostics.Stopwatch.StartNew
            Do Until condition()
                If waited.ElapsedMilliseconds > 20000 Then Throw New TimeoutException("link did not get there in 20 s")
                Dim callback As Action = Nothing
                ' With the 50 ms timeout, the condition is checked again even when nothing has
                ' been posted.
                If _queue.TryTake(callback, 50) Then callback()
            Loop
        End Sub
    End Class

    Private Shared Function FreeLoopbackPort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        ' Port 0 makes the operating system pick a free port, which is released for the link to
        ' bind.
        FreeLoopbackPort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Private Shared Sub WithPumpedContext(test As Action(Of PumpedContext))
        Dim previous = SynchronizationContext.Current
        Dim context As New PumpedContext
        SynchronizationContext.SetSynchronizationContext(context)
        Try
            test(context)
        Finally
            ' Puts the previous context back, so later code on this thread does not post into this
            ' queue.
            SynchronizationContext.SetSynchronizationContext(previous)
        End Try
    End Sub

    <Fact>
    Public Sub ServerAndClientExchangeMessagesBothWaysInOrder()
        WithPumpedContext(
            Sub(context)
                Dim port = FreeLoopbackPort()
                Dim serverStatuses As New List(Of connection_status), clientStatuses As New List(Of connection_status)
                Dim atServer As New List(Of String), atClient As New List(Of String)

                Dim serverLink As New CytaFenManager("AIMSUN", "TRANSYT", 3)
                AddHandler serverLink.StatusChanged, Sub(s) serverStatuses.Add(s)
                AddHandler serverLink.NewMessageList, Sub(ByRef list) atServer.AddRange(list.Select(Function(d) d.OuterXml))
                Dim server As New ELVITROServer(New connectiondata("127.0.0.1", port, Encoding.UTF8))
                server.connect()
                serverLink.Manage(server)
                ' The client is started only after the server reports pending, so the server's
                ' status list begins with connection_pending.
                context.PumpUntil(Function() serverStatuses.Contains(connection_status.connection_pending))

                Dim clientLink As New CytaFenManager("TRANSYT", "AIMSUN", 3)
                AddHandler clientLink.StatusChanged, Sub(s) clientStatuses.Add(s)
                AddHandler clientLink.NewMessageList, Sub(ByRef list) atClient.AddRange(list.Select(Function(d) d.OuterXml))
                Dim client As New ELVITROClient(New connectiondata("127.0.0.1", port, Encoding.UTF8))
                client.connect()
                clientLink.Manage(client)

                ' Messages to the server: one large (many reads), one with non-ASCII text, and one whose
                ' root is not the server's external program, which the server drops.
                Dim toServer = {"<TRANSYT n=""1"">" & New String("x"c, 100000) & "</TRANSYT>", "<TRANSYT n=""2"">Zürich – Øst</TRANSYT>", "<TRANSYT n=""3"" />"}
                Dim toClient = {"<AIMSUN n=""1"" />", "<AIMSUN n=""2"">ö</AIMSUN>", "<AIMSUN n=""3"" />"}
                clientLink.send(toServer(0))
                ' atServer must equal toServer exactly, so this message must neither arrive nor
                ' change the order of the others.
                clientLink.send("<AIMSUN n=""wrong way"" />")
                clientLink.send(toServer(1))
                clientLink.send(toServer(2))
                For Each message In toClient
                    serverLink.send(message)
                Next
                context.PumpUntil(Function() atServer.Count >= 3 AndAlso atClient.Count >= 3)

                serverLink.close()
                ' The server closes first, and the client's not_connected comes from seeing its
                ' peer go away; the client is closed only after that.
                context.PumpUntil(Function() clientStatuses.Contains(connection_status.not_connected))
                clientLink.close()

                Assert.Equal(toServer, atServer)
                Assert.Equal(toClient, atClient)
                ' The server goes from pending to connected, while the client reports connected
                ' directly and never pending.
                Assert.Equal(New List(Of connection_status) From {connection_status.connection_pending, connection_status.connected}, serverStatuses)
                Assert.Equal(New List(Of connection_status) From {connection_status.connected, connection_status.not_connected}, clientStatuses)
            End Sub)
    End Sub

    <Fact>
    Public Sub SendBeforeManageOrAfterCloseThrows()
        WithPumpedContext(
            Sub(context)
                Dim link As New CytaFenManager("TRANSYT", "AIMSUN", 3)
                Assert.Equal("Error, Connection Not Established", Assert.Throws(Of Exception)(Sub() link.send("<AIMSUN />")).Message)

                ' The server is managed but never connected before it is closed.
                link.Manage(New ELVITROServer(New connectiondata("127.0.0.1", FreeLoopbackPort(), Encoding.UTF8)))
                link.close()
                Assert.Equal("Error, Connection Not Established", Assert.Throws(Of Exception)(Sub() link.send("<AIMSUN />")).Message)
            End Sub)
    End Sub

End Class
