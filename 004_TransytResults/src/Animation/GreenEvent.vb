' Records a timed event for one traffic stream, lane and crossing, carrying two green flags and
' the back-of-queue position in pcu taken from a vehicle queue.
Imports Cpdm.Units
Imports LaneSimulationModel.Vehicles

Namespace Animation
    Friend Class GreenEvent
        Inherits TimedEvent
        Public ReadOnly ActualGreen As Boolean
        Public ReadOnly EffectiveGreen As Boolean
        Public ReadOnly BackOfQueuePcu As Double
        ''' <summary>
        ''' The queue's back-of-queue pcu is read once here as a Double, so later changes to that
        ''' queue do not alter this event.
        ''' </summary>
        Public Sub New(timeIn As Duration, trafficStreamIn As String, laneIdIn As String, crossingIDIn As String, actualGreenIn As Boolean, effectiveGreenIn As Boolean, queueIn As VehicleQueue)
            MyBase.New(timeIn, trafficStreamIn, laneIdIn, crossingIDIn)
            ActualGreen = actualGreenIn
            EffectiveGreen = effectiveGreenIn
            ' With no queue given, BackOfQueuePcu stays at 0.
            If queueIn IsNot Nothing Then BackOfQueuePcu = queueIn.BackOfQueue.pcu.value
        End Sub
    End Class
End Namespace
