' Base for the animation events: a time plus stream, lane and crossing ids, all ReadOnly and set
' once in the constructor; subclasses pass empty strings for ids that do not apply to them.
Imports Cpdm.Units

Namespace Animation
    Public Class TimedEvent
        Public Enum EventKind
            Unknown = 0
            SignalChange = 1
            Arrival = 2
            Departure = 3
        End Enum
        Public ReadOnly Time As Duration
        Public ReadOnly TrafficStreamId As String
        Public ReadOnly LaneId As String
        Public ReadOnly CrossingId As String
        Public Sub New(timeIn As Duration, trafficStreamIDin As String, laneIdIn As String, crossingIDIn As String)
            Time = timeIn
            TrafficStreamId = trafficStreamIDin
            LaneId = laneIdIn
            CrossingId = crossingIDIn
        End Sub
    End Class
End Namespace
