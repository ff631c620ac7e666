' Computes random stops for a flow over one cycle's share of the network's time segment and
' returns them as a DelayResult in seconds. Zero flow gives 0, and a non-finite result throws.
Namespace GapAnalysis
    Friend Class RandomStopCalculator
        Public Shared Function CalculateRandomStops(network As NetworkModel.SignalizedNetwork, cycles As Integer, zeroWhenNoCycles As Boolean, flow As Cpdm.Units.FlowRate, fraction As MeasureModel.Fraction) As Cpdm.Units.DelayResult
            Dim result As Cpdm.Units.DelayResult
            Dim timeMinutes As Double = flow.veh.hour
            Dim pcuFlow As Double = flow.pcu.hour
            Dim timeMinutes2 As Double = network.timeSegmentLength.hour
            timeMinutes2 /= cycles
            ' With no cycles the result is 0 if the caller asked for that. Otherwise the whole
            ' segment counts as one cycle, replacing the infinite value from the division above.
            If cycles = 0 And zeroWhenNoCycles Then
                result = New Cpdm.Units.DelayResult(0.0, Cpdm.Units.Kind.Seconds)
            Else
                If cycles = 0 Then
                    cycles = 1
                    timeMinutes2 = network.timeSegmentLength.hour
                End If
                ' Returning early here keeps zero flow out of the exponent's denominator.
                If timeMinutes = 0.0 Then
                    result = New Cpdm.Units.DelayResult(0.0, Cpdm.Units.Kind.Seconds)
                Else
                    ' E.g. flow 1800, cycle 0.25 h and fraction 900: 1 - exp(-1) ≈ 0.632, times
                    ' 1800 / 1800 gives 0.632.
                    Dim stops As Double = (1.0 - Math.Exp(fraction.value / (-2.0 * timeMinutes2 * timeMinutes))) * timeMinutes / 1800.0
                    If Double.IsNaN(stops) Or Double.IsInfinity(stops) Then
                        Throw New Exception("ERROR: Unable to Calculate Random Stops")
                    Else
                        result = New Cpdm.Units.DelayResult(stops, Cpdm.Units.Kind.Seconds)
                    End If
                End If
            End If
            Return result
        End Function
    End Class
End Namespace
