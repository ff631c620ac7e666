' Links a simulation host to TRANSYT over a local socket connection. startLink opens the
' connection and can launch TRANSYT. The NewMessageList handler only queues incoming XML
' documents; they are handled when processMessages_FromQT is called. Until a two-step encrypted
' exchange succeeds, every incoming action goes to authenticate. After that, processMessage_FromQT
' dispatches each named action to a MustOverride member and replies under the same action name, or
' with an Error element on failure. Link status changes become text for set_status and clear
' authentication when the link drops, and the shared X_ helpers parse and format payload values
' culture-independently.
Imports System.Xml
Imports System.Windows.Forms

Public MustInherit Class AIMSUN_eventhandler
    ''' <summary>
    ''' User-scoped settings that supply the port and the TRANSYT executable path; they are loaded
    ''' (and upgraded if needed) when this handler is constructed.
    ''' </summary>
    Private _settings As New TRANSYT_Aimsun_Settings

    Private _app_name As String = "ELVITRO TRANSYT-Aimsun Link"
    ''' <summary>
    ''' Gate for processMessage_FromQT: while False, every action is treated as an authentication
    ''' step. It becomes True only after a matching AUTHENTICATE_L2 and a permitted version, and is
    ''' reset on disconnect or pending status.
    ''' </summary>
    Private _authenticated As Boolean = False

    ''' <summary>
    ''' Declared WithEvents, so assigning a manager attaches the NewMessageList and StatusChanged
    ''' handlers below, and setting it to Nothing detaches them.
    ''' </summary>
    Private WithEvents CytaFen As CytaFen.ELVITROProductLink.CytaFenManager

    ''' <summary>
    ''' Queue filled by b_newmessage and drained by processMessages_FromQT, so messages are only
    ''' handled when the host calls that method.
    ''' </summary>
    Private _messages As New List(Of Xml.XmlDocument)

    ''' <summary>
    ''' Challenge strings kept between AUTHENTICATE_L1 and AUTHENTICATE_L2: the string received from
    ''' TRANSYT and the random one sent back. They are cleared once L2 succeeds.
    ''' </summary>
    Private _transyt_string As String = ""
    Private _aimsun_string As String = ""


    Public Sub New()
        Dim Version As Version = System.Reflection.Assembly.GetAssembly(GetType(AIMSUN_eventhandler)).GetName().Version
        ' Only the version is placed in the text because the format uses index 1; log_message_tidy
        ' adds the application name in front anyway.
        log_message_tidy(String.Format("Version: {1} present.", _app_name, Version.ToString))
    End Sub

    Public MustOverride Sub run_simulation(ByVal experiment_id As Integer)
    Public MustOverride Sub run_simulation(ByVal experiment_id As Integer, ByVal seed As Integer, ByVal res As Double, ByVal visualisation As Boolean)
    Public MustOverride Function get_handshake() As TRANSYT_Aimsun_Handshake
    Public MustOverride Function get_results(ByVal experiment_id As Integer) As TRANSYT_Aimsun_Results
    Public MustOverride Function get_network_overlay() As TRANSYT_Aimsun_Overlay
    Public MustOverride Sub update_signals(ByVal signals As TRANSYT_Aimsun_Signals, ByVal use_sg_names As Boolean)
    Public MustOverride Sub log_message(ByVal message As String)
    Public MustOverride Function get_signals(ByVal controlplan_id As Integer, cycletime As Integer, ByVal use_sg_names As Boolean) As TRANSYT_Aimsun_Signals
    Public MustOverride Sub set_status(ByVal status As String)

    Public Property port() As Integer
        Get
            Return _settings.Port
        End Get
        Set(ByVal value As Integer)
            ' The old value is captured first so both log lines can report the change. The value
            ' is saved to disk at once, and a failing save is logged rather than raised to the
            ' caller.
            Dim old_port As Integer = _settings.Port
            Try
                _settings.Port = value
                _settings.Save()
                log_message_tidy(String.Format("Port Updated from {0} to {1}", old_port, value))
            Catch ex As Exception
                log_message_tidy(String.Format("Failed to Update Port from {0} to {1}", old_port, value))
            End Try
        End Set
    End Property

    Public Sub displayLinkAlreadyLoaded()
        MsgBox(String.Format("{0} is already loaded - see project overview.", _app_name))
    End Sub

    Public Sub startLink(load_transyt As Boolean)
        ' Only one link may exist at a time; stopLink clears CytaFen so a new one can start.
        If CytaFen IsNot Nothing Then
            MsgBox(String.Format("Error, {0} is already running!", _app_name))
            Exit Sub
        End If

        'create TRANSYT link
        CytaFen = New CytaFen.ELVITROProductLink.CytaFenManager("AIMSUN", "TRANSYT", 3)
        ' The connection always targets the local machine on the configured port with UTF-8 text,
        ' so TRANSYT must listen on the same port.
        Dim srv As New CytaFen.ELVITROProductLink.ELVITROServer(New CytaFen.ELVITROProductLink.connectiondata("127.0.0.1", _settings.Port, System.Text.Encoding.UTF8))
        srv.connect()
        CytaFen.Manage(srv)

        If load_transyt Then
            loadTransyt()
        End If
    End Sub

    Public Sub loadTransyt()
        Dim TRANSYT_exe As String = _settings.TRANSYT_Exe

        Try
            ' TRANSYT is started with a switch asking it to open its side of the link. A missing
            ' or wrong path raises an exception, which is handled in the Catch below.
            System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(TRANSYT_exe) With {.WindowStyle = ProcessWindowStyle.Normal, .Arguments = "/TRANSYT_AIMSUN_LINK=Start"})
            log_message_tidy(String.Format("Starting TRANSYT: {0}", TRANSYT_exe))
        Catch ex As Exception
            If MsgBox(String.Format("Failed to load TRANSYT. Please ensure the path is correct.{0}{0}{1}{0}{0}{2}", vbNewLine, TRANSYT_exe, ex.Message),
                   vbCritical + vbYesNo + vbOKCancel + vbQuestion, "TRANSYT-Aimsun") = vbCancel Then Exit Sub
            ' updateTRANSYTDirectory returns True on every path, including when the dialog is
            ' dismissed, so this line does not stop the retry.
            If updateTRANSYTDirectory() = False Then Exit Sub
            loadTransyt()
        End Try
    End Sub

    Public Function updateTRANSYTDirectory() As Boolean
        ' Create a new input file dialog
        Dim fd As New System.Windows.Forms.OpenFileDialog

        Try

            ' Set the initial directory to the previous TRANSYT directory
            fd.InitialDirectory = Me._settings.TRANSYT_Exe

            ' If directory does not exist
            If Not System.IO.File.Exists(Me._settings.TRANSYT_Exe) Then

                '  Set initial directory to My Computer
                fd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyComputer)

            End If

            fd.Multiselect = False

            ' Set the dialog title
            fd.Title = "Please select TRANSYT directory."

            ' Set the filter to TRANSYT executables
            fd.Filter = "TRANSYT (*.exe)|*.exe"

            ' Show the input file dialog
            If (fd.ShowDialog() = Windows.Forms.DialogResult.OK) Then

                ' The path is changed only in the settings object. It reaches disk on the next
                ' Save, such as the one in the port setter.
                Me._settings.TRANSYT_Exe = fd.FileName

            End If

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

        fd.Dispose()

        fd = Nothing

        Return True

    End Function

    Public Sub stopLink()
        If CytaFen Is Nothing Then
            MsgBox(String.Format("Error, {0} is not running!", _app_name), vbExclamation, _app_name)
            Exit Sub
        End If

        CytaFen.close()
        ' Clearing the field detaches the event handlers and lets startLink create a new link.
        CytaFen = Nothing
    End Sub

    Public Function linkRunning() As Boolean
        If CytaFen IsNot Nothing Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Call only while a link exists, because close is called on CytaFen directly.
    ''' </summary>
    Public Sub dispose()
        CytaFen.close()
        CytaFen = Nothing
    End Sub

    ''' <summary>
    ''' Version filter used at the end of authentication. The base accepts every version; subclasses
    ''' can override it to reject some.
    ''' </summary>
    Public Overridable Function is_permitted_version(ByVal transyt_version As Version) As Boolean
        Return True
    End Function

    Public Sub log_message_tidy(ByVal message As String)
        log_message(String.Format("{0} - {1}", _app_name, message))
    End Sub

    Private Sub authenticate(ByVal xaction As XmlNode)
        ' Implements a two-step handshake using strings encrypted with a fixed key and IV. In L1,
        ' TRANSYT sends its own random string. The handler answers with that string plus a new one
        ' of its own and a random salt. In L2, both strings must come back unchanged, otherwise an
        ' exception is thrown and the link stays unauthenticated.
        Select Case xaction.Attributes("name").InnerText
            Case "AUTHENTICATE_L1"
                log_message_tidy("Received: Authenticate")
                Dim str As String
                str = xaction.InnerText
                Dim root As XmlNode = Authentication.decypt_xnode("AUTH_KEY_PLACEHOLDER", "AUTH_IV_PLACEHOLDER", str)
                Dim transyt_string As String = root.SelectSingleNode("//AUTH/SrcTRANSYT").InnerText
                Dim aimsun_string As String = Authentication.generateRandomString()
                _transyt_string = transyt_string
                _aimsun_string = aimsun_string
                ' The salt is random, so two replies with the same strings still encrypt to
                ' different text.
                Dim message As String = String.Format("<AUTH><DstTRANSYT>{0}</DstTRANSYT><SrcAimsun>{1}</SrcAimsun><SALT>{2}</SALT></AUTH>", transyt_string, aimsun_string, Authentication.generateRandomString())
                message = Authentication.encypt_string("AUTH_KEY_PLACEHOLDER", "AUTH_IV_PLACEHOLDER", message)
                send_action_message("AUTHENTICATE_L1", message)
            Case "AUTHENTICATE_L2"
                Dim str As String
                str = xaction.InnerText
                Dim root As XmlNode = Authentication.decypt_xnode("AUTH_KEY_PLACEHOLDER", "AUTH_IV_PLACEHOLDER", str)
                ' A mismatch throws out of processMessages_FromQT. The queued messages after this
                ' one are then cleared without being handled.
                If _transyt_string <> root.SelectSingleNode("//AUTH/SrcTRANSYT").InnerText Then Throw New Exception("Failed Authentication")
                If _aimsun_string <> root.SelectSingleNode("//AUTH/DstAimsun").InnerText Then Throw New Exception("Failed Authentication")
                _authenticated = True
                Dim message As String = String.Format("<AUTH><DstTRANSYT>{0}</DstTRANSYT><SrcAimsun>{1}</SrcAimsun><SALT>{2}</SALT></AUTH>", _transyt_string, _aimsun_string, Authentication.generateRandomString())
                message = Authentication.encypt_string("AUTH_KEY_PLACEHOLDER", "AUTH_IV_PLACEHOLDER", message)
                send_action_message("AUTHENTICATE_L2", message)
                ' The challenge strings are cleared, so a repeated L2 cannot match again without a
                ' fresh L1.
                _transyt_string = ""
                _aimsun_string = ""
                log_message_tidy("Finished: Authenticate")

                Dim v As XmlAttribute = xaction.Attributes("version")
                ' When no version attribute is sent, the peer is treated as version 14.0.0.0.
                Dim version As New Version(14, 0, 0, 0)
                If v IsNot Nothing Then version = New Version(xaction.Attributes("version").InnerText)
                ' The L2 reply has already been sent at this point. A rejected version therefore
                ' reverts the authentication flag and follows the reply with an error message.
                If Not is_permitted_version(version) Then
                    _authenticated = False
                    Dim errormessage As String = String.Format("ERROR: Incompatible TRANSYT Version {0}", version)
                    log_message_tidy(errormessage)
                    send_error_message(errormessage)
                End If
            Case Else
                log_message_tidy(String.Format("ERROR: Received: Unknown Message {0}", xaction.Attributes("name").InnerText))
                Exit Sub
        End Select
    End Sub

    Private Sub processMessage_Internal(ByVal message As Xml.XmlDocument)
        _messages.Add(message)
    End Sub

    Public Sub processMessages_FromQT()
        ' Handles every queued message in order, then empties the queue, also when one of them
        ' throws, so no message is handled twice.
        Try
            ' If a message throws, the loop stops there. The Finally block still clears the queue,
            ' so any later messages are discarded and never handled.
            For Each item In _messages
                processMessage_FromQT(item)
            Next
        Finally
            _messages.Clear()
        End Try
    End Sub

    Public Sub processMessage_FromQT(ByVal message As Xml.XmlDocument)
        ' Expects a root element TRANSYT containing an Action element. The Action's name attribute
        ' selects the case below.
        Dim xact As XmlNode = message.SelectSingleNode("TRANSYT").SelectSingleNode("Action")
        If xact Is Nothing Then
            log_message_tidy(String.Format("ERROR: Received: Unknown Message {0}", message.InnerXml.Replace("<", "(").Replace(">", ")")))
            Exit Sub
        End If

        ' While unauthenticated, every action, whatever its name, is passed to authenticate and
        ' nothing else is done.
        If Not _authenticated Then
            authenticate(xact)
            Exit Sub
        End If

        ' Each case follows the same pattern: log receipt, call the subclass, send the result
        ' under the same action name, and report failures as an Error message. "Finished" is
        ' logged even after a failure.
        Select Case xact.Attributes("name").InnerText
            Case "WSIGNALS"
                log_message_tidy("Received: Get Signals")
                Try
                    ' Attributes are parsed with X_int and X_bool. Outside a debugger, bad numbers
                    ' become 0, and any text other than "true" becomes False.
                    Dim controlplan_id As Integer = X_int(xact.Attributes("controlplan_id").InnerText)
                    Dim cycletime As Integer = X_int(xact.Attributes("cycletime").InnerText)
                    Dim use_sg_names As Boolean = X_bool(xact.Attributes("use_sg_names").InnerText)
                    Dim signals As TRANSYT_Aimsun_Signals = get_signals(controlplan_id, cycletime, use_sg_names)
                    send_action_message("WSIGNALS", TRANSYT_Aimsun_Signals.ConvertToXML(signals))
                Catch ex As Exception
                    Dim errormessage As String = String.Format("ERROR: Failed to get signals. Message {0}", ex.Message)
                    log_message_tidy(errormessage)
                    send_error_message(errormessage)
                End Try
                log_message_tidy("Finished: Get Signals")
            Case "WLINKS"
                log_message_tidy("Received: Get Network Overlay")
                Try
                    Dim overlay As TRANSYT_Aimsun_Overlay = get_network_overlay()
                    send_action_message("WLINKS", TRANSYT_Aimsun_Overlay.ConvertToXML(overlay))
                Catch ex As Exception
                    Dim errormessage As String = String.Format("ERROR: Failed to get network overlay. Message {0}", ex.Message)
                    log_message_tidy(errormessage)
                    send_error_message(errormessage)
                End Try
                log_message_tidy("Finished: Get Network Overlay")
            Case "WRESULTS"
                log_message_tidy("Received: Get Results")
                Try
                    Dim experiment_id As Integer = X_int(xact.Attributes("experiment_id").InnerText)
                    Dim results As TRANSYT_Aimsun_Results = get_results(experiment_id)
                    send_action_message("WRESULTS", TRANSYT_Aimsun_Results.ConvertToXML(results))
                Catch ex As Exception
                    Dim errormessage As String = String.Format("ERROR: Failed to get results. Message {0}", ex.Message)
                    log_message_tidy(errormessage)
                    send_error_message(errormessage)
                End Try
                log_message_tidy("Finished: Get Results")
            Case "HANDSHAKE"
                log_message_tidy("Received: Get Handshake")
                Try
                    Dim handshake As TRANSYT_Aimsun_Handshake = get_handshake()
                    send_action_message("HANDSHAKE", TRANSYT_Aimsun_Handshake.ConvertToXML(handshake))
                Catch ex As Exception
                    Dim errormessage As String = String.Format("ERROR: Failed to get handshake. Message {0}", ex.Message)
                    log_message_tidy(errormessage)
                    send_error_message(errormessage)
                End Try
                log_message_tidy("Finished: Get Handshake")
            Case "RUN"
                log_message_tidy("Received: Run Simulation")
                Try
                    Dim experiment_id As Integer = X_int(xact.Attributes("experiment_id").InnerText)
                    ' The detailed overload is chosen only when both seed and resolution are
                    ' present. For example, seed='5' and resolution='0.5' call run_simulation(id,
                    ' 5, 0.5, visualisation). If either is absent, only the experiment id is used.
                    If xact.Attributes("seed") IsNot Nothing And xact.Attributes("resolution") IsNot Nothing Then
                        Dim seed As Integer = X_int(xact.Attributes("seed").InnerText)
                        Dim res As Double = X_dbl(xact.Attributes("resolution").InnerText)
                        Dim visualisation As Boolean = X_bool(xact.Attributes("visualisation").InnerText)
                        run_simulation(experiment_id, seed, res, visualisation)
                    Else
                        run_simulation(experiment_id)
                    End If
                    ' The acknowledgement is sent only after run_simulation returns, so TRANSYT
                    ' receives it when the run has finished.
                    send_action_message("RUN", "")
                Catch ex As Exception
                    Dim errormessage As String = String.Format("ERROR: Failed to run simulation. Message {0}", ex.Message)
                    MessageBox.Show(ex.StackTrace)
                    log_message_tidy(errormessage)
                    send_error_message(errormessage)
                End Try
                log_message_tidy("Finished: Run Simulation")
            Case "UPDATE_SIGNALS"
                'the signals are updated here - the input is a list of signals to be updated
                log_message_tidy("Received: Update Signals")
                Try
                    Dim signals As TRANSYT_Aimsun_Signals = TRANSYT_Aimsun_Signals.ConvertFromXML(xact)
                    ' CBool is used here instead of X_bool. Text it cannot convert throws and is
                    ' reported as an update failure, rather than silently becoming False.
                    Dim use_sg_names As Boolean = CBool(xact.Attributes("use_sg_names").InnerText)
                    update_signals(signals, use_sg_names)
                    send_action_message("UPDATE_SIGNALS", "")
                Catch ex As Exception
                    Dim errormessage As String = String.Format("ERROR: Failed to update signals. Message {0}", ex.Message)
                    log_message_tidy(errormessage)
                    send_error_message(errormessage)
                End Try
                log_message_tidy("Finished: Update Signals")
            Case Else
                log_message_tidy(String.Format("ERROR: Received: Unknown Message {0}", xact.Attributes("name").InnerText))
        End Select
    End Sub

    Private Sub send_action_message(ByVal name As String, ByVal message As String)
        ' The payload is inserted as raw XML, so ConvertToXML output becomes child content of the
        ' Action element. The name is placed in a single-quoted attribute.
        CytaFen.send(String.Format("<AIMSUN><Action name='{0}'>{1}</Action></AIMSUN>", name, message))
    End Sub

    Private Sub send_error_message(ByVal message As String)
        ' The text sits inside a single-quoted attribute, so quotes and markup in it (as in
        ' "to type 'Boolean'") are escaped; otherwise the message is not XML and never arrives.
        CytaFen.send(String.Format("<AIMSUN><Error message='{0}'/></AIMSUN>", System.Security.SecurityElement.Escape(message)))
    End Sub

    ''' <summary>
    ''' Runs when the link manager delivers messages. It only queues them; processing waits for
    ''' processMessages_FromQT.
    ''' </summary>
    Private Sub b_newmessage(ByRef message As System.Collections.Generic.List(Of System.Xml.XmlDocument)) Handles CytaFen.NewMessageList
        For Each Item In message
            processMessage_Internal(Item)
        Next
    End Sub

    Private Function get_link_status() As CytaFen.ELVITROProductLink.connection_status
        ' A missing manager is reported as not_connected, so the status text still reads "Stopped"
        ' after stopLink.
        If CytaFen Is Nothing Then Return Global.CytaFen.ELVITROProductLink.connection_status.not_connected Else Return CytaFen.status
    End Function

    Private Function get_link_status_msg(ByVal status As CytaFen.ELVITROProductLink.connection_status) As String
        Select Case status
            Case Global.CytaFen.ELVITROProductLink.connection_status.not_connected
                ' not_connected and connection_pending both drop authentication, so every new
                ' connection must authenticate again.
                _authenticated = False
                Return "Link: Stopped at " & Date.Now().ToShortTimeString
            Case Global.CytaFen.ELVITROProductLink.connection_status.connected
                Return "Link: Connected to TRANSYT at " & Date.Now().ToShortTimeString
            Case Global.CytaFen.ELVITROProductLink.connection_status.connection_pending
                _authenticated = False
                Return "Link: Ready for TRANSYT on port " & port & " at " & Date.Now().ToShortTimeString
        End Select
        ' Reached for any status value not listed above.
        Return "Unknown State"
    End Function

    ''' <summary>
    ''' Fires on each link status change. It logs and shows the current status read from the
    ''' manager, not a value carried by the event.
    ''' </summary>
    Public Sub updateStatusDisplay() Handles CytaFen.StatusChanged
        Dim current_status As CytaFen.ELVITROProductLink.connection_status = get_link_status()
        Dim msg As String = get_link_status_msg(current_status)
        log_message_tidy(msg)
        set_status(msg)
    End Sub

    ''' <summary>
    ''' The passed status is ignored; the current status is read again from the manager.
    ''' </summary>
    Public Sub updateStatusDisplay(ByVal new_status As CytaFen.ELVITROProductLink.connection_status)
        updateStatusDisplay()
    End Sub

    Public Shared Function X_dbl(ByVal xnode As XmlNode) As Double
        If xnode Is Nothing Then
            ' With a debugger attached, a missing node fails loudly. Otherwise it silently becomes
            ' 0.
            If Debugger.IsAttached Then
                Throw New Exception("Missing XNode")
            Else
                Return 0
            End If
        Else
            Return X_dbl(xnode.InnerText)
        End If
    End Function

    Public Shared Function X_dbl(ByVal expression As String) As Double
        Try
            ' Invariant parsing means "3.5" reads as 3.5 on any system locale. On a comma-decimal
            ' locale, "3,5" would not parse as 3.5 here.
            Return Double.Parse(expression, System.Globalization.NumberFormatInfo.InvariantInfo)
        Catch ex As Exception
            If Debugger.IsAttached Then
                Throw New Exception(String.Format("Warning, X_dbl: {0} is not an double!", expression))
            Else
                Return 0
            End If
        End Try
    End Function

    Public Shared Function X_int(ByVal xnode As XmlNode) As Integer
        If xnode Is Nothing Then
            If Debugger.IsAttached Then
                Throw New Exception("Missing XNode")
            Else
                Return 0
            End If
        Else
            Return X_int(xnode.InnerText)
        End If
    End Function

    Public Shared Function X_int(ByVal expression As String) As Integer
        Try
            Return Integer.Parse(expression, System.Globalization.NumberFormatInfo.InvariantInfo)
        Catch ex As Exception
            If Debugger.IsAttached Then
                Throw New Exception(String.Format("Warning, X_int: {0} is not an integer!", expression))
            Else
                Return 0
            End If
        End Try
    End Function

    Public Shared Function X_bool(ByVal xnode As XmlNode) As Boolean
        If xnode Is Nothing Then
            Return False
        Else
            Return X_bool(xnode.InnerText)
        End If
    End Function

    Public Shared Function X_bool(ByVal data As String) As Boolean
        ' Case-insensitive: "true" and "TRUE" give True, while "1", "yes" and empty text give
        ' False.
        If LCase(data) = "true" Then Return True Else Return False
    End Function

    Private Shared Function isDebug(ByVal arg As String) As Boolean
        If arg.Contains("/debug_sfngjkd") Then Return True Else Return False
    End Function

    Public Shared Function X_str(ByVal number As Double) As String
        ' Rounds to five decimals before formatting, for example 1.234567 becomes "1.23457". The
        ' invariant culture always writes a dot as the separator.
        number = Math.Round(number, 5)
        Return number.ToString(System.Globalization.NumberFormatInfo.InvariantInfo)
    End Function

    Public Shared Function X_str(ByVal number As Integer) As String
        Return number.ToString(System.Globalization.NumberFormatInfo.InvariantInfo)
    End Function

    Public Shared Function X_str(ByVal data As Boolean) As String
        If data = True Then Return "true" Else Return "false"
    End Function

    Public Shared Function X_str(ByVal data As String) As String
        Return data
    End Function

    Public Shared Function X_str(ByVal data As Date) As String
        ' Year 1 means the value carries no date part. It is then written as a time such as
        ' "07:05:09", with escaped colons so the culture's time separator is not used. Otherwise
        ' only the date, such as "2000-01-31", is written.
        If Year(data) = 1 Then
            Return String.Format("{0:HH\:mm\:ss}", data)
        Else
            Return String.Format("{0:yyyy-MM-dd}", data)
        End If
    End Function
End Class
