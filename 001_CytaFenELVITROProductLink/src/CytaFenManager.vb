' Wraps a WorkerThread that drives an ITRLConnection and passes its output to the host as events.
' The constructor only stores the external program name and tick period, and Manage must be given
' a connection before send or close, which otherwise throw. On each progress_updated event the
' manager compares the worker's status with the last one it reported and raises StatusChanged if
' it differs. Then, when use_message_event is set, it drains the worker's received buffer and
' raises NewMessageList. close disposes the worker, and status reads not_connected until Manage is
' called again.
Imports System.Xml
Imports System.ComponentModel

Public Class CytaFenManager
    'interface between the external program and the ITRL connection


    '-------------------------------------------------------------------------------------------------------------------
    'Constants and Private variable
    Private _TCPConnection As ITRLConnection

    Private _port As Long
    Private _ip As String
    Private _sequencenumber As Long
    Private _externalprogram As String = ""
    Private _tickperiod_ms As Integer = 1000

    'The backgroundworkers do all the work
    Private WithEvents _worker_thread As WorkerThread

    Public Event NewMessageList(ByRef message As List(Of XmlDocument))
    Public Event StatusChanged(new_status As connection_status)

    Public ReadOnly Property received_buffer As LockedMessageList
        Get
            ' Nothing before Manage or after close, so callers reading it directly must check for
            ' that.
            Return If(_worker_thread Is Nothing, Nothing, _worker_thread.received_buffer)
        End Get
    End Property

    Public ReadOnly Property status As connection_status
        Get
            ' Reads not_connected whenever no worker exists, so status can be queried before
            ' Manage and after close.
            Return If(_worker_thread Is Nothing, connection_status.not_connected, _worker_thread.status.data)
        End Get
    End Property

    Public ReadOnly Property ip As String
        Get
            Return _ip
        End Get
    End Property
    Public ReadOnly Property port As Long
        Get
            Return _port
        End Get
    End Property

    ''' <summary>
    ''' When False, received documents stay in received_buffer for the host to read itself instead
    ''' of being drained on each progress update.
    ''' </summary>
    Public Property use_message_event As Boolean = True


    '############################################################################################################################################################

    'New Connection to the externalprogram
    Public Sub New(hostprogram As String, externalprogram As String, tickperiod_ms As Integer)
        _sequencenumber = 0
        _externalprogram = externalprogram
        _tickperiod_ms = tickperiod_ms
    End Sub

    Public Sub Manage(connection As ITRLConnection)
        ' port and ip are copied here, so they read 0 and Nothing until Manage has run.
        _port = connection.port
        _ip = connection.ip
        _worker_thread = New WorkerThread(connection, _tickperiod_ms, _externalprogram)


    End Sub


    '############################################################################################################################################################
    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub close()
        If _worker_thread Is Nothing Then Throw New Exception("Error, Connection Not Established")

        _worker_thread.Dispose()
        _worker_thread = Nothing
    End Sub

    '############################################################################################################################################################
    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub [send](ByVal message As String)
        If _worker_thread Is Nothing Then Throw New Exception("Error, Connection Not Established")

        _worker_thread.send(message)

    End Sub

    '############################################################################################################################################################
    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub _worker_thread_progress_update() Handles _worker_thread.progress_updated

        ' The Static local keeps the last reported status between events and starts at
        ' not_connected, so a first update that is still not_connected raises nothing.
        Static old_status As connection_status = connection_status.not_connected
        'update status, raise message event
        Dim status_local As connection_status = status

        'if there is a change in the status then raise the event
        If Not old_status = status_local Then
            old_status = status_local
            RaiseEvent StatusChanged(status_local)
        End If


        If _use_message_event Then
            ' getAndClear empties the buffer, so each document goes out in one event only;
            ' handlers receive the list ByRef.
            Dim doc_list As List(Of System.Xml.XmlDocument) = received_buffer.getAndClear

            'check if there are messages to add:
            If doc_list.Count > 0 Then RaiseEvent NewMessageList(doc_list)
        End If

    End Sub

End Class
