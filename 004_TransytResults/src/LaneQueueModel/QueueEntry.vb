' Plain data record for one vehicle in a lane queue, with public fields only and no behaviour.
' LaneQueueTracker keeps these in its first-in-first-out queue and in its pending-arrivals list.
Namespace LaneQueueModel
    Public Class QueueEntry
        Public ArrivalTime As Double
        Public Stream As TRANSYTDataModel.TRANSYTData.TrafficStream
        Public DistanceToStop As Double
        Public IsPriority As Boolean
        Public DisplayColor As Color
        Public VehicleId As String
        Public StartTime As Cpdm.Units.Duration
        Public EndTime As Cpdm.Units.Duration
        Public OriginLink As String
        Public DestinationLink As String
        Public MovementType As String
        Public RouteName As String
        Public SignalPhase As String

    End Class
End Namespace
