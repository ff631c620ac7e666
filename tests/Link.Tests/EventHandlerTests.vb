' Tests how the host event handler deals with requests. RecordingHandler overrides each host
' member to return fixed data and record the call. The constructor starts the handler's link on a
' free loopback port and connects a client manager to it. Each test passes request XML straight to
' processMessage_FromQT through Ask, and reads what the handler sent back over the socket through
' Reply, which drains the client manager's received buffer. Queries and commands are answered only
' after the two encrypted steps in AuthStep and Authenticate pass. Dispose closes both ends and
' gives the handler back its original port.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml
Imports CytaFen.ELVITROProductLink
Imports GARMEVEL

''' <summary>
''' Part 002: the simulator side's handling of requests, called through processMessage_FromQT while
''' its link is connected to a TRANSYT-side manager over loopback, which reads the replies.
''' </summary>
Public Class EventHandlerTests
    Implements IDisposable

    ''' <summary>
    ''' AuthStep uses Key and IV both to encrypt each authentication request and to decrypt each
    ''' reply, so the steps pass only if the handler accepts and produces text under this pair.
    ''' </summary>
    Private Const Key As String = "AUTH_KEY_PLACEHOLDER"
    Private Const IV As String = "AUTH_IV_PLACEHOLDER"

    ''' <summary>
    ''' The simulator's work: fixed answers, and a record of what it was asked.
    ''' </summary>
    Private Class RecordingHandler
        Inherits AIMSUN_eventhandler

        ''' <summary>
        ''' Each override that records writes a fixed format here, in call order. The tests compare
        ''' against exact strings and sequences, so these formats are part of the assertions.
        ''' </summary>
        Public calls As New List(Of String)
        ''' <summary>
        ''' BadRequests searches this list for the line logged for an unknown action.
        ''' </summary>
        Public log As New List(Of String)
        ''' <summary>
        ''' The constructor polls this until the link reports it is connected.
        ''' </summary>
        Public status As String = ""
        ''' <summary>
        ''' Returned unchanged by is_permitted_version, so a test can make the version check fail by
        ''' setting it.
        ''' </summary>
        Public permitted As Boolean = True
        ''' <summary>
        ''' Stays Nothing until update_signals is reached; BadRequests relies on that after a
        ''' refused update.
        ''' </summary>
        Public updated As TRANSYT_Aimsun_Signals

        ''' <summary>
        ''' Reached by a RUN request that carries only experiment_id; the Commands test expects it
        ''' to record "run 7".
        ''' </summary>
        Public Overrides Sub run_simulation(experiment_id As Integer)
            calls.Add(String.Format("run {0}", experiment_id))
        End Sub
        ''' <summary>
        ''' res is formatted through X_str, and the expected record for resolution 0.8 is "0.8".
        ''' </summary>
        Public Overrides Sub run_simulation(experiment_id As Integer, seed As Integer, res As Double, visualisation As Boolean)
            calls.Add(String.Format("run {0} {1} {2} {3}", experiment_id, seed, X_str(res), visualisation))
        End Sub
        ''' <summary>
        ''' Queries reads this back as "7 AM peak" and "5 Peak 90,60".
        ''' </summary>
        Public Overrides Function get_handshake() As TRANSYT_Aimsun_Handshake
            Return New TRANSYT_Aimsun_Handshake(New List(Of TRANSYT_Aimsun_Experiment) From {New TRANSYT_Aimsun_Experiment(7, "AM peak")},
                                                New List(Of TRANSYT_Aimsun_ControlPlan) From {New TRANSYT_Aimsun_ControlPlan(5, "Peak", New List(Of Integer) From {90, 60})})
        End Function
        Public Overrides Function get_results(experiment_id As Integer) As TRANSYT_Aimsun_Results
            ' Any id other than 7 throws, and the exception text appears at the end of the error
            ' reply that BadRequests expects.
            If experiment_id <> 7 Then Throw New Exception("no such experiment")
            Return New TRANSYT_Aimsun_Results(New List(Of TRANSYT_Aimsun_Result) From {New TRANSYT_Aimsun_Result("Replication 7 SRC Delay", "Delay (s/veh)", 12.25)})
        End Function
        Public Overrides Function get_network_overlay() As TRANSYT_Aimsun_Overlay
            ' The fractional and negative coordinates are checked by the round trip in Queries.
            Dim points As New List(Of TRANSYT_Aimsun_Vector) From {New TRANSYT_Aimsun_Vector(1.5, 2), New TRANSYT_Aimsun_Vector(-3, 4.25)}
            Return New TRANSYT_Aimsun_Overlay(New List(Of TRANSYT_Aimsun_Road) From {New TRANSYT_Aimsun_Road(7.5, points)})
        End Function
        Public Overrides Sub update_signals(signals As TRANSYT_Aimsun_Signals, use_sg_names As Boolean)
            calls.Add(String.Format("update {0}", use_sg_names))
            ' Kept so the Commands test can compare the signals received with those sent, once
            ' both are converted to XML.
            updated = signals
        End Sub
        Public Overrides Sub log_message(message As String)
            ' The base constructor logs before this class's fields are set.
            If log Is Nothing Then Return
            ' Additions are serialised, because the list is also read by the test.
            SyncLock log
                log.Add(message)
            End SyncLock
        End Sub
        Public Overrides Function get_signals(controlplan_id As Integer, cycletime As Integer, use_sg_names As Boolean) As TRANSYT_Aimsun_Signals
            calls.Add(String.Format("signals {0} {1} {2}", controlplan_id, cycletime, use_sg_names))
            ' Builds the answer from the requested plan and cycle, so the test can compare the
            ' reply with a fresh Signals(5, 60).
            Return Signals(controlplan_id, cycletime)
        End Function
        Public Overrides Sub set_status(status As String)
            ' Me is needed because the parameter has the same name as the field.
            Me.status = status
        End Sub
        Public Overrides Function is_permitted_version(transyt_version As Version) As Boolean
            Return permitted
        End Function
    End Class

    ''' <summary>
    ''' Builds new objects on every call, so the tests compare the XML text and not object identity.
    ''' </summary>
    Private Shared Function Signals(controlplan_id As Integer, cycletime As Integer) As TRANSYT_Aimsun_Signals
        Dim groups As New List(Of TRANSYT_Aimsun_SignalGroup) From {
            New TRANSYT_Aimsun_SignalGroup("1", "Main", New List(Of TRANSYT_Aimsun_GreenPeriod) From {New TRANSYT_Aimsun_GreenPeriod(0, 40)}, New List(Of TRANSYT_Aimsun_SignalHead) From {New TRANSYT_Aimsun_SignalHead(0, 0, 10, 0)}),
            New TRANSYT_Aimsun_SignalGroup("2", "Side", New List(Of TRANSYT_Aimsun_GreenPeriod) From {New TRANSYT_Aimsun_GreenPeriod(46, 84)}, New List(Of TRANSYT_Aimsun_SignalHead))}
        Return New TRANSYT_Aimsun_Signals(controlplan_id, cycletime, New List(Of TRANSYT_Aimsun_Node) From {New TRANSYT_Aimsun_Node(101, "North", groups)})
    End Function

    Private ReadOnly _handler As New RecordingHandler
    ''' <summary>
    ''' Holds the handler's port from before the constructor changes it; Dispose restores it.
    ''' </summary>
    Private ReadOnly _old_port As Integer
    Private ReadOnly _transyt As CytaFenManager

    Public Sub New()
        _old_port = _handler.port
        ' Port 0 lets the operating system pick a free loopback port; the listener is stopped
        ' straight away so the handler's link can bind that port.
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        _handler.port = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        _handler.startLink(False)

        Dim client As New ELVITROClient(New connectiondata("127.0.0.1", _handler.port, Encoding.UTF8))
        client.connect()
        _transyt = New CytaFenManager("TRANSYT", "AIMSUN", 3)
        ' With the message event off, replies stay in received_buffer, where Reply polls for them.
        _transyt.use_message_event = False
        _transyt.Manage(client)
        ' Reaching the connected status drops authentication, so wait for it before starting.
        Dim wait = Stopwatch.StartNew
        ' Gives up after 5 s; if the link never connects, the tests fail later on their first
        ' reply.
        Do Until _handler.status.StartsWith("Link: Connected") OrElse wait.ElapsedMilliseconds > 5000
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes the client manager first, then stops the handler's link, then restores the port.
        _transyt.close()
        _handler.stopLink()
        _handler.port = _old_port
    End Sub

    Private Sub Ask(action As String)
        Dim message As New XmlDocument
        ' Requests reach the handler directly with sequence number and time 0; only the replies
        ' travel over the socket.
        message.LoadXml(String.Format("<TRANSYT sequencenumber='0' time='0'>{0}</TRANSYT>", action))
        _handler.processMessage_FromQT(message)
    End Sub

    ''' <summary>
    ''' The next message the simulator side sent: its Action or Error element.
    ''' </summary>
    Private Function Reply() As XmlElement
        ' Static keeps its value across calls on this instance, so messages drained together in
        ' one batch are returned one per call.
        Static waiting As New Queue(Of XmlDocument)
        Dim wait = Stopwatch.StartNew
        Do While waiting.Count = 0
            ' Fails after 5 s. A request that gets no reply therefore shows up only as the next
            ' Reply returning the later message.
            Assert.True(wait.ElapsedMilliseconds < 5000, "no reply")
            For Each message In _transyt.received_buffer.getAndClear()
                waiting.Enqueue(message)
            Next
            Threading.Thread.Sleep(10)
        Loop
        ' The root element wraps the Action or Error element that is returned.
        Return CType(waiting.Dequeue.DocumentElement.FirstChild, XmlElement)
    End Function

    ''' <summary>
    ''' Encrypts an AUTH body with a random SALT and sends it as the action text. It checks that the
    ''' reply has the same action name and that its decrypted DstTRANSYT echoes src_transyt. It
    ''' returns the decrypted root so the caller can read SrcAimsun.
    ''' </summary>
    Private Function AuthStep(name As String, src_transyt As String, dst_aimsun As String, Optional version As String = "15.5.0.0") As XmlNode
        Dim auth = Authentication.encypt_string(Key, IV, String.Format("<AUTH><SrcTRANSYT>{0}</SrcTRANSYT><DstAimsun>{1}</DstAimsun><SALT>{2}</SALT></AUTH>", src_transyt, dst_aimsun, Authentication.generateRandomString))
        Ask(String.Format("<Action name='{0}' version='{1}'>{2}</Action>", name, version, auth))
        Dim answer = Reply()
        Assert.Equal(name, answer.GetAttribute("name"))
        Dim root = Authentication.decypt_xnode(Key, IV, answer.InnerText)
        Assert.Equal(src_transyt, root.SelectSingleNode("AUTH/DstTRANSYT").InnerText)
        Return root
    End Function

    Private Sub Authenticate()
        Dim src_transyt = Authentication.generateRandomString
        ' Step one returns the handler's own random string. Step two must echo that string, and
        ' the handler must send the same string back.
        Dim dst_aimsun = AuthStep("AUTHENTICATE_L1", src_transyt, "").SelectSingleNode("AUTH/SrcAimsun").InnerText
        Assert.Equal(dst_aimsun, AuthStep("AUTHENTICATE_L2", src_transyt, dst_aimsun).SelectSingleNode("AUTH/SrcAimsun").InnerText)
    End Sub

    <Fact>
    Public Sub Requests_AreRefusedUntilBothAuthenticationStepsPass()
        ' Unauthenticated: a request gets no reply and reaches no host member.
        Ask("<Action name='HANDSHAKE'/>")
        Dim src_transyt = Authentication.generateRandomString
        ' Only step one is taken, so the handler is left partly authenticated.
        AuthStep("AUTHENTICATE_L1", src_transyt, "")
        ' Step two with a wrong echo of the simulator's string fails.
        Assert.Throws(Of Exception)(Sub() AuthStep("AUTHENTICATE_L2", src_transyt, "forged"))
        ' If this request were answered, the Reply inside the next AuthStep would read the
        ' handshake instead, and its name check would fail.
        Ask("<Action name='HANDSHAKE'/>")
        ' A refused TRANSYT version revokes authentication after step two.
        _handler.permitted = False
        Dim dst_aimsun = AuthStep("AUTHENTICATE_L1", src_transyt, "").SelectSingleNode("AUTH/SrcAimsun").InnerText
        ' The step itself is still answered; the version refusal follows as a separate error
        ' message.
        AuthStep("AUTHENTICATE_L2", src_transyt, dst_aimsun, "14.1.0.0")
        Assert.Equal("ERROR: Incompatible TRANSYT Version 14.1.0.0", Reply().GetAttribute("message"))
        Ask("<Action name='HANDSHAKE'/>")
        Assert.Empty(_handler.calls)

        _handler.permitted = True
        ' With the version permitted again, both steps are run from the start before a handshake
        ' is answered.
        Authenticate()
        Ask("<Action name='HANDSHAKE'/>")
        Assert.Equal("HANDSHAKE", Reply().GetAttribute("name"))
    End Sub

    <Fact>
    Public Sub Queries_AreAnsweredInTheFormTheTransytSideReads()
        Authenticate()

        Ask("<Action name='HANDSHAKE'/>")
        ' ConvertFromXML reads the reply the same way the client side would.
        Dim handshake = TRANSYT_Aimsun_Handshake.ConvertFromXML(Reply())
        Assert.Equal("7 AM peak", handshake.experiments(0).id & " " & handshake.experiments(0).name)
        Assert.Equal("5 Peak 90,60", handshake.controlplans(0).id & " " & handshake.controlplans(0).name & " " & String.Join(",", handshake.controlplans(0).cycletimes))

        Ask("<Action name='WSIGNALS' controlplan_id='5' cycletime='60' use_sg_names='true'/>")
        Dim answer = Reply()
        ' The signals are serialised again from what was read, so the round trip has to keep every
        ' group, green period and head.
        Assert.Equal(TRANSYT_Aimsun_Signals.ConvertToXML(Signals(5, 60)), TRANSYT_Aimsun_Signals.ConvertToXML(TRANSYT_Aimsun_Signals.ConvertFromXML(answer)))
        Assert.Equal("signals 5 60 True", _handler.calls.Last)

        Ask("<Action name='WLINKS'/>")
        Dim road = TRANSYT_Aimsun_Overlay.ConvertFromXML(Reply()).roads.Single
        Assert.Equal("7.5: 1.5 2, -3 4.25", road.width & ": " & String.Join(", ", road.points.Select(Function(p) p.x & " " & p.y)))

        Ask("<Action name='WRESULTS' experiment_id='7'/>")
        Dim result = TRANSYT_Aimsun_Results.ConvertFromXML(Reply()).results.Single
        Assert.Equal("Replication 7 SRC Delay|Delay (s/veh)|12.25", String.Join("|", result.name, result.display_name, result.value))
    End Sub

    <Fact>
    Public Sub Signals_WithAmpersandOrBracketInTheirNamesReadBack()
        ' Both & and < must be escaped in XML. This round trip goes through LoadXml without any
        ' handler, so it tests only ConvertToXML and ConvertFromXML.
        Dim groups As New List(Of TRANSYT_Aimsun_SignalGroup) From {
            New TRANSYT_Aimsun_SignalGroup("1", "Main & Side", New List(Of TRANSYT_Aimsun_GreenPeriod) From {New TRANSYT_Aimsun_GreenPeriod(0, 40)}, New List(Of TRANSYT_Aimsun_SignalHead))}
        Dim xml As New XmlDocument
        xml.LoadXml(TRANSYT_Aimsun_Signals.ConvertToXML(New TRANSYT_Aimsun_Signals(5, 60, New List(Of TRANSYT_Aimsun_Node) From {New TRANSYT_Aimsun_Node(101, "High St & <A1>", groups)})))
        Dim node = TRANSYT_Aimsun_Signals.ConvertFromXML(xml).nodes.Single
        Assert.Equal("High St & <A1>|Main & Side", node.name & "|" & node.signal_groups.Single.name)
    End Sub

    <Fact>
    Public Sub Commands_ReachTheHostAndAreAcknowledged()
        Authenticate()

        Ask("<Action name='RUN' experiment_id='7'/>")
        Assert.Equal("RUN", Reply().GetAttribute("name"))
        ' Seed and resolution select the seeded run, as TRANSYT sends it.
        Ask("<Action name='RUN' seed = '42' experiment_id='7' resolution='0.8' visualisation='true'/>")
        Assert.Equal("RUN", Reply().GetAttribute("name"))

        Ask(String.Format("<Action name='UPDATE_SIGNALS' use_sg_names='false'>{0}</Action>", TRANSYT_Aimsun_Signals.ConvertToXML(Signals(5, 80))))
        Assert.Equal("UPDATE_SIGNALS", Reply().GetAttribute("name"))
        ' The order matters: the plain run, then the seeded run, then the update.
        Assert.Equal({"run 7", "run 7 42 0.8 True", "update False"}, _handler.calls)
        Assert.Equal(TRANSYT_Aimsun_Signals.ConvertToXML(Signals(5, 80)), TRANSYT_Aimsun_Signals.ConvertToXML(_handler.updated))
        ' The phases are derived again from the green periods sent: 0 [1], 40 [], 46 [2], 84 [].
        Assert.Equal("0:1 40: 46:2 84:", String.Join(" ", _handler.updated.nodes(0).phases.Select(Function(p) p.from & ":" & String.Join(",", p.signal_groups.Select(Function(g) g.id)))))
    End Sub

    <Fact>
    Public Sub BadRequests_AreReportedAsErrors()
        Authenticate()

        ' cycletime is missing, so the request fails before any signals are built.
        Ask("<Action name='WSIGNALS' controlplan_id='5' use_sg_names='true'/>")
        Assert.StartsWith("ERROR: Failed to get signals.", Reply().GetAttribute("message"))
        Ask("<Action name='WRESULTS' experiment_id='8'/>")
        Assert.Equal("ERROR: Failed to get results. Message no such experiment", Reply().GetAttribute("message"))
        ' "maybe" is not a boolean, so the request is refused before update_signals is reached.
        Ask(String.Format("<Action name='UPDATE_SIGNALS' use_sg_names='maybe'>{0}</Action>", TRANSYT_Aimsun_Signals.ConvertToXML(Signals(5, 80))))
        Assert.StartsWith("ERROR: Failed to update signals.", Reply().GetAttribute("message"))
        Assert.Null(_handler.updated)

        ' Unknown actions and messages without an action are logged and get no reply.
        Ask("<Action name='REWIND'/>")
        Ask("<Other/>")
        ' This is the only reply expected here, which shows that neither of the two requests
        ' before it got one.
        Ask("<Action name='HANDSHAKE'/>")
        Assert.Equal("HANDSHAKE", Reply().GetAttribute("name"))
        Assert.Contains(_handler.log, Function(line) line.EndsWith("ERROR: Received: Unknown Message REWIND"))
    End Sub
End Class
