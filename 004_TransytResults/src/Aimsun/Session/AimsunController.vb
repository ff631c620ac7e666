' Drives an Aimsun simulation over a TCP link. It connects and authenticates, pushes signal
' timings, runs seeded simulations and folds the returned results into a weighted performance
' index stored in the TRANSYT data. Each exchange is an XML Action sent by SendMessage;
' ReceiveMessage then polls for an Action of the same name within a timeout given in minutes.
' TCPHandle is the one shared connection, and it is dropped on a timeout, a lost connection or a
' status change, after which every send throws until ConnectToAimsun runs again. Callers must
' connect first and set the experiment, the control plan and the selected node ids before running
' or exchanging signals.
Imports GARMEVEL
Imports System.Xml
Imports System.Xml.Serialization
Imports CytaFen
Imports System.IO
Imports System.Text
Imports TRANSYTDataModel.TRANSYTData
Imports TransytResults
Imports SignalControl
Imports App.Serialization

Namespace Aimsun.Session
Public Class AimsunController

    ''' <summary>
    ''' Its id is sent with every RUN and WRESULTS request, so it must be set before RunSimulation,
    ''' Discover, RunVisualised or GetResults is called.
    ''' </summary>
    Public transyt_Aimsun_Experiment As TRANSYT_Aimsun_Experiment
    ''' <summary>
    ''' Its id is sent with UPDATE_SIGNALS and WSIGNALS and picks the plan in GetSelectedSignals;
    ''' GetAllControlPlanSignals overwrites it temporarily while reading each plan.
    ''' </summary>
    Public transyt_Aimsun_ControlPlan As TRANSYT_Aimsun_ControlPlan
    ''' <summary>
    ''' Sent as the use_sg_names attribute on both UPDATE_SIGNALS and WSIGNALS, so reads and writes
    ''' of signals use the same naming choice.
    ''' </summary>
    Public _useSignalGroupNames As Boolean = False
    ''' <summary>
    ''' Filters which controllers are sent in BuildAndSendSignals and which nodes are kept in
    ''' GetSelectedSignals; it must be non-null before either is called.
    ''' </summary>
    Public _selectedNodeIds As List(Of Integer)

    ''' <summary>
    ''' WithEvents lets transyt_status_changed react to StatusChanged, and assigning Nothing also
    ''' detaches that handler.
    ''' </summary>
    Private WithEvents TCPHandle As ELVITROProductLink.CytaFenManager

    Public Sub Disconnect()
        ' Closing and then dropping the handle makes Connected false, so later sends throw until
        ' ConnectToAimsun is called again.
        If Not TCPHandle Is Nothing Then
            TCPHandle.close()
            TCPHandle = Nothing
        End If
    End Sub

    Public Sub OnDataLoaded(TD As TRANSYTDATA)
    End Sub

    Public Function ValidateConnection(TD As TRANSYTDATA) As List(Of String)
        Dim retlist As New List(Of String)

        ' A handle that still exists but is no longer connected is closed and dropped first, so
        ' the Connected test below reports it as lost.
        If Not TCPHandle Is Nothing Then
            If TCPHandle.status <> ELVITROProductLink.connection_status.connected Then
                TCPHandle.close()
                TCPHandle = Nothing
            End If
        End If

        If Not Connected Then
            retlist.Add(Localisation.Translator.Translate("Error, Connection to Aimsun lost."))
        End If

        Return retlist
    End Function

    ''' <summary>
    ''' Groups the plan's controller streams by cycle time and sends one UPDATE_SIGNALS message per
    ''' cycle time that has at least one selected controller. For example, streams with cycle times
    ''' 90, 90 and 120 give two messages, one holding both 90-second controllers and one holding the
    ''' 120-second controller.
    ''' </summary>
    Public Sub BuildAndSendSignals(CP As SignalPlan)
        'Timings should only ever be changed at the Control plan level.
        'So, for each of the signal controller streams (node) in aimsun.
        'Pair them with the node in TRANSYT

        'Translate SG streams from transyt into cycle times and start times.

        Dim post_nodes As New List(Of Integer)



        ' Collects the distinct cycle times in first-seen order; the list is named for nodes but
        ' holds cycle time values.
        For Each Stream In CP.ControllerStreams.Values

            If post_nodes.Contains(Stream.CycleTime) = False Then
                post_nodes.Add(Stream.CycleTime)
            End If
        Next

        For Each post_node In post_nodes
            Dim nodes As New List(Of TRANSYT_Aimsun_Node)

            For Each Controller In CP.ControllerStreams.Values.Where(Function(nd) nd.CycleTime = post_node)

                ' Controllers whose Id is not in _selectedNodeIds are left out entirely, so Aimsun
                ' keeps its current timings for them.
                If Me._selectedNodeIds.Contains(CInt(Controller.Id)) Then
                    Dim sgs As New List(Of TRANSYT_Aimsun_SignalGroup)

                    For Each SG In Controller.Phases.Values
                        Dim greenperiods As New List(Of TRANSYT_Aimsun_GreenPeriod)
                        For Each gp In SG.GreenPeriods
                            ' Each green period is sent with its actual start and end times.
                            greenperiods.Add(New TRANSYT_Aimsun_GreenPeriod(gp.ActualStartTime, gp.ActualEndTime))
                        Next
                        ' Signal groups are sent with an empty name and no signal heads; only the
                        ' id and the green periods carry timing.
                        sgs.Add(New TRANSYT_Aimsun_SignalGroup(SG.Id, "", greenperiods, New List(Of TRANSYT_Aimsun_SignalHead)))
                    Next
                    nodes.Add(New TRANSYT_Aimsun_Node(CInt(Controller.Id), "", sgs))
                End If
            Next

            ' Cycle times whose controllers were all unselected send nothing.
            If nodes.Count > 0 Then
                Dim transyt_aimsun_signals As New TRANSYT_Aimsun_Signals(transyt_Aimsun_ControlPlan.id, post_node, nodes) 'For all nodes for the optimised cycletime in transyt...
                SendSignalUpdate(transyt_aimsun_signals)
            End If
        Next

    End Sub

    Public Sub SendSignalUpdate(s As TRANSYT_Aimsun_Signals)
        ' The signals XML is wrapped in an UPDATE_SIGNALS action, and the call then waits up to
        ' half a minute for the matching reply.
        SendMessage(String.Format("<Action name='UPDATE_SIGNALS' use_sg_names='{0}'>{1}</Action>", XmlHelpers.UtilXmlIO.WriteBoolean(_useSignalGroupNames), TRANSYT_Aimsun_Signals.ConvertToXML(s)))
        ReceiveMessage("UPDATE_SIGNALS", 0.5)
        Return
    End Sub

    ''' <summary>
    ''' Runs one simulation per seed and returns the mean total PI. Results are blanked first, so
    ''' each seed appends its rounded values in turn. Two seeds giving PIs of 100 and 120 return
    ''' 110.
    ''' </summary>
    Private Function RunAimsunAllSeeds(TD As TRANSYTDATA, useZeroCheck As Boolean) As Double
        Dim aSeeds As New List(Of Integer)

        For Each seed In TD.Network.NetworkOptions.TrafficOptions.AIMSUN.RunSettings.Seeds.ValueCsv

            ' Seed entries that CInt cannot convert are skipped silently, so a list such as 1, 2
            ' and x runs seeds 1 and 2 only.
            Try
                aSeeds.Add(CInt(seed))
            Catch

            End Try

        Next

        ' Blanking must happen before the loop, because ProcessResult appends each seed's value to
        ' the text already held in a result.
        ClearResults(TD)

        Dim performance_index As Double = 0


        For Each seed In aSeeds

            ' The third argument False makes every seed write its values; the caller's flag
            ' becomes the fourth argument, which enables the zero-PI timing check.
            performance_index += RunAimsun(TD, seed, False, useZeroCheck)

        Next
        ' With no convertible seeds, the count is zero and the Double division 0/0 yields NaN.
        performance_index /= aSeeds.Count
        Return performance_index 'Average of performance indices from all seeds
    End Function

    Public Function RunSimulation(TD As TRANSYTDATA, useZeroCheck As Boolean) As Double
        Return RunAimsunAllSeeds(TD, useZeroCheck)
    End Function


#Region "TD Links"

    ''' <summary>
    ''' Holds one returned result; Name is the trimmed display name, while the dictionary key
    ''' holding the entry is the trimmed raw name.
    ''' </summary>
    Private Class ResultEntry
        Public ReadOnly Property Name As String
        Public ReadOnly Property value As Double

        Public Sub New(name_in As String, value_in As Double)
            Name = name_in
            value = value_in
        End Sub
    End Class
#End Region

    Public Sub RunVisualised(TD As TRANSYTDATA)
        ' Makes the same call as Discover: seed 42 with the third argument True, so values are not
        ' written, and the zero-PI check is off.
        RunAimsun(TD, 42, True, False)
    End Sub

    ''' <summary>
    ''' Runs seed 42 once to list every result Aimsun returns: results not yet in the collections are
    ''' added with a multiplier of 0, and no values are written.
    ''' </summary>
    Public Sub Discover(TD As TRANSYTDATA)
        RunAimsun(TD, 42, True, False)
    End Sub

    ''' <summary>
    ''' Empties the displayed value of every item in the five result collections, so the next run's
    ''' " : " appending starts from blank text.
    ''' </summary>
    Private Sub ClearResults(TD As TRANSYTDATA)
        'Clear Available Results...
        Dim RunSettings = TD.Network.NetworkOptions.TrafficOptions.AIMSUN.RunSettings
        For Each Result In RunSettings.AResults.ADelayResults.ResultItems
            DirectCast(Result, IResultItemBasic).Result.Value = ""
        Next
        For Each Result In RunSettings.AResults.AJourneyTimeResults.ResultItems
            DirectCast(Result, IResultItemBasic).Result.Value = ""
        Next
        For Each Result In RunSettings.AResults.ANetworkResults.ResultItems
            DirectCast(Result, IResultItemBasic).Result.Value = ""
        Next
        For Each Result In RunSettings.AResults.AOtherResults.ResultItems
            DirectCast(Result, IResultItemBasic).Result.Value = ""
        Next
        For Each Result In RunSettings.AResults.AQueueResults.ResultItems
            DirectCast(Result, IResultItemBasic).Result.Value = ""
        Next
    End Sub

    ''' <summary>
    ''' Chooses the keyword filter from the collection's schema name, then scores the filtered
    ''' results against that collection's items. Any other schema name throws.
    ''' </summary>
    Private Function ProcessResult(results As IDictionary(Of String, ResultEntry), component As IResultItemCollection, useZeroCheck As Boolean) As Double
        Dim mct As Dictionary(Of String, ResultEntry) = Nothing

        Select Case component.Schema.Name
            Case "ANetworkResults"
                mct = GetAvaiableResults_Network(results, useZeroCheck)
            Case "AJourneyTimeResults"
                mct = GetAvaiableResults_JourneyTime(results, useZeroCheck)
            Case "AQueueResults"
                mct = GetAvaiableResults_Queue(results, useZeroCheck)
            Case "ADelayResults"
                mct = GetAvaiableResults_Delay(results, useZeroCheck)
            Case "AOtherResults"
                mct = GetAvaiableResults_Other(results, useZeroCheck)
            Case Else
                Throw New NotImplementedException("Unknown Results Items")
        End Select

        Return ProcessResult(component, mct, useZeroCheck)
    End Function


    ''' <summary>
    ''' Each returned entry whose display name matches an item in the collection adds multiplier
    ''' times value to the PI. For example, a multiplier of 2 and a value of 10.5 add 21. Unmatched
    ''' entries become new items with multiplier 0, so they show up for the user without changing
    ''' the PI.
    ''' </summary>
    Private Function ProcessResult(component As IResultItemCollection, retcomps As Dictionary(Of String, ResultEntry), useZeroCheck As Boolean) As Double

        Dim underlying_pi As Double = 0
        'check names that were needed line up with names provided and sum.
        Dim needed_items As New Dictionary(Of String, IResultItemBasic)
        ' Items are keyed by name; when two items share a name, only the first is scored.
        For Each c In component.ResultItem 'Frozen into list so typed data...
            If Not needed_items.ContainsKey(c.Name.Value) Then needed_items.Add(c.Name.Value, c)
        Next

        Dim remaining_delay As Integer = needed_items.Count
        For Each r In retcomps.Values
            If needed_items.ContainsKey(r.Name) Then
                'get item
                Dim fitem = needed_items(r.Name)
                Dim n = r.Name
                ' Removing the matched item means a second entry with the same display name goes
                ' to the unmatched branch instead of being scored again.
                needed_items.Remove(r.Name)
                underlying_pi += (fitem.Multiplier.Value * r.value)
                If Not useZeroCheck Then
                    ' Values from successive seeds are joined with " : ", so three seeds read like
                    ' 12.35 : 11.8 : 12.1.
                    If fitem.Result.Value.Length > 0 Then
                        fitem.Result.Value += " : "
                    End If
                    ' The stored text is rounded to two decimals, but the PI above uses the
                    ' unrounded value.
                    fitem.Result.Value &= Math.Round(r.value, 2)
                End If
            Else
                ' A zero multiplier makes the new item contribute nothing to the PI until the user
                ' sets a weight.
                Dim multi = 0.0
                Dim nitem As IResultItemBasic = Nothing
                nitem = AddResultItem(component, nitem)
                nitem.Name.Value = r.Name
                nitem.Multiplier.Value = multi
                needed_items.Add(r.Name, nitem)
            End If
        Next
        Return underlying_pi
    End Function

    ''' <summary>
    ''' Creates an item whose concrete type matches the collection's type when none is passed, and
    ''' appends it to that collection. Its only caller passes Nothing, so a new item is always
    ''' created. Collection types outside the five listed throw.
    ''' </summary>
    Private Function AddResultItem(parent As IResultItemCollection, component As IResultItemBasic) As IResultItemBasic

        If TypeOf parent Is AimsunNetworkResults Then 'ANetworkResults
            Dim ptyped As AimsunNetworkResults = parent
            If component Is Nothing Then component = New AimsunNetworkResultItem(parent)
            ptyped.ResultItems.Add(component)
        ElseIf TypeOf parent Is AimsunQueueResults Then 'AQueueResults
            Dim ptyped As AimsunQueueResults = parent
            If component Is Nothing Then component = New AimsunQueueResultItem(parent)
            ptyped.ResultItems.Add(component)
        ElseIf TypeOf parent Is AimsunDelayResults Then 'ADelayResults
            Dim ptyped As AimsunDelayResults = parent
            If component Is Nothing Then component = New AimsunDelayResultItem(parent)
            ptyped.ResultItems.Add(component)
        ElseIf TypeOf parent Is OtherResults Then 'AOtherResults
            Dim ptyped As OtherResults = parent
            If component Is Nothing Then component = New AimsunOtherResultItem(parent)
            ptyped.ResultItems.Add(component)
        ElseIf TypeOf parent Is AimsunJourneyTimeResults Then 'AJourneyTimeResults
            Dim ptyped As AimsunJourneyTimeResults = parent
            If component Is Nothing Then component = New AimsunJourneyTimeResultItem(parent)
            ptyped.ResultItems.Add(component)
        Else
            Throw New NotImplementedException("Aimsun -Transyt :Type not found.")
        End If
        Return component
    End Function

    ''' <summary>
    ''' Tries RunSimulationOnce up to 11 times, sleeping one second after each failure, then throws
    ''' a ModelException carrying the last error message. Once a timeout or lost connection has
    ''' dropped the handle, the remaining attempts fail at once in SendMessage.
    ''' </summary>
    Private Sub run_aimsun(resolution As Double, seed As Integer, visualisation As Boolean)

        Dim exceptionstring As String = ""
        Dim counter = 0

        While True
            Try
                RunSimulationOnce(resolution, seed, visualisation)
                Return
            Catch ex As Exception
                System.Threading.Thread.Sleep(1000)
                exceptionstring = ex.Message
            End Try
            counter += 1
            ' The counter is checked after incrementing, so the loop exits after the eleventh
            ' failure.
            If counter > 10 Then Exit While
        End While

        Throw New ModelException(String.Format("Aimsun Link Failure occured while attempting to run Aimsun.{0}(Ensure Aimsun is still running and connected to TRANSYT){1}{2}", vbCrLf, vbCrLf & vbCrLf, exceptionstring))

    End Sub

    ''' <summary>
    ''' Runs one seed, then scores all returned results against the five collections and returns
    ''' their summed PI. The third argument stops values from being written when True. The fourth
    ''' enables a check that throws when an unwritten-mode-off run gives zero PI in under two
    ''' seconds.
    ''' </summary>
    Private Function RunAimsun(TD As TRANSYTDATA, seed As Integer, useZeroCheck As Boolean, addPi1Result As Boolean) As Double
        Dim RunSettings = TD.Network.NetworkOptions.TrafficOptions.AIMSUN.RunSettings

        Dim resolution = RunSettings.Resolution.Value
        Dim visualisation = RunSettings.Visualisation.Value

        Dim resultsaimanetwork = RunSettings.AResults.ANetworkResults
        Dim resultsaimajourneytime = RunSettings.AResults.AJourneyTimeResults
        Dim resultsaimaqueues = RunSettings.AResults.AQueueResults
        Dim resultsaimadelay = RunSettings.AResults.ADelayResults
        Dim resultsaimaother = RunSettings.AResults.AOtherResults

        ' The stopwatch times only the simulation call, which is the duration the zero-PI check
        ' compares against two seconds.
        Dim sw_aimsun As New Stopwatch()
        sw_aimsun.Start()

        run_aimsun(resolution, seed, visualisation)

        sw_aimsun.Stop()

        'ALL Results executed by Aimsun are returned so that only required...
        Dim results = get_available_results_aimsun()


        Dim total_pi As Double = 0
        ' The Other collection's filter passes every result, so a result matched in another
        ' collection is also offered here; with non-zero multipliers in both places, it counts
        ' twice.
        total_pi += ProcessResult(results, resultsaimaother, useZeroCheck)
        total_pi += ProcessResult(results, resultsaimanetwork, useZeroCheck)
        total_pi += ProcessResult(results, resultsaimajourneytime, useZeroCheck)
        total_pi += ProcessResult(results, resultsaimaqueues, useZeroCheck)
        total_pi += ProcessResult(results, resultsaimadelay, useZeroCheck)

        If addPi1Result Then
            ' A zero PI from a run this short is treated as a network failure rather than a real
            ' result; in the mode that does not write values, the check is skipped.
            If (useZeroCheck = False And total_pi = 0 And sw_aimsun.Elapsed.TotalSeconds < 2) Then
                Throw New Exception(String.Format("The Aimsun run resulted in zero PI and took less than 2 seconds.{0}This is usually an indication of an error in the network.{1}Please check that the Aimsun file is complete and can be run in Aimsun.  (This error may also occur if you use a very short modelled time period.){0}{0}Confirm this Aimsun file runs on its own.", vbCrLf, vbCrLf, vbCrLf))
            End If
        End If

        Return total_pi
    End Function

    Public Function GetResults() As TRANSYT_Aimsun_Results
        ' Requests the results for the current experiment and waits up to two minutes for the
        ' WRESULTS reply.
        SendMessage(String.Format("<Action name='WRESULTS' experiment_id='{0}'/>", transyt_Aimsun_Experiment.id))
        Dim xresults = ReceiveMessage("WRESULTS", 2)
        Dim results = TRANSYT_Aimsun_Results.ConvertFromXML(xresults)
        Return results
    End Function

    ''' <summary>
    ''' Builds a dictionary keyed by trimmed result name. Results with a blank name or display name
    ''' are dropped, and a repeated trimmed name makes Add throw.
    ''' </summary>
    Private Function get_available_results_aimsun() As Dictionary(Of String, ResultEntry)
        Dim results = GetResults()
        Dim clistretrieved As New Dictionary(Of String, ResultEntry)

        For Each res In results.results
            If res.name.Trim <> "" And res.display_name.Trim <> "" Then clistretrieved.Add(res.name.Trim, New ResultEntry(res.display_name.Trim, res.value))
        Next

        Return clistretrieved
    End Function

    ''' <summary>
    ''' A null search list returns the input unchanged. Otherwise a key is kept when its lowercase
    ''' form contains any search term and its original-case form contains both Replication and SRC.
    ''' For example, a key containing Replication, SRC and Delay passes the delay filter.
    ''' </summary>
    Private Function ContainsValue(netOut As IDictionary(Of String, ResultEntry), search As String()) As Dictionary(Of String, ResultEntry)
        If search Is Nothing Then
            Return netOut
        End If

        Dim retdict As New Dictionary(Of String, ResultEntry)
        For Each si In netOut
            Dim subString As String = si.Key
            For Each s In search
                Dim test = subString.ToLower.Contains(s)
                ' Replication and SRC are matched with their case as written, unlike the search
                ' terms, which are matched against the lowercased key.
                test = test And subString.Contains("Replication") And subString.Contains("SRC")
                If test Then
                    retdict.Add(si.Key, si.Value)
                End If
            Next
        Next
        Return retdict
    End Function

    Private Function GetAvaiableResults_JourneyTime(Netout As IDictionary(Of String, ResultEntry), useZeroCheck As Boolean) As Dictionary(Of String, ResultEntry)
        Dim search() As String = {"travel time", "traveltime"}
        Return ContainsValue(Netout, search)
    End Function

    Private Function GetAvaiableResults_Network(Netout As IDictionary(Of String, ResultEntry), useZeroCheck As Boolean) As Dictionary(Of String, ResultEntry)
        Dim search() As String = {"flow", "fuel", "speed", "travelleddistance"} 'speed is an average speed
        Return ContainsValue(Netout, search)
    End Function

    Private Function GetAvaiableResults_Delay(Netout As IDictionary(Of String, ResultEntry), useZeroCheck As Boolean) As Dictionary(Of String, ResultEntry)
        Dim search() As String = {"stop", "delay"}
        Return ContainsValue(Netout, search)
    End Function

    Private Function GetAvaiableResults_Queue(Netout As IDictionary(Of String, ResultEntry), useZeroCheck As Boolean) As Dictionary(Of String, ResultEntry)
        Dim search() As String = {"queue"}
        Return ContainsValue(Netout, search)
    End Function

    Private Function GetAvaiableResults_Other(Netout As IDictionary(Of String, ResultEntry), useZeroCheck As Boolean) As Dictionary(Of String, ResultEntry)
        ' A null search list makes ContainsValue return every result without the Replication and
        ' SRC test.
        Dim search() As String = Nothing 'everything
        Return ContainsValue(Netout, search)
    End Function

#Region "Transyt Aimsun Link Methods"

    ''' <summary>
    ''' Unlike the Connected property, this also requires the handle to report a connected status.
    ''' </summary>
    Public Function IsLinkActive() As Boolean
        If TCPHandle Is Nothing Then
            Return False
        Else
            If TCPHandle.status = ELVITROProductLink.connection_status.connected Then
                Return True
            Else
                Return False
            End If

        End If
    End Function

    Public Sub ConnectToAimsun(IP As String, port As String)
        Try
            ' The client is built with UTF-8 encoding and connected before it is handed to the
            ' manager.
            Dim newTCPClient = New ELVITROProductLink.ELVITROClient(New ELVITROProductLink.connectiondata("127.0.0.1", port, Encoding.UTF8))
            newTCPClient.connect()
            TCPHandle = New ELVITROProductLink.CytaFenManager("TRANSYT", "AIMSUN", 3)
            ' With message events off, replies are read by ReceiveMessage polling received_buffer.
            TCPHandle.use_message_event = False
            TCPHandle.Manage(newTCPClient)

        Catch
            ' Any failure while connecting is replaced by this port-specific message; Authenticate
            ' runs outside the Try, so its errors propagate unchanged.
            Throw New Exception(String.Format("Error connecting to Aimsun on port {0}.  Please ensure that a licensed Aimsun is installed on this PC, that your key/dongle is inserted if necessary and that the Aimsun Link is activated on this port.  Please consult your Aimsun User Guide for more details.", port))
        End Try
        Authenticate()
    End Sub

    ''' <summary>
    ''' Performs a two-round exchange using encrypted AUTH documents. Round one sends a random token
    ''' with an empty DstAimsun, and Aimsun must echo the token back as DstTRANSYT. Round two
    ''' returns Aimsun's own SrcAimsun along with a version attribute, and the reply must echo both
    ''' values. Any mismatch throws.
    ''' </summary>
    Public Sub Authenticate()
        'prep initial/ run random process similar to crc
        Dim SrcTRANSYT As String = Authentication.generateRandomString
        ' Starts empty because Aimsun's identifier is only known from the first reply.
        Dim DstAimsun As String = ""

        ' A fresh random SALT is generated for each message, so two messages built from the same
        ' tokens still differ.
        Dim strtosend = String.Format("<AUTH><SrcTRANSYT>{0}</SrcTRANSYT><DstAimsun>{1}</DstAimsun><SALT>{2}</SALT></AUTH>", SrcTRANSYT, DstAimsun, Authentication.generateRandomString)

        strtosend = Authentication.encypt_string("AUTH_KEY_PLACEHOLDER", "AUTH_IV_PLACEHOLDER", strtosend)

        SendMessage(String.Format("<Action name='AUTHENTICATE_L1'>{0}</Action>", strtosend))

        Dim return_message = ReceiveMessage("AUTHENTICATE_L1", 0.5)
        Dim xreturn_message = Authentication.decypt_xnode("AUTH_KEY_PLACEHOLDER", "AUTH_IV_PLACEHOLDER", return_message.InnerText)

        ' The reply is accepted only if it carries back the token generated above.
        If SrcTRANSYT <> xreturn_message.SelectSingleNode("AUTH/DstTRANSYT").InnerText Then Throw New Exception("Failed Authentication!")

        ' The identifier captured here is sent back in round two and must be echoed unchanged.
        DstAimsun = xreturn_message.SelectSingleNode("AUTH/SrcAimsun").InnerText
        strtosend = String.Format("<AUTH><SrcTRANSYT>{0}</SrcTRANSYT><DstAimsun>{1}</DstAimsun><SALT>{2}</SALT></AUTH>", SrcTRANSYT, DstAimsun, Authentication.generateRandomString)

        strtosend = Authentication.encypt_string("AUTH_KEY_PLACEHOLDER", "AUTH_IV_PLACEHOLDER", strtosend)

        SendMessage(String.Format("<Action name='AUTHENTICATE_L2' version='{1}'>{0}</Action>", strtosend, "15.5.0.0"))

        return_message = ReceiveMessage("AUTHENTICATE_L2", 0.5)
        Dim xreturn_message2 = Authentication.decypt_xnode("AUTH_KEY_PLACEHOLDER", "AUTH_IV_PLACEHOLDER", return_message.InnerText)

        If SrcTRANSYT <> xreturn_message2.SelectSingleNode("AUTH/DstTRANSYT").InnerText Then Throw New Exception("Failed Authentication!")

        If DstAimsun <> xreturn_message2.SelectSingleNode("AUTH/SrcAimsun").InnerText Then Throw New Exception("Failed Authentication!")
    End Sub

    Public Function GetAllControlPlanSignals() As Dictionary(Of Integer, List(Of TRANSYT_Aimsun_Signals))
        ' The current plan is saved so it can be restored after the loop; an exception part way
        ' through leaves the field set to the plan being read.
        Dim cp = transyt_Aimsun_ControlPlan
        Dim controlplans = RequestHandshake()

        Dim ret_signals As New Dictionary(Of Integer, List(Of TRANSYT_Aimsun_Signals))

        For Each controlplan In controlplans.controlplans
            'for each controlplan_id
            transyt_Aimsun_ControlPlan = controlplan

            Dim cpsig As New List(Of TRANSYT_Aimsun_Signals)
            For Each cycletime In controlplan.cycletimes
                Dim signal = get_cycletime_timings(cycletime)
                cpsig.Add(signal)
            Next
            ' Results are keyed by plan id, and a repeated id from the handshake makes Add throw.
            ret_signals.Add(transyt_Aimsun_ControlPlan.id, cpsig)
        Next
        transyt_Aimsun_ControlPlan = cp
        Return ret_signals
    End Function

    Public Function GetSelectedSignals() As List(Of TRANSYT_Aimsun_Signals)

        Dim controlplans = RequestHandshake()
        Dim ret_signals As New List(Of TRANSYT_Aimsun_Signals)

        ' First throws when the handshake lists no plan with the current id.
        Dim cpt = controlplans.controlplans.Where(Function(cnp) cnp.id = transyt_Aimsun_ControlPlan.id).First

        For Each cycletime In cpt.cycletimes

            Dim signal = get_cycletime_timings(cycletime)

            ' The loop runs over a copy, so removing nodes from signal.nodes does not disturb the
            ' enumeration.
            For Each node In New List(Of TRANSYT_Aimsun_Node)(signal.nodes)
                If _selectedNodeIds.Contains(node.id) = False Then
                    signal.nodes.Remove(node)
                End If
            Next

            ret_signals.Add(signal)
        Next
        Return ret_signals
    End Function

    Private Function get_cycletime_timings(cycletime As Integer) As TRANSYT_Aimsun_Signals
        ' Asks for one cycle time's timings in the current plan and waits up to two minutes for
        ' the reply.
        SendMessage(String.Format("<Action name='WSIGNALS' controlplan_id='{0}' cycletime='{1}' use_sg_names='{2}'/>", transyt_Aimsun_ControlPlan.id, cycletime, XmlHelpers.UtilXmlIO.WriteBoolean(_useSignalGroupNames)))
        Dim xresults = ReceiveMessage("WSIGNALS", 2)
        Dim results = TRANSYT_Aimsun_Signals.ConvertFromXML(xresults)
        Return results
    End Function

    Public Function RequestOverlay() As TRANSYT_Aimsun_Overlay
        ' Requests link data and waits up to two minutes for the WLINKS reply.
        SendMessage("<Action name='WLINKS'/>")
        Dim xresults = ReceiveMessage("WLINKS", 2)
        Dim results = TRANSYT_Aimsun_Overlay.ConvertFromXML(xresults)
        Return results
    End Function

    Public Function RequestHandshake() As TRANSYT_Aimsun_Handshake
        ' Lists the available control plans and their cycle times, waiting up to half a minute for
        ' the reply.
        SendMessage("<Action name='HANDSHAKE'/>")
        Dim xresults = ReceiveMessage("HANDSHAKE", 0.5)
        Dim results = TRANSYT_Aimsun_Handshake.ConvertFromXML(xresults)
        Return results
    End Function

    Public Sub RunSimulationOnce(resolution As Double, seed As Integer, visualisation As Boolean)
        ' Pauses half a second before and after each run, and waits up to ten minutes for the RUN
        ' reply.
        System.Threading.Thread.Sleep(500)
        SendMessage(String.Format("<Action name='RUN' seed = '{0}' experiment_id='{1}' resolution='{2}' visualisation='{3}'/>", XmlHelpers.UtilXmlIO.WriteInteger(seed), XmlHelpers.UtilXmlIO.WriteInteger(transyt_Aimsun_Experiment.id), XmlHelpers.UtilXmlIO.WriteDouble(resolution), XmlHelpers.UtilXmlIO.WriteBoolean(visualisation)))
        Dim return_message = ReceiveMessage("RUN", 10)
        System.Threading.Thread.Sleep(500)
    End Sub

    ''' <summary>
    ''' Only tests that a handle exists; status is checked in ValidateConnection, IsLinkActive and
    ''' ReceiveMessage.
    ''' </summary>
    Private ReadOnly Property Connected As Boolean
        Get
            If TCPHandle Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public Sub SendMessage(action_string As String)
        ' A Static local in an instance method is kept per instance, so sequence numbers start at
        ' 0 for each controller. The number is only incremented after send returns.
        Static msgid As Integer = 0
        If Connected = False Then Throw New Exception("Connection to Aimsun Lost.")
        ' Each action is wrapped in a TRANSYT element carrying the sequence number and the current
        ' time in ticks.
        Dim msg = String.Format("<TRANSYT sequencenumber='{0}' time='{1}'>{2}</TRANSYT>", msgid.ToString, DateTime.Now.Ticks.ToString, action_string)
        TCPHandle.send(msg)
        msgid += 1
    End Sub

    ''' <summary>
    ''' Polls every 10 ms and throws on the first Error element it finds. It returns the first
    ''' Action element whose name matches, and throws on a mismatched name. Messages with neither
    ''' element are skipped. A timeout of 0.5 minutes allows 30000 ms.
    ''' </summary>
    Public Function ReceiveMessage(action_name As String, timeoutMinutes As Double) As XmlNode
        Dim checkConnection As New Stopwatch
        Dim timeOut As New Stopwatch
        checkConnection.Start()
        timeOut.Start()
        Do
            System.Threading.Thread.Sleep(10) 'Put in a small pause to allow other processes to execute...
            Dim xmlists = TCPHandle.received_buffer.getAndClear()
            For Each xlist In xmlists 'Returns list of Received Messages from Link Manager.
                Dim Elem = xlist.DocumentElement
                Dim node_error = Elem.SelectSingleNode("Error")
                Dim node_action = Elem.SelectSingleNode("Action")
                If Not node_error Is Nothing Then
                    'is error.
                    Throw New Exception(node_error.Attributes.GetNamedItem("message").Value)
                ElseIf Not node_action Is Nothing Then
                    'is action.
                    'Check the action type is correct and if so return contents.
                    Dim response = node_action.Attributes.GetNamedItem("name").Value
                    If (response <> action_name) Then
                        'Wrong Message Received.
                        Throw New Exception((String.Format("Recieved Invalid Message: {0}", response)))
                    End If
                    Return node_action
                End If
            Next
            ' Every 10 seconds, the link status is checked, so a dropped connection is noticed
            ' before the full timeout runs out.
            If checkConnection.ElapsedMilliseconds > 10000 Then
                If TCPHandle.status = ELVITROProductLink.connection_status.connected Then
                    checkConnection.Restart()
                Else
                    TCPHandle.close()
                    TCPHandle = Nothing
                    Throw New Exception("Connection to Aimsun Lost.")
                End If
            End If
        Loop While timeOut.ElapsedMilliseconds <= timeoutMinutes * 60 * 1000
        ' After a timeout the handle is closed and dropped, so every later SendMessage throws until
        ' ConnectToAimsun is called again.
        TCPHandle.close()
        TCPHandle = Nothing
        Throw New Exception("Time-out waiting for Aimsun.")
    End Function

    'Listen to status changed...
    Private Sub transyt_status_changed(ByVal stat As ELVITROProductLink.connection_status) Handles TCPHandle.StatusChanged
        ' Any status other than connected drops the handle, and the next SendMessage then throws.
        If Not stat = ELVITROProductLink.connection_status.connected Then
            TCPHandle.close()
            TCPHandle = Nothing
        End If
    End Sub

#End Region

End Class
End Namespace
