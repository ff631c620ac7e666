' Gives two probability estimates used in opposing-flow gap acceptance. Each takes a follower
' flow, a lead flow whose reciprocal is a minimum headway, a signal-related duration and a
' departure probability, all read through their .second members. Both methods clamp the lead flow
' up to the follower flow (or throw in debug mode). Both return zero when the departure
' probability is tiny or the flows match. BunchedArrivalProbability uses one exponential decay;
' DelayedArrivalProbability builds a rate term u and returns 1 − e^−u.
Imports App.Common
Imports Cpdm.Units

Namespace OpposingFlowCapacity
Class GapAcceptanceCalculator
    Public Shared Function BunchedArrivalProbability(leadVehInfo As VehicleFlowRate, followVehInfo As VehicleFlowRate, signalDepartAnalysis As Duration, departProb_jp As Double) As Double
        Dim prob As Double

        Dim flowJ_hour_veh As Double
        Dim flowP_hour_veh As Double
        Dim gT_sec_veh As Double
        Dim flowJ_sec_veh As Double

        flowJ_hour_veh = followVehInfo.second
        flowP_hour_veh = leadVehInfo.second
        gT_sec_veh = signalDepartAnalysis.second

        ' A follower flow more than 0.0001 above the lead flow throws only when AppState.DebugMode
        ' is set. Otherwise the lead flow is raised to match, which makes the later product
        ' exactly 1 and sends the method to the zero branch.
        If (flowJ_hour_veh - flowP_hour_veh) > 0.0001 Then
            If AppState.DebugMode Then
                Throw New Exception("Saturation Flow MUST always be greater than or equal to vehicle flow")
            Else
                flowP_hour_veh = flowJ_hour_veh
            End If

        End If

        flowJ_sec_veh = 1 / flowP_hour_veh

        Dim pj = departProb_jp
        Const smallnumber = 0.000001

        ' The product is follower flow divided by lead flow, so it is 1 whenever the two flows are
        ' equal.
        If pj < smallnumber Or Math.Abs((flowJ_sec_veh * flowJ_hour_veh) - 1) < smallnumber Then
            'no vehicles are actually arriving with headway less than departure headway, something will break if we try to calc this, just assume prob is zero
            prob = 0

        ElseIf gT_sec_veh < flowJ_sec_veh Then
            ' A duration shorter than the headway returns 1 outright, with no exponential.
            prob = 1

        Else

            ' Example: follower 0.2 and lead 0.5 give headway 2. With duration 4 and pj 0.5, the
            ' exponent is 0.2 × (4 − 2) = 0.4 and the result is 0.5 × e^−0.4 ≈ 0.335.
            Dim exponent = flowJ_hour_veh * (gT_sec_veh - flowJ_sec_veh)
            Dim intermediate_prob = pj * Math.Exp(-exponent)

            ' limit probability to between 0 and one
            If intermediate_prob > 1 Then
                prob = 1
            Else
                prob = intermediate_prob
            End If

        End If

        Return prob

    End Function

    Public Shared Function DelayedArrivalProbability(leadVehInfo As VehicleFlowRate, followVehInfo As VehicleFlowRate, signalDepartAnalysis As Duration, departProb_jp As Double) As Double
        Dim prob As Double

        Dim flowJ_hour_veh As Double
        Dim flowP_hour_veh As Double
        Dim gT_sec_veh As Double
        Dim flowJ_sec_veh As Double

        flowJ_hour_veh = followVehInfo.second
        flowP_hour_veh = leadVehInfo.second
        gT_sec_veh = signalDepartAnalysis.second

        If (flowJ_hour_veh - flowP_hour_veh) > 0.0001 Then
            If AppState.DebugMode Then
                Throw New Exception("Saturation Flow MUST always be greater than or equal to vehicle flow")
            Else
                flowP_hour_veh = flowJ_hour_veh
            End If

        End If

        flowJ_sec_veh = 1 / flowP_hour_veh

        Dim pj = departProb_jp

        'Changed to use numerical approximation
        Dim numerator As Double
        Dim denominator As Double
        ' χ is computed before the guard below, so equal flows give it a zero divisor and an
        ' infinite or NaN value that the zero branch then discards. Example: pj 0.5, follower 0.2,
        ' headway 2 gives 0.1 / 0.6 ≈ 0.167.
        Dim χ As Double = pj * flowJ_hour_veh / (1 - (flowJ_sec_veh * flowJ_hour_veh))
        ' Stays 1 when χ is at or below 0.00001, so the result then falls back to 1 − e^−1 ≈
        ' 0.632.
        Dim uderiv As Double = 1
        Const smallnumber = 0.000000001

        If pj < smallnumber Or Math.Abs((flowJ_sec_veh * flowJ_hour_veh) - 1) < smallnumber Then
            prob = 0

        Else

            If χ > 0.00001 Then
                numerator = 1 - Math.Exp(-(gT_sec_veh - flowJ_sec_veh) * χ) - (gT_sec_veh * χ * Math.Exp(-χ * (gT_sec_veh - flowJ_sec_veh)))
                numerator = numerator / χ

                denominator = (pj * numerator) + flowJ_sec_veh
                denominator = denominator / (pj * Math.Exp(-χ * (gT_sec_veh - flowJ_sec_veh)))

                ' The general formula is replaced by 2 divided by the duration only when the
                ' duration is within 1e-9 of the headway and pj is within 1e-9 of 1.
                If (gT_sec_veh > (flowJ_sec_veh + smallnumber)) Or (pj < (1 - smallnumber)) Then
                    uderiv = (1 - (pj * Math.Exp(-χ * (gT_sec_veh - flowJ_sec_veh)))) / denominator

                Else
                    uderiv = 2 / gT_sec_veh
                End If
            End If

            Dim dx = 1 - Math.Exp(-uderiv)

            ' limit probability to between 0 and one
            If dx > 1 Then
                prob = 1
            Else
                prob = dx
            End If

        End If

        Return prob

    End Function

End Class
End Namespace
