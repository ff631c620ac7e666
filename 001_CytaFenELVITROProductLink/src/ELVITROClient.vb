Imports System.Net.Sockets

''' <summary>
''' The connecting end of a link: connects to a listening ELVITROServer. It does not reconnect; once
''' the server has closed the connection the status stays not_connected.
''' </summary>
Public Class ELVITROClient
    Inherits ELVITROConnectionBaseClass

    Private _client_status As connection_status = connection_status.not_connected

    Public Overrides ReadOnly Property status() As connection_status
        Get
            Return _client_status
        End Get
    End Property

    Public Sub New(connectiondata_in As connectiondata)
        MyBase.New(connectiondata_in)
    End Sub

    Public Overrides Sub connect()
        If _client_status = connection_status.connected Then Throw New Exception("ERROR: Client already Connected")

        _tcpclient = New TcpClient
        _tcpclient.Connect(_connectiondata_in.ip, _connectiondata_in.port)
        _stream = _tcpclient.GetStream
        _stream.WriteTimeout = 5000
        _client_status = connection_status.connected
    End Sub

    Protected Overrides Sub reviewconnectionstatus()
        If _client_status <> connection_status.connected Then Exit Sub

        'a socket that reads as ready with nothing to read has been closed by the server
        If _tcpclient.Client.Poll(0, SelectMode.SelectRead) AndAlso _tcpclient.Client.Available = 0 Then
            StopClient()
        End If
    End Sub

    Protected Overrides Sub dispose()
        StopClient()
    End Sub

    Private Sub StopClient()
        If _stream IsNot Nothing Then _stream.Close()
        _stream = Nothing
        If _tcpclient IsNot Nothing Then _tcpclient.Close()
        _tcpclient = Nothing

        _client_status = connection_status.not_connected
    End Sub

End Class
