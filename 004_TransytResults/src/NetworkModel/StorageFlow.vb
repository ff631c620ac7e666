' Releases a finite store at a fixed capacity per network timestep until the store runs out.
' ResetStorage refills it, and the constructor calls it once.
Namespace NetworkModel
Public Class StorageFlow

    Public ReadOnly Network As SignalizedNetwork

    Public ReadOnly Capacity As FrameworkModelUnits.Flow.UnitFlowPCU

    Public ReadOnly Storage As MeasureModel.Occupancy
    Private _remainingStorage As MeasureModel.Occupancy

    Public Sub New(networkIn As SignalizedNetwork, capacityIn As FrameworkModelUnits.Flow.UnitFlowPCU, storageIn As MeasureModel.Occupancy)
        Network = networkIn
        Capacity = capacityIn
        Storage = storageIn
        ResetStorage()
    End Sub

    Public Sub Dispose()
    End Sub

    Public Sub ResetStorage()
        _remainingStorage = Storage
    End Sub

    Public Function ReleaseFlow() As FrameworkModelUnits.Flow.UnitFlowPCU
        If _remainingStorage.value = 0.0 Then
            Return FrameworkModelUnits.Flow.UnitFlowPCU.Zero
        End If
        Dim flowPerCycleUnit As MeasureModel.Occupancy = FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(Capacity, Network.TimestepLength)
        ' The fraction of one full step that the remaining store can supply, clamped to 0..1. With
        ' 0.5 per step and 1.2 stored, the releases are full, full, then 0.4 of Capacity, which
        ' leaves 0.
        Dim num As Double = _remainingStorage / flowPerCycleUnit
        num = Math.Max(Math.Min(num, 1.0), 0.0)
        _remainingStorage -= flowPerCycleUnit * num
        Return Capacity * num
    End Function

End Class
End Namespace
