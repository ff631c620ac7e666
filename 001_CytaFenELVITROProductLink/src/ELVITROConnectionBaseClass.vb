Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' One end of a link: a TCP stream carrying encoded messages, each ended by ControlChars.ETX.
''' ControlChars.SOH bytes are keep-alives and are skipped when receiving.
''' </summary>
Public MustInherit Class ELVITROConnectionBaseClass
    Implements ITRLConnection, IDisposable

    Protected _connectiondata_in As connectiondata
    Protected _tcpclient As TcpClient
    Protected _stream As NetworkStream

    Private _ticktime As Integer
    Private _lastreview As Date = Date.MinValue

    'text received but not yet handed on as a whole message
    Private _decoder As Decoder
    Private _receivedtext As New StringBuilder

    Public Sub New(connectiondata_in As connectiondata)
        _connectiondata_in = connectiondata_in
        _decoder = connectiondata_in.encoding.GetDecoder
    End Sub

    Public MustOverride Sub connect() Implements ITRLConnection.connect
    Public MustOverride ReadOnly Property status() As connection_status Implements ITRLConnection.status

    Protected MustOverride Sub reviewconnectionstatus()
    Protected MustOverride Sub dispose()

    Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
        dispose()
    End Sub

    ''' <summary>
    ''' Reviews the connection status at most once per ticktime, or at once when forced.
    ''' </summary>
    Public Sub reviewstatus(force As Boolean) Implements ITRLConnection.reviewstatus
        If force OrElse Now.Subtract(_lastreview).TotalMilliseconds >= _ticktime Then
            _lastreview = Now
            reviewconnectionstatus()
        End If
    End Sub

    Public Sub [send](message As String) Implements ITRLConnection.send
        Dim writebuffer() As Byte = encoding.GetBytes(message & ControlChars.ETX)
        _stream.Write(writebuffer, 0, writebuffer.Length)
    End Sub

    ''' <summary>
    ''' Returns the next whole message received, or "" when none has arrived whole yet.
    ''' </summary>
    Public Function recieve() As String Implements ITRLConnection.recieve
        'read whatever has arrived
        If _stream IsNot Nothing Then
            Dim readbuffer(4095) As Byte
            Do While _stream.DataAvailable
                Dim count As Integer = _stream.Read(readbuffer, 0, readbuffer.Length)
                If count = 0 Then Exit Do
                Dim chars(_decoder.GetCharCount(readbuffer, 0, count)) As Char
                Dim charcount As Integer = _decoder.GetChars(readbuffer, 0, count, chars, 0)
                _receivedtext.Append(chars, 0, charcount)
            Loop
            _receivedtext.Replace(CStr(ControlChars.SOH), "")
        End If

        'hand on the first whole message
        Dim messageend As Integer = _receivedtext.ToString.IndexOf(ControlChars.ETX)
        If messageend < 0 Then Return ""
        Dim message As String = _receivedtext.ToString(0, messageend)
        _receivedtext.Remove(0, messageend + 1)
        Return message
    End Function

    Public ReadOnly Property port As Long Implements ITRLConnection.port
        Get
            Return _connectiondata_in.port
        End Get
    End Property

    Public ReadOnly Property ip As String Implements ITRLConnection.ip
        Get
            Return _connectiondata_in.ip.ToString
        End Get
    End Property

    Public WriteOnly Property ticktime As Integer Implements ITRLConnection.ticktime
        Set(value As Integer)
            _ticktime = value
        End Set
    End Property

    Public ReadOnly Property encoding() As Encoding Implements ITRLConnection.encoding
        Get
            Return _connectiondata_in.encoding
        End Get
    End Property

End Class
