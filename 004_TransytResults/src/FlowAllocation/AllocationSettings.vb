Namespace FlowAllocation
''' <summary>
''' The timings a flow allocation runs over: the modelled period and the network cycle time.
''' </summary>
Public Class AllocationSettings

    Public ReadOnly Property ModelledTimePeriod As Cpdm.Units.Duration
    Public ReadOnly Property CycleTime As Cpdm.Units.Duration

    Public Sub New(ByVal modelledPeriodIn As Cpdm.Units.Duration, ByVal cycleTimeIn As Cpdm.Units.Duration)
        ModelledTimePeriod = modelledPeriodIn
        CycleTime = cycleTimeIn
    End Sub

End Class
End Namespace
