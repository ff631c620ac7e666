' Bundles a queue and a vehicle total delay into one result with read-only fields. A NaN or
' negative queue raises an exception, and a NaN or infinite delay is replaced by a large finite
' sentinel.
Imports Cpdm.Units
Imports DelayMetrics
Imports MeasureModel

Namespace Capacity.Delay
Friend Class QueueDelayResult
    Public ReadOnly Queue As ComponentPair = New ComponentPair
    Public ReadOnly Delay As VehicleTotalDelay = New VehicleTotalDelay

    Public Sub New(queueIn As Fraction, delayIn As VehicleTotalDelay)
        ' The incoming queue fills the first slot of the pair, and the second slot is always zero.
        Queue = New ComponentPair(queueIn, New Fraction(0))
        Delay = delayIn

        If Double.IsNaN(queueIn.value) Then Throw New Exception("Queue and Delay Result : Queue is Odd!")
        If Queue.queue.value < 0.0 Then Throw New Exception("Queue and Delay Result : Queue is Less than 0!")
        If Double.IsNaN(Delay.minute) Then Delay = New VehicleTotalDelay(9999999999.0, Kind.Hours)
        If Double.IsInfinity(Delay.minute) Then Delay = New VehicleTotalDelay(9999999999.0, Kind.Hours)

    End Sub

End Class
End Namespace
