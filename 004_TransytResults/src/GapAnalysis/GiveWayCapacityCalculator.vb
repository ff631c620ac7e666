Imports Cpdm.Units
Imports FrameworkModelUnits.Flow
Imports MeasureModel

Namespace GapAnalysis
    ''' <summary>
    ''' Capacity of traffic giving way, from the share of time the traffic it yields to is flowing
    ''' (its flow over its go flow, about one when that stream is saturated).
    ''' </summary>
    Friend Class GiveWayCapacityCalculator

        ''' <summary>
        ''' A stopline whose view is blocked by another can only use the time that stopline is not
        ''' discharging.
        ''' </summary>
        Public Shared Function ApplyVisibility(ByVal ratio As Double, ByVal capacity As UnitFlowPCU) As UnitFlowPCU
            Return UnitFlowPCU.Multiply(capacity, Math.Max(0.0, 1.0 - ratio))
        End Function

        ''' <summary>
        ''' The RR67 saturation flow of opposed turning traffic, in gaps of the opposing flow:
        ''' S = (S0 - 230) / (1 + (T - 1) f), with T = 1 + 1.5 / r + t1 / t2, t1 = 12 X² / (1 + 0.6
        ''' (1 - f) N), t2 = 1 - (f X)², X the opposing ratio (below one), f the share opposed, r the
        ''' turning radius in metres and N the storage spaces ahead of the give-way line. The 230
        ''' pcu/h comes off once, for the first opposing stopline; each later one reduces the result
        ''' again.
        ''' </summary>
        Public Shared Function ComputeCapacity(ByVal capacity As UnitFlowPCU, ByVal ratio As Double, ByVal turningRadius As Double, ByVal shareOpposed As Double, ByVal storage As Occupancy, ByVal isFirst As Boolean) As UnitFlowPCU
            Dim opposing As Double = Math.Min(Math.Max(ratio, 0.0), 0.999)
            Dim t1 As Double = 12.0 * opposing ^ 2 / (1.0 + 0.6 * (1.0 - shareOpposed) * storage.value)
            Dim t2 As Double = 1.0 - (shareOpposed * opposing) ^ 2
            Dim turning As Double = 0.0
            If turningRadius > 0.0 Then turning = 1.5 / turningRadius
            Dim factor As Double = 1.0 + turning + t1 / t2
            Dim baseFlow As Double = capacity.hour
            If isFirst Then baseFlow -= 230.0
            baseFlow = Math.Max(0.0, baseFlow)
            Return New UnitFlowPCU(baseFlow / (1.0 + (factor - 1.0) * shareOpposed), Kind.Hours)
        End Function

    End Class
End Namespace
