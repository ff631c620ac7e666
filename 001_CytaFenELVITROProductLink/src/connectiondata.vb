Imports System.Net
Imports System.Text

''' <summary>
''' Where a connection listens or connects (address and port) and how its messages are encoded.
''' </summary>
Public Class connectiondata

    Private _ip As IPAddress
    Private _port As Integer
    Private _encoding As Encoding

    Public Sub New(ip As String, port As Integer, encoding As Encoding)
        _ip = IPAddress.Parse(ip)
        _port = port
        _encoding = encoding
    End Sub

    Public ReadOnly Property ip As IPAddress
        Get
            Return _ip
        End Get
    End Property

    Public ReadOnly Property port As Integer
        Get
            Return _port
        End Get
    End Property

    Public ReadOnly Property encoding As Encoding
        Get
            Return _encoding
        End Get
    End Property

End Class
