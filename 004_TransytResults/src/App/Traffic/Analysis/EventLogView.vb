' Exposes an event log's list by reference, so later additions stay visible.
Namespace App.Traffic.Analysis
    Public Class EventLogView
        Public ReadOnly Events As IList(Of Animation.TimedEvent)
        Public Sub New(animationLogIn As Animation.EventLog)
            Events = animationLogIn.events
        End Sub
    End Class
End Namespace
