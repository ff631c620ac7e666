''' <summary>
''' The connection status as last reviewed by the worker thread, read from the program's thread.
''' </summary>
Public Class LockedConnectionStatus

    Private _lock As New Object
    Private _data As connection_status

    Public Sub New(data As connection_status)
        _data = data
    End Sub

    Public Property data As connection_status
        Get
            SyncLock _lock
                Return _data
            End SyncLock
        End Get
        Set(value As connection_status)
            SyncLock _lock
                _data = value
            End SyncLock
        End Set
    End Property

End Class
