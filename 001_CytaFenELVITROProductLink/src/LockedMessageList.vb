Imports System.Xml

''' <summary>
''' Received messages, filled by the worker thread and taken by the program's thread.
''' </summary>
Public Class LockedMessageList

    Private _lock As New Object
    Private _messages As New List(Of XmlDocument)

    Public Sub add(message As XmlDocument)
        SyncLock _lock
            _messages.Add(message)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns the messages received so far, oldest first, and empties the list.
    ''' </summary>
    Public Function getAndClear() As List(Of XmlDocument)
        SyncLock _lock
            Dim messages As List(Of XmlDocument) = _messages
            _messages = New List(Of XmlDocument)
            Return messages
        End SyncLock
    End Function

End Class
