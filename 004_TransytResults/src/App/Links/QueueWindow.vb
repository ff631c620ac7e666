' Immutable value pairing a queue's start and end occupancy with a flag for whether the queue
' clears; the constructor sets all three fields once.
Imports MeasureModel

Namespace App.Links

    Friend Structure QueueWindow
        Public ReadOnly QueueStart As Occupancy
        Public ReadOnly QueueEnd As Occupancy
        Public ReadOnly QueueClear As Boolean

        Public Sub New(ByVal queueStartIn As Occupancy, ByVal queueEndIn As Occupancy, ByVal queueClearIn As Boolean)
            Me.QueueStart = queueStartIn
            Me.QueueEnd = queueEndIn
            Me.QueueClear = queueClearIn
        End Sub
    End Structure

End Namespace
