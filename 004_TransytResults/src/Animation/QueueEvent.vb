' Records one vehicle's join, leave, hold or release on a lane as an immutable event. At
' construction it copies what an animation needs: vehicle id, driver speed factor, marker flag,
' path label and name, start and end location names, and the queue's back-of-queue in pcu.
Imports Cpdm.Units
Imports LaneSimulationModel.Vehicles

Namespace Animation
    Friend Class QueueEvent
        Inherits TimedEvent
        Public Enum QueueEventType
            Join = 0
            Leave = 1
            Hold = 2
            Release = 3
        End Enum
        Public ReadOnly EventType As QueueEventType
        Public ReadOnly Size As Double
        Public ReadOnly DriverSpeedFactor As Double
        Public ReadOnly IsMarker As Boolean
        Public ReadOnly Description As String
        Public ReadOnly VehicleId As String
        Public ReadOnly SourceTrafficStream As String
        Public ReadOnly PathName As String
        Public ReadOnly PathId As String
        Public ReadOnly StartLinkId As String
        Public ReadOnly EndLinkId As String
        Public ReadOnly BackOfQueuePcu As Double
        ''' <summary>
        ''' vehicleIn, its traverser path and queue must all be non-null, because the constructor
        ''' reads through each of them.
        ''' </summary>
        Public Sub New(timeIn As Duration, trafficStreamIn As String, laneIdIn As String, typeIn As QueueEventType, vehicleIn As Vehicle, queue As VehicleQueue, Optional sourceTrafficStreamIn As String = "")
            MyBase.New(timeIn, trafficStreamIn, laneIdIn, "")
            EventType = typeIn
            ' Size is always 1, so each event counts one vehicle whatever its pcu.
            Size = 1
            DriverSpeedFactor = vehicleIn.DriverSpeedFactor
            IsMarker = vehicleIn.IsMarker
            SourceTrafficStream = sourceTrafficStreamIn
            VehicleId = CStr(vehicleIn.Id)
            PathId = vehicleIn.Traverser.Path.Label
            PathName = vehicleIn.Traverser.Path.Name
            StartLinkId = vehicleIn.Traverser.Path.StartLocation.Name
            EndLinkId = vehicleIn.Traverser.Path.EndLocation.Name
            ' Copied as a Double, so later changes to the queue do not alter the event.
            BackOfQueuePcu = queue.BackOfQueue.pcu.value
        End Sub
        Public Overrides Function ToString() As String
            Dim text As String = Nothing
            Return text
        End Function
    End Class
End Namespace
