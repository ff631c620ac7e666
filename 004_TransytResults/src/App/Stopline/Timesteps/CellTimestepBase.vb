' Abstract base for one cell's state in a timestep: its flow, occupancy, queue and maximum
' occupancy. The constructor stores the four inputs. Unless justPi is set, it rejects any value
' below -0.01. It then clamps all four at zero, so derived classes only ever see non-negative
' values. Derived classes must supply Dispose.
Namespace App.Stopline.Timesteps
Public MustInherit Class CellTimestepBase
    Public Sub New(flowIn As FrameworkModelUnits.Flow.UnitFlowPCU, occupancyIn As MeasureModel.Occupancy, queueIn As MeasureModel.Occupancy, maxOccupancyIn As MeasureModel.Occupancy, justPi As Boolean)
        Flow = flowIn
        Occupancy = occupancyIn
        Queue = queueIn
        MaxOccupancy = maxOccupancyIn
        If Not justPi Then
            ' The -0.01 tolerance lets small negative noise through: -0.005 passes and becomes
            ' zero below, while -0.02 throws.
            If Flow.hour < -0.01 Then Throw New ArgumentException("ERROR: Cell Flow is less than -0.01 this should never happen!!")
            If Occupancy.value < -0.01 Then Throw New ArgumentException("ERROR: Cell Occupancy is less than -0.01 this should never happen!!")
            If Queue.value < -0.01 Then Throw New ArgumentException("ERROR: Cell Queue is less than -0.01 this should never happen!!")
            If MaxOccupancy.value < -0.01 Then Throw New ArgumentException("ERROR: Cell Max Occupancy is less than -0.01 this should never happen!!")
        End If
        ' Clamping also runs when justPi skips the checks, so larger negatives are zeroed silently
        ' rather than rejected.
        Flow = FrameworkModelUnits.Flow.UnitFlowPCU.Max(Flow, FrameworkModelUnits.Flow.UnitFlowPCU.Zero)
        Occupancy = MeasureModel.Occupancy.Max(Occupancy, MeasureModel.Occupancy.Zero)
        Queue = MeasureModel.Occupancy.Max(Queue, MeasureModel.Occupancy.Zero)
        MaxOccupancy = MeasureModel.Occupancy.Max(MaxOccupancy, MeasureModel.Occupancy.Zero)
    End Sub
    Public ReadOnly Flow As FrameworkModelUnits.Flow.UnitFlowPCU
    Public ReadOnly Occupancy As MeasureModel.Occupancy
    Public ReadOnly Queue As MeasureModel.Occupancy
    Public ReadOnly MaxOccupancy As MeasureModel.Occupancy
    Public MustOverride Sub Dispose()
End Class
End Namespace
