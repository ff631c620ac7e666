' Collects animation events in the order they are added and renders them as text, one event per
' CRLF-terminated line; the events property hands out the internal list itself, so EventLogView
' and any other holder sees later additions.
Imports System.Text

Namespace Animation
    Public Class EventLog
        Private eventList As List(Of TimedEvent)
        Public ReadOnly Property events As List(Of TimedEvent)
            Get
                Return eventList
            End Get
        End Property
        Public Sub New()
            eventList = New List(Of TimedEvent)()
        End Sub
        Public Sub Add(item As TimedEvent)
            eventList.Add(item)
        End Sub
        Public Overrides Function ToString() As String
            Dim stringBuilder As StringBuilder = New StringBuilder()
            For Each timedEvent As TimedEvent In eventList
                stringBuilder.Append(timedEvent.ToString() & vbCrLf)
            Next
            Return stringBuilder.ToString()
        End Function
    End Class
End Namespace
