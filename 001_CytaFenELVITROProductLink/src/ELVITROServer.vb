' Accepts one TCP client on the configured ip and port and keeps that link checked. The server
' moves from listening (connection_pending) after construction, to connected once a waiting client
' is accepted, and back to listening when a probe write fails. Repeated calls to
' reviewconnectionstatus drive this cycle by accepting without blocking and probing a live link
' with one SOH byte.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Public Class ELVITROServer
    Inherits ELVITROConnectionBaseClass


    Private _tcplistener As TcpListener
    Private _server_status As connection_status = connection_status.not_connected

    ''' <summary>
    ''' Limit for the probe retry loop; it matches the 5000 ms WriteTimeout set on accepted streams.
    ''' </summary>
    Private Const _timeout_ms As Long = 5000
    Public Overrides ReadOnly Property status() As connection_status
        Get
            Return _server_status
        End Get
    End Property

    '####################################################################################################################################################################################
    Public Sub New(connectiondata_in As connectiondata)
        MyBase.New(connectiondata_in)
        StartListener()
    End Sub

    Protected Overrides Sub dispose()
        CloseConnection()
    End Sub


    Protected Overrides Sub reviewconnectionstatus()
        'check that server is still connected:
        If _server_status = connection_status.connection_pending Then
            'try connecting
            connect()
        End If

        ' Still listening with no client accepted, or stopped: there is nothing to probe.
        If _server_status <> connection_status.connected Then Exit Sub

        'write the control message to flush and check the buffer is clear
        Dim connected As Boolean = False
        Dim startoftest As Date = Now()
        ' The elapsed time is checked after each attempt, so the last try can start just under
        ' 5000 ms and finish past it.
        Do
            'write the control message until success or timeout
            Try
                Dim writebuffer() As Byte = encoding.GetBytes(ControlChars.SOH)
                _stream.Write(writebuffer, 0, writebuffer.Length)
                connected = True
            Catch Ex As IOException 'not yet
                connected = False
            End Try
        Loop While Not connected And Now.Subtract(startoftest).TotalMilliseconds < _timeout_ms

        ' A failed probe drops the client and reopens the listener, leaving connection_pending so
        ' a later review can accept a new client.
        If Not connected Then
            'Try reconnecting
            StopClient()
            StartListener()
        End If

    End Sub

    '#############################################################################################################################################################################################
    Private Sub StartListener()
        'create and start the server
        _tcplistener = New TcpListener(_connectiondata_in.ip, _connectiondata_in.port)
        _tcplistener.Start()
        _server_status = connection_status.connection_pending
    End Sub

    Private Sub StopListening()
        Try
            _tcplistener.Stop()
        Catch ex As Exception
        End Try
        _tcplistener = Nothing
        _server_status = connection_status.not_connected
    End Sub

    Public Overrides Sub connect()
        If _server_status = connection_status.connected Then Throw New Exception("ERROR: Server already Connected")
        If _server_status = connection_status.not_connected Then Throw New Exception("ERROR: Server not Listening")


        ' Checking Pending keeps AcceptTcpClient from blocking: with no client waiting, connect
        ' returns and the status stays connection_pending.
        If _tcplistener.Pending Then

            ' This clients listener has a pending connection -- connect then proceed
            _tcpclient = _tcplistener.AcceptTcpClient
            _stream = _tcpclient.GetStream
            _stream.WriteTimeout = 5000

            'stop listening
            StopListening()
            ' This must come after StopListening, which resets the status to not_connected; in the
            ' other order an accepted client would be reported as not_connected.
            _server_status = connection_status.connected

        End If

    End Sub

    Public Sub StopClient()
        ' Close the stream
        Try
            _stream.Close()
            _stream.Dispose()
        Catch ex As Exception
        End Try
        _stream = Nothing
        Try
            _tcpclient.Close()
            _tcpclient = Nothing
        Catch ex As Exception
        End Try
        _tcpclient = Nothing

        _server_status = connection_status.not_connected
    End Sub

    Private Sub CloseConnection()
        StopListening()
        StopClient()
    End Sub

End Class
