' Declares what a connection must offer to be managed: connect, status review, string send and
' receive, endpoint, encoding and a connection_status.
Imports System.Text


Public Interface ITRLConnection

    Sub connect()
    Sub reviewstatus(force As Boolean)

    Sub [send](message As String)
    Function recieve() As String

    ReadOnly Property port As Long

    WriteOnly Property ticktime As Integer
    ReadOnly Property ip As String
    ReadOnly Property encoding() As Encoding


    ReadOnly Property status() As connection_status   'read only value to be manged by reviewconnectinstatus

End Interface

Public Enum connection_status
    connection_pending = 0
    connected = 1
    not_connected = 2
End Enum
