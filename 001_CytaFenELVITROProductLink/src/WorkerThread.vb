Imports System.IO
Imports System.Threading
Imports System.Xml

''' <summary>
''' Runs a connection on its own thread: every tick it reviews the status, sends the queued messages
''' and keeps the received messages addressed from the external program (root element named after
''' it). progress_updated is raised on the thread that created the worker.
''' </summary>
Public Class WorkerThread
    Implements IDisposable

    Private _connection As ITRLConnection
    Private _tickperiod_ms As Integer
    Private _externalprogram As String

    Private _thread As Thread
    Private _context As SynchronizationContext
    Private _stopping As Boolean = False
    Private _progress_pending As Integer = 0

    Private _send_queue As New Queue(Of String)
    Private _received_buffer As New LockedMessageList
    Private _status As LockedConnectionStatus

    Public Event progress_updated()

    Public Sub New(connection As ITRLConnection, tickperiod_ms As Integer, externalprogram As String)
        _connection = connection
        _tickperiod_ms = tickperiod_ms
        _externalprogram = externalprogram
        _connection.ticktime = tickperiod_ms
        _status = New LockedConnectionStatus(connection.status)

        'events go back to the creating thread (the default context runs them on the thread pool)
        _context = If(SynchronizationContext.Current, New SynchronizationContext)

        _thread = New Thread(AddressOf run)
        _thread.IsBackground = True
        _thread.Start()
    End Sub

    Public ReadOnly Property received_buffer As LockedMessageList
        Get
            Return _received_buffer
        End Get
    End Property

    Public ReadOnly Property status As LockedConnectionStatus
        Get
            Return _status
        End Get
    End Property

    ''' <summary>
    ''' Queues a message; the worker sends it on a tick while connected.
    ''' </summary>
    Public Sub [send](message As String)
        SyncLock _send_queue
            _send_queue.Enqueue(message)
        End SyncLock
    End Sub

    Private Sub run()
        Do Until _stopping
            Try
                tick()
            Catch ex As IOException
                'a broken connection: the next review finds it
            End Try

            'one progress_updated at a time waits on the creating thread
            If Interlocked.Exchange(_progress_pending, 1) = 0 Then _context.Post(AddressOf raise_progress_updated, Nothing)

            Thread.Sleep(_tickperiod_ms)
        Loop
    End Sub

    Private Sub tick()
        _connection.reviewstatus(False)
        _status.data = _connection.status
        If _status.data <> connection_status.connected Then Exit Sub

        'send the queued messages in order
        Do
            Dim message As String
            SyncLock _send_queue
                If _send_queue.Count = 0 Then Exit Do
                message = _send_queue.Dequeue
            End SyncLock
            _connection.send(message)
        Loop

        'keep the received messages from the external program
        Dim received As String = _connection.recieve
        Do While received <> ""
            Dim doc As New XmlDocument
            Try
                doc.LoadXml(received)
                If doc.DocumentElement.Name = _externalprogram Then _received_buffer.add(doc)
            Catch ex As XmlException
                'not a whole XML message: dropped
            End Try
            received = _connection.recieve
        Loop
    End Sub

    Private Sub raise_progress_updated(state As Object)
        Interlocked.Exchange(_progress_pending, 0)
        If Not _stopping Then RaiseEvent progress_updated()
    End Sub

    ''' <summary>
    ''' Stops the worker thread and closes the connection.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _stopping = True
        _thread.Join()
        Dim disposable_connection As IDisposable = TryCast(_connection, IDisposable)
        If disposable_connection IsNot Nothing Then disposable_connection.Dispose()
    End Sub

End Class
