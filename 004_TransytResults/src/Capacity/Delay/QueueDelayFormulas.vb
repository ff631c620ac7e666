' Computes queue lengths and delays for a traffic stream from demand flow, capacity flow, a random
' factor, a time period and a starting queue, plus a closed-form random-plus-oversaturation value.
' Each public Compute method turns unit objects into hourly doubles and takes the demand/capacity
' ratio from ComputeFlowRatio. It then hands off to a private piecewise routine that picks a
' regime by comparing the starting queue with a baseline queue. Those routines map a queue to an
' elapsed time on a growth curve and evaluate quadratic-root formulas one period later, through
' checked wrappers that throw on NaN or infinity. The plain family uses CalcDelay, CalcQueueAtTime
' and CalcDelay2; the Alternate family uses CalcQueue3, CalcQueueAtTimeAlternate and
' CalcQueueAndDelay3, and its baseline adds the flow ratio.
Namespace Capacity.Delay
Class QueueDelayFormulas
    ''' <summary>
    ''' Selects the closed form in ComputeRandomPlusOversat: Deterministic uses a quarter of the
    ''' period with a 4·demand/T term, and Stochastic uses half the period with a 2·demand/T term.
    ''' </summary>
    Enum DelayDistribution
        Deterministic = 0
        Stochastic = 1
    End Enum

    ''' <summary>
    ''' With x = demand − capacity in vehicles per hour, returns T/2·(sqrt(x^2 + 2·demand/T) + x)
    ''' for Stochastic or T/4·(sqrt(x^2 + 4·demand/T) + x) for Deterministic. Example: Stochastic, T
    ''' 1, demand 190, capacity 0 gives x 190 and 0.5·(sqrt(36480) + 190) ≈ 190.498, while
    ''' Deterministic gives about 95.5. When demand is far below capacity, the root nearly equals
    ''' |x| and cancels x, so the result falls toward zero (0.156 in the second self test).
    ''' </summary>
    Public Shared Function ComputeRandomPlusOversat(ByVal distribution As DelayDistribution, ByVal timePeriod As Cpdm.Units.Duration, ByVal demandRate As Cpdm.Units.VehicleFlowRate, ByVal capacityRate As Cpdm.Units.VehicleFlowRate) As Double
        Dim c_excess As Double = demandRate.hour - capacityRate.hour
        Dim calc As Double = 0
        If distribution = DelayDistribution.Deterministic Then
            calc = timePeriod.hour / 4 * (Math.Sqrt(c_excess ^ 2 + 4 * demandRate.hour / timePeriod.hour) + c_excess)
        Else
            calc = timePeriod.hour / 2 * (Math.Sqrt(c_excess ^ 2 + 2 * demandRate.hour / timePeriod.hour) + c_excess)
        End If

        ' A zero period turns the product into 0·infinity or 0/0, so NaN reaches this check and is
        ' raised as an exception instead of being returned.
        If System.Double.IsNaN(calc) Then : Throw New Exception("ERROR: Unable to calculate Random Plus Oversat") : End If
        Return calc
    End Function

    ''' <summary>
    ''' Wraps the same number as a Fraction so callers can treat it as a queue quantity; the self
    ''' tests expect it to equal the delay form.
    ''' </summary>
    Public Shared Function ComputeRandomPlusOversatQuantity(ByVal distribution As DelayDistribution, ByVal timePeriod As Cpdm.Units.Duration, ByVal demandRate As Cpdm.Units.VehicleFlowRate, ByVal capacityRate As Cpdm.Units.VehicleFlowRate) As MeasureModel.Fraction
        Return New MeasureModel.Fraction(ComputeRandomPlusOversat(distribution, timePeriod, demandRate, capacityRate))
    End Function

    ''' <summary>
    ''' The identical hour value becomes a total delay and then a delay rate, both tagged in hours,
    ''' so quantity and delay agree numerically (190.498 in the first self test).
    ''' </summary>
    Public Shared Function ComputeRandomPlusOversatDelay(ByVal distribution As DelayDistribution, ByVal timePeriod As Cpdm.Units.Duration, ByVal demandRate As Cpdm.Units.VehicleFlowRate, ByVal capacityRate As Cpdm.Units.VehicleFlowRate) As DelayMetrics.VehicleDelayRate
        Return New DelayMetrics.VehicleDelayRate(New DelayMetrics.VehicleTotalDelay(ComputeRandomPlusOversat(distribution, timePeriod, demandRate, capacityRate), Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Hours)
    End Function

    ''' <summary>
    ''' Plain-family average delay over the period: converts rates and the period to hourly doubles
    ''' and takes the ratio, then lets CalculateRandomDelay choose a regime from the initial queue.
    ''' For zero capacity, demand 190, one hour and an empty queue, it returns 95, the mean of a
    ''' queue rising from 0 to 190.
    ''' </summary>
    Public Shared Function ComputeRandomDelay(ByVal randomFactor As Double, ByVal capacityRate As Cpdm.Units.VehicleFlowRate, ByVal demandRate As Cpdm.Units.VehicleFlowRate, ByVal timePeriod As Cpdm.Units.Duration, ByVal initialQueue As MeasureModel.Fraction) As DelayMetrics.VehicleDelayRate
        Dim c_ratio As Double = ComputeFlowRatio(capacityRate, demandRate)
        Dim c_delay As Double = CalculateRandomDelay(randomFactor, c_ratio, capacityRate.hour, demandRate.hour, timePeriod.hour, initialQueue.value)

        ' A zero period makes the windowed average 0/0, so the NaN is caught here and rethrown
        ' with a message.
        If System.Double.IsNaN(c_delay) Then : Throw New Exception("ERROR: Unable to Calculate Random Delay.") : End If
        Return New DelayMetrics.VehicleDelayRate(New DelayMetrics.VehicleTotalDelay(c_delay, Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Hours)
    End Function

    ''' <summary>
    ''' Same shape as ComputeRandomDelay but routed through CalculateDelay, the Alternate family;
    ''' the first self-test inputs also give 95 here.
    ''' </summary>
    Public Shared Function ComputeRandomDelayAlternate(ByVal randomFactor As Double, ByVal capacityRate As Cpdm.Units.VehicleFlowRate, ByVal demandRate As Cpdm.Units.VehicleFlowRate, ByVal timePeriod As Cpdm.Units.Duration, ByVal initialQueue As MeasureModel.Fraction) As DelayMetrics.VehicleDelayRate
        Dim c_ratio As Double = ComputeFlowRatio(capacityRate, demandRate)
        Dim c_delay As Double = CalculateDelay(randomFactor, c_ratio, capacityRate.hour, demandRate.hour, timePeriod.hour, initialQueue.value)

        If System.Double.IsNaN(c_delay) Then : Throw New Exception("ERROR: Unable to Calculate Random Delay.") : End If
        Return New DelayMetrics.VehicleDelayRate(New DelayMetrics.VehicleTotalDelay(c_delay, Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Hours)
    End Function

    ''' <summary>
    ''' Returns the queue at the end of the period from CalculateRandomQueueLength as a Fraction;
    ''' zero capacity with demand 190 over one hour from empty gives 190, every arrival still
    ''' queued.
    ''' </summary>
    Public Shared Function ComputeRandomQueue(ByVal randomFactor As Double, ByVal capacityRate As Cpdm.Units.VehicleFlowRate, ByVal demandRate As Cpdm.Units.VehicleFlowRate, ByVal timePeriod As Cpdm.Units.Duration, ByVal initialQueue As MeasureModel.Fraction) As MeasureModel.Fraction
        Dim c_ratio As Double = ComputeFlowRatio(capacityRate, demandRate)
        Dim c_Queue As Double = CalculateRandomQueueLength(randomFactor, c_ratio, capacityRate.hour, demandRate.hour, timePeriod.hour, initialQueue.value)

        If System.Double.IsNaN(c_Queue) Then : Throw New Exception("ERROR: Unable to Calculate Random Queue") : End If
        Return New MeasureModel.Fraction(c_Queue)
    End Function

    ''' <summary>
    ''' Alternate counterpart of ComputeRandomQueue through CalculateRandomQueueLengthAlternate; it
    ''' gives 190 for the same first self-test inputs.
    ''' </summary>
    Public Shared Function ComputeRandomQueueAlternate(ByVal randomFactor As Double, ByVal capacityRate As Cpdm.Units.VehicleFlowRate, ByVal demandRate As Cpdm.Units.VehicleFlowRate, ByVal timePeriod As Cpdm.Units.Duration, ByVal initialQueue As MeasureModel.Fraction) As MeasureModel.Fraction
        Dim c_ratio As Double = ComputeFlowRatio(capacityRate, demandRate)
        Dim c_Queue As Double = CalculateRandomQueueLengthAlternate(randomFactor, c_ratio, capacityRate.hour, demandRate.hour, timePeriod.hour, initialQueue.value)

        If System.Double.IsNaN(c_Queue) Then : Throw New Exception("ERROR: Unable to Calculate Random Queue") : End If
        Return New MeasureModel.Fraction(c_Queue)
    End Function

    ''' <summary>
    ''' Returns demand/capacity with fixed overrides. Zero capacity gives 999999, so callers take
    ''' their ratio ≥ 1 branch. Zero demand gives 0, and that check runs last, so it wins when both
    ''' are zero. The division runs first, but on Double it yields infinity or NaN rather than
    ''' throwing, and the override replaces it. Example: demand 50 and capacity 100 give 0.5.
    ''' </summary>
    Public Shared Function ComputeFlowRatio(ByVal capacityRate As Cpdm.Units.VehicleFlowRate, ByVal demandRate As Cpdm.Units.VehicleFlowRate) As Double
        Dim calc As Double = demandRate.hour / capacityRate.hour
        If capacityRate.hour = 0 Then
            calc = 999999
        End If
        If demandRate.hour = 0 Then
            calc = 0
        End If
        Return calc
    End Function

    ''' <summary>
    ''' Alternate-family average delay, chosen by where meanQueue sits relative to baseline =
    ''' r·x^2/(1 − x) + x. When oversaturated or below baseline, it converts the queue to an elapsed
    ''' time t2 and averages F = CalculateQueueAndDelay3 over [t2, t2 + T] as (F(t2+T)·(t2+T) −
    ''' F(t2)·t2)/T. Between the baseline and twice the baseline it mirrors that about 2·baseline.
    ''' Above twice the baseline it drains the queue linearly at capacity·(gamma − x).
    ''' </summary>
    Private Shared Function CalculateDelay(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, timePeriod As Double, meanQueue As Double) As Double
        Dim calc As Double
        If flowRatio >= 1 Then
            ' CalculateQueue3 gives the elapsed time at which the Alternate curve reaches
            ' meanQueue, so adding T places the window end one period later; an empty queue maps
            ' to time 0.
            Dim c_max_delay As Double = CalculateQueue3(randomFactor, flowRatio, capacityFlow, demandFlow, meanQueue) + timePeriod

            ' t2 is the CalculateQueue3 time itself, so the averaging window is exactly T long.
            Dim t2 As Double = c_max_delay - timePeriod
            ' Example: zero capacity, demand 190, r 0.5, T 1 and an empty queue give t2 0 and
            ' window end 1; F(1) is 95 and the t2 term is multiplied by 0, so the result is 95.
            calc = (CalculateQueueAndDelay3(randomFactor, flowRatio, capacityFlow, demandFlow, c_max_delay) * c_max_delay - CalculateQueueAndDelay3(randomFactor, flowRatio, capacityFlow, demandFlow, t2) * t2) / timePeriod
        Else
            ' For r 0.5 and x 0.5 the baseline is 0.25 + 0.5 = 0.75; this branch has x < 1, so the
            ' 1 − x divisor is positive.
            Dim q_baseline As Double = randomFactor * flowRatio ^ 2 / (1 - flowRatio) + flowRatio
            ' A queue within 0.001 of the baseline counts as steady, and the baseline is returned
            ' without evaluating any curve.
            If Math.Abs(meanQueue - q_baseline) < 0.001 Then
                calc = q_baseline
            ElseIf meanQueue < q_baseline Then
                ' A queue below baseline is still on the rising part of the curve, so the same
                ' windowed average as the oversaturated branch applies.
                Dim c_max_delay As Double = CalculateQueue3(randomFactor, flowRatio, capacityFlow, demandFlow, meanQueue) + timePeriod

                Dim t2 As Double = c_max_delay - timePeriod
                calc = (CalculateQueueAndDelay3(randomFactor, flowRatio, capacityFlow, demandFlow, c_max_delay) * c_max_delay - CalculateQueueAndDelay3(randomFactor, flowRatio, capacityFlow, demandFlow, t2) * t2) / timePeriod
            ElseIf meanQueue <= 2 * q_baseline Then
                ' mean queue lies between q_baseline and 2 * q_baseline. 

                Dim c_max_delay As Double = CalculateQueue3(randomFactor, flowRatio, capacityFlow, demandFlow, 2 * q_baseline - meanQueue) + timePeriod


                Dim t2 As Double = c_max_delay - timePeriod
                ' The curve is started from the reflected queue 2·baseline − meanQueue and the
                ' average is mirrored back by subtracting from 2·baseline; with baseline 0.75 and
                ' meanQueue 1.0 the curve starts from 0.5.
                calc = 2 * q_baseline - (CalculateQueueAndDelay3(randomFactor, flowRatio, capacityFlow, demandFlow, c_max_delay) * c_max_delay - CalculateQueueAndDelay3(randomFactor, flowRatio, capacityFlow, demandFlow, t2) * t2) / timePeriod
            Else
                ' gamma is the flow ratio whose Alternate baseline equals meanQueue m: r·g^2/(1 −
                ' g) + g = m rearranges to (1 − r)·g^2 − (m + 1)·g + m = 0, and the smaller root
                ' is used.
                Dim gamma As Double

                ' And binds tighter than Or, so the quadratic is used for 1e-7 < r < 0.999999 or r
                ' ≥ 1.000001. Near r 1 it divides by almost zero, so the linear solution m/(m + 1)
                ' is used, and r at or below 1e-7 takes gamma 1. Example: m 3, r 0.5 gives (4 −
                ' sqrt(16 − 6))/1 ≈ 0.838.
                If randomFactor > 0.0000001 And randomFactor < 0.999999 Or randomFactor >= 1.000001 Then
                    gamma = (meanQueue + 1 - ((meanQueue + 1) ^ 2 - 4 * meanQueue * (1 - randomFactor)) ^ 0.5) / (2 * (1 - randomFactor))
                ElseIf randomFactor >= 0.999999 And randomFactor < 1.000001 Then
                    gamma = meanQueue / (meanQueue + 1)
                Else
                    gamma = 1
                End If

                ' Time s to drain from meanQueue down to 2·baseline at the linear rate
                ' capacity·(gamma − x); m 10, 2·baseline 2, capacity 100 and gamma − x 0.04 drain
                ' at 4 per hour and take 2 hours.
                Dim c_queue_section As Double = (meanQueue - 2 * q_baseline) / (capacityFlow * (gamma - flowRatio))
                If c_queue_section < timePeriod Then
                    ' The drain ends inside the period, so the average sums the trapezoid 0.5·(m +
                    ' 2·baseline)·s, the level 2·baseline over the rest, less the curve term over
                    ' T − s, all divided by T.
                    calc = (0 + 0.5 * (meanQueue + 2 * q_baseline) * c_queue_section + 2 * q_baseline * (timePeriod - c_queue_section) - (timePeriod - c_queue_section) * CalculateQueueAndDelay3(randomFactor, flowRatio, capacityFlow, demandFlow, timePeriod - c_queue_section)) / timePeriod
                Else
                    ' The drain lasts the whole period, so the mean is the midpoint of the linear
                    ' fall; with the numbers above and T 1 that is 10 − 0.5·1·4 = 8.
                    calc = meanQueue - 0.5 * timePeriod * capacityFlow * (gamma - flowRatio)
                End If
            End If
        End If

        Return calc
    End Function

    ''' <summary>
    ''' Plain-family counterpart of CalculateDelay. Its baseline r·x^2/(1 − x) has no + x term,
    ''' CalcDelay maps a queue to a time, CalculateDelay2 is the averaged curve, and gamma solves
    ''' r·g^2/(1 − g) = m.
    ''' </summary>
    Private Shared Function CalculateRandomDelay(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, timePeriod As Double, meanQueue As Double) As Double
        Dim calc As Double
        If flowRatio >= 1 Then
            Dim c_max_delay As Double = CalcDelay(randomFactor, flowRatio, capacityFlow, demandFlow, meanQueue) + timePeriod
            ' The windowed average is skipped only when both r and capacity are at most 1e-5; then
            ' the result is meanQueue plus half the period's arrivals, e.g. 0 + 0.5·190·1 = 95.
            If randomFactor > 0.00001 Or capacityFlow > 0.00001 Then
                Dim t2 As Double = c_max_delay - timePeriod
                calc = (CalculateDelay2(randomFactor, flowRatio, capacityFlow, demandFlow, c_max_delay) * c_max_delay - CalculateDelay2(randomFactor, flowRatio, capacityFlow, demandFlow, t2) * t2) / timePeriod
            Else
                calc = meanQueue + 0.5 * demandFlow * timePeriod
            End If
        Else

            ' This calculation determines which part of the queue forming process we are currently at and calculates the 
            ' appropriate delay
            Dim q_baseline As Double = randomFactor * flowRatio ^ 2.0# / (1 - flowRatio)

            ' CHECK to see if the current queue is at the 'baseline' level.
            If Math.Abs(meanQueue - q_baseline) < 0.001 Then
                ' Example baseline: r 0.5 and x 0.5 give 0.5·0.25/0.5 = 0.25.
                calc = q_baseline

            ElseIf meanQueue < q_baseline Then
                ' Below baseline, CalcDelay gives the time at which the plain curve reaches
                ' meanQueue, and the average runs one period from there.
                Dim c_max_delay As Double = CalcDelay(randomFactor, flowRatio, capacityFlow, demandFlow, meanQueue) + timePeriod
                Dim t2 As Double = c_max_delay - timePeriod
                calc = (CalculateDelay2(randomFactor, flowRatio, capacityFlow, demandFlow, c_max_delay) * c_max_delay - CalculateDelay2(randomFactor, flowRatio, capacityFlow, demandFlow, t2) * t2) / timePeriod

            ElseIf meanQueue <= 2 * q_baseline Then
                ' mean queue lies between q_baseline and 2 * q_baseline. 

                Dim c_max_delay As Double = CalcDelay(randomFactor, flowRatio, capacityFlow, demandFlow, 2 * q_baseline - meanQueue) + timePeriod
                Dim t2 As Double = c_max_delay - timePeriod
                ' Mirrors the rising-curve average about 2·baseline, as in CalculateDelay.
                calc = 2 * q_baseline - (CalculateDelay2(randomFactor, flowRatio, capacityFlow, demandFlow, c_max_delay) * c_max_delay - CalculateDelay2(randomFactor, flowRatio, capacityFlow, demandFlow, t2) * t2) / timePeriod

            Else   ' mean_queue > 2 * q_baseline
                ' gamma solves r·g^2 + m·g − m = 0 with the positive root; m 1 and r 0.5 give (−1
                ' + sqrt(3))/1 ≈ 0.732.
                Dim gamma As Double

                ' The positive-root form divides by 2r, so r at or below 1e-7 switches to the
                ' quadratic that divides by 1 − r instead.
                If randomFactor > 0.0000001 Then
                    gamma = (-meanQueue + (meanQueue ^ 2 + 4 * meanQueue * randomFactor) ^ 0.5) / (2 * randomFactor)
                Else
                    gamma = (meanQueue + 1 - ((meanQueue + 1) ^ 2 - 4 * meanQueue * (1 - randomFactor)) ^ 0.5) / (2 * (1 - randomFactor))
                End If


                ' Drain time to 2·baseline at rate capacity·(gamma − x), with gamma from the plain
                ' baseline.
                Dim c_queue_section As Double = (meanQueue - 2 * q_baseline) / (capacityFlow * (gamma - flowRatio))
                If c_queue_section < timePeriod Then
                    ' Same split as CalculateDelay: trapezoid for the drain, then the level
                    ' 2·baseline less the CalculateDelay2 term over T − s.
                    calc = (0 + 0.5 * (meanQueue + 2 * q_baseline) * c_queue_section + 2 * q_baseline * (timePeriod - c_queue_section) - (timePeriod - c_queue_section) * CalculateDelay2(randomFactor, flowRatio, capacityFlow, demandFlow, timePeriod - c_queue_section)) / timePeriod
                Else
                    ' Linear fall for the whole period, averaged at its midpoint.
                    calc = meanQueue - 0.5 * timePeriod * capacityFlow * (gamma - flowRatio)
                End If
            End If
        End If
        Return calc
    End Function

#Region "Section: Queue and Delay Equations"

    ''' <summary>
    ''' Checked wrapper: NaN or infinity from CalcDelay2 becomes an exception, so a bad curve value
    ''' stops the calculation instead of entering the averaged delay.
    ''' </summary>
    Private Shared Function CalculateDelay2(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, elapsed As Double) As Double
        Dim calc As Double = CalcDelay2(randomFactor, flowRatio, capacityFlow, demandFlow, elapsed)
        If Double.IsNaN(calc) Then : Throw New Exception("Error in Delay Calculation") : End If
        If Double.IsInfinity(calc) Then : Throw New Exception("Error in Delay Calculation") : End If
        Return calc
    End Function

    ''' <summary>
    ''' Evaluates the plain averaged-delay curve at one elapsed time as a root of X^2 + bX − c/4 =
    ''' 0, with b and c already divided by capacity·elapsed − 2r. Example: capacity 0, demand 190, r
    ''' 0.5, elapsed 1 give b = 380/−2 = −190 and c = 36100/−1 = −36100, so a is 0 and the result is
    ''' 0.5·(0 + 190) = 95.
    ''' </summary>
    Private Shared Function CalcDelay2(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, elapsed As Double) As Double
        Dim calc As Double
        ' t1 stays 0, so every term carrying it drops out and b's numerator reduces to
        ' (capacity·t)^2 − capacity·demand·t^2 + 4r·demand·t.
        Dim t1 As Double = 0
        Dim b As Double = 0
        Dim c As Double = 0

        ' Within 1e-5 of a zero divisor the else branch runs, so b and c are never divided by a
        ' near-zero value.
        If Math.Abs((capacityFlow * elapsed - 2 * randomFactor)) > 0.00001 Then
            b = (capacityFlow * elapsed) ^ 2 - capacityFlow * demandFlow * elapsed ^ 2 + 2 * (2 * randomFactor * demandFlow * elapsed - t1 * capacityFlow * elapsed) + 8 * randomFactor * t1
            b = b / (2 * (capacityFlow * elapsed - 2 * randomFactor))

            c = 2 * randomFactor * (2 * t1 + demandFlow * elapsed) ^ 2
            c = c / (capacityFlow * elapsed - 2 * randomFactor)

            Dim a As Double
            a = b ^ 2 + c

            ' Rounding can leave a slightly negative discriminant; values down to −1e-4 are
            ' clamped to 0 because a negative base raised to 0.5 gives NaN.
            If a < 0 And a > -0.0001 Then
                a = 0
            End If

            ' The root sign follows the divisor: above 1e-5 it takes +sqrt(a), otherwise −sqrt(a).
            If capacityFlow * elapsed - 2 * randomFactor > 0.00001 Then
                calc = 0.5 * ((a) ^ 0.5 - b)
            Else
                calc = 0.5 * (-(a) ^ 0.5 - b)
            End If

        Else
            ' With a degenerate divisor and positive capacity·r, the undivided c over b is
            ' returned; otherwise the result is half of demand·elapsed.
            If capacityFlow * randomFactor > 0 Then
                b = (capacityFlow * elapsed) ^ 2 - capacityFlow * demandFlow * elapsed ^ 2 + 2 * (2 * randomFactor * demandFlow * elapsed - t1 * capacityFlow * elapsed) + 8 * randomFactor * t1
                c = 2 * randomFactor * (2 * t1 + demandFlow * elapsed) ^ 2
                calc = c / b
            Else
                calc = t1 + demandFlow * elapsed / 2
            End If
        End If
        Return calc
    End Function

    ''' <summary>
    ''' Same NaN and infinity guard, for CalcQueueAndDelay3.
    ''' </summary>
    Private Shared Function CalculateQueueAndDelay3(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, elapsed As Double) As Double
        Dim calc As Double = CalcQueueAndDelay3(randomFactor, flowRatio, capacityFlow, demandFlow, elapsed)
        If Double.IsNaN(calc) Then : Throw New Exception("Error in Delay Calculation") : End If
        If Double.IsInfinity(calc) Then : Throw New Exception("Error in Delay Calculation") : End If
        Return calc
    End Function

    ''' <summary>
    ''' Same root shape as CalcDelay2. Capacity 0, demand 190, randomFactor 0.5 and one
    ''' hour give b = -190, a = 0 and 0.5*(0 + 190) = 95.
    ''' </summary>
    Private Shared Function CalcQueueAndDelay3(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, elapsed As Double) As Double
        Dim calc As Double
        ' The divisor here is capacity·elapsed + 2(1 − r); within 1e-5 of zero the result is
        ' simply half of demand·elapsed.
        If Math.Abs((capacityFlow * elapsed + 2 * (1 - randomFactor))) > 0.00001 Then
            Dim t1 As Double = 0
            Dim b As Double = 0
            Dim c As Double = 0

            ' With t1 at 0, the (t1 − 1) factor contributes +2·capacity·elapsed, and the last term
            ' becomes −4(1 − r)·demand·elapsed.
            b = (capacityFlow * elapsed) ^ 2 - capacityFlow * demandFlow * elapsed ^ 2 - 2 * (t1 - 1) * capacityFlow * elapsed - 4 * (1 - randomFactor) * (t1 + demandFlow * elapsed)
            b = b / (2 * (capacityFlow * elapsed + 2 * (1 - randomFactor)))

            c = 2 * (2 * t1 + demandFlow * elapsed) * (capacityFlow * elapsed - (1 - randomFactor) * (2 * t1 + demandFlow * elapsed))
            c = c / (capacityFlow * elapsed + 2 * (1 - randomFactor))

            Dim a As Double
            a = b ^ 2 + c
            If a < 0 And Math.Abs(a) < 0.0001 Then
                a = 0
            End If

            ' Unlike CalcDelay2, the sign test is a strict comparison with 0 rather than with a
            ' tolerance.
            If capacityFlow * elapsed + 2 * (1 - randomFactor) > 0 Then
                calc = 0.5 * ((a) ^ 0.5 - b)
            Else
                calc = 0.5 * (-(a) ^ 0.5 - b)
            End If
        Else
            calc = 0 + demandFlow * elapsed / 2
        End If
        Return calc
    End Function

#End Region

#Region "Section: Queue Calculation"

    ''' <summary>
    ''' Plain-family queue at the end of the period. It uses the same regime split as
    ''' CalculateRandomDelay but returns a single curve value instead of a window average.
    ''' Oversaturated and below-baseline queues read CalculateQueueAtTime one period after the
    ''' CalcDelay time for meanQueue.
    ''' </summary>
    Private Shared Function CalculateRandomQueueLength(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, timePeriod As Double, meanQueue As Double) As Double
        Dim calc As Double
        If flowRatio >= 1 Then
            ' First self test: zero capacity and an empty queue give time 0 + 1, and
            ' CalculateQueueAtTime at 1 with demand 190 returns 190.
            Dim c_time As Double = CalcDelay(randomFactor, flowRatio, capacityFlow, demandFlow, meanQueue) + timePeriod
            calc = CalculateQueueAtTime(randomFactor, flowRatio, capacityFlow, demandFlow, c_time)
        Else
            Dim q_baseline As Double = randomFactor * flowRatio ^ 2 / (1 - flowRatio)

            ' CHECK to see if the current queue is at the 'baseline' level.
            If Math.Abs(meanQueue - q_baseline) < 0.001 Then
                calc = q_baseline
            ElseIf meanQueue < q_baseline Then
                Dim c_time As Double = CalcDelay(randomFactor, flowRatio, capacityFlow, demandFlow, meanQueue) + timePeriod
                calc = CalculateQueueAtTime(randomFactor, flowRatio, capacityFlow, demandFlow, c_time)
            ElseIf meanQueue <= 2 * q_baseline Then
                ' mean queue lies between q_baseline and 2 * q_baseline. 
                Dim c_time As Double = CalcDelay(randomFactor, flowRatio, capacityFlow, demandFlow, 2 * q_baseline - meanQueue) + timePeriod
                ' Between baseline and twice baseline the curve runs from the reflected queue and
                ' is mirrored back about 2·baseline.
                calc = 2 * q_baseline - CalculateQueueAtTime(randomFactor, flowRatio, capacityFlow, demandFlow, c_time)
            Else    ' meanQueue > 2 * q_baseline
                Dim gamma As Double

                ' Same gamma as the main branch of CalculateRandomDelay, but r at or below 1e-7
                ' takes gamma 1.
                If randomFactor > 0.0000001 Then
                    gamma = (-meanQueue + (meanQueue ^ 2 + 4 * meanQueue * randomFactor) ^ 0.5) / (2 * randomFactor)
                Else
                    gamma = 1
                End If

                Dim c_queue_section As Double = (meanQueue - 2 * q_baseline) / (capacityFlow * (gamma - flowRatio))

                If c_queue_section < timePeriod Then
                    ' The drain to 2·baseline finishes inside the period, and the mirrored curve
                    ' covers the remaining T − s.
                    calc = 2 * q_baseline - CalculateQueueAtTime(randomFactor, flowRatio, capacityFlow, demandFlow, timePeriod - c_queue_section)
                Else
                    ' The drain lasts the whole period, so the end value falls linearly; m 10,
                    ' capacity 100, gamma − x 0.04 and T 1 end at 10 − 4 = 6.
                    calc = meanQueue - timePeriod * capacityFlow * (gamma - flowRatio)
                End If
            End If
        End If
        Return calc
    End Function

    ''' <summary>
    ''' Alternate-family queue at period end. The baseline includes + x, CalculateQueue3 supplies
    ''' the time for a queue, and CalculateQueueAtTimeAlternate reads the curve. gamma solves the
    ''' Alternate baseline, using m/(m + 1) when r is within 1e-6 of 1.
    ''' </summary>
    Private Shared Function CalculateRandomQueueLengthAlternate(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, timePeriod As Double, meanQueue As Double) As Double
        Dim calc As Double
        If flowRatio >= 1 Then
            ' Zero capacity, demand 190, r 0.5 and an empty queue make CalculateQueue3 return 0,
            ' so the curve is read at 1 and gives 190.
            Dim c_time As Double = CalculateQueue3(randomFactor, flowRatio, capacityFlow, demandFlow, meanQueue) + timePeriod
            calc = CalculateQueueAtTimeAlternate(randomFactor, flowRatio, capacityFlow, demandFlow, c_time)
        Else
            Dim q_baseline As Double = randomFactor * flowRatio ^ 2 / (1 - flowRatio) + flowRatio

            ' CHECK to see if the current queue is at the 'baseline' level.
            If Math.Abs(meanQueue - q_baseline) < 0.001 Then
                calc = q_baseline
            ElseIf meanQueue < q_baseline Then
                Dim c_time As Double = CalculateQueue3(randomFactor, flowRatio, capacityFlow, demandFlow, meanQueue) + timePeriod
                calc = CalculateQueueAtTimeAlternate(randomFactor, flowRatio, capacityFlow, demandFlow, c_time)
            ElseIf meanQueue <= 2 * q_baseline Then
                ' mean queue lies between q_baseline and 2 * q_baseline. 
                Dim c_time As Double = CalculateQueue3(randomFactor, flowRatio, capacityFlow, demandFlow, 2 * q_baseline - meanQueue) + timePeriod
                calc = 2 * q_baseline - CalculateQueueAtTimeAlternate(randomFactor, flowRatio, capacityFlow, demandFlow, c_time)
            Else    ' meanQueue > 2 * q_baseline
                Dim gamma As Double

                If randomFactor > 0.999999 And randomFactor < 1.000001 Then
                    gamma = meanQueue / (meanQueue + 1)
                Else
                    gamma = (meanQueue + 1 - ((meanQueue + 1) ^ 2 - 4 * meanQueue * (1 - randomFactor)) ^ 0.5) / (2 * (1 - randomFactor))
                End If

                Dim c_queue_section As Double = (meanQueue - 2 * q_baseline) / (capacityFlow * (gamma - flowRatio))

                If c_queue_section < timePeriod Then
                    calc = 2 * q_baseline - CalculateQueueAtTimeAlternate(randomFactor, flowRatio, capacityFlow, demandFlow, timePeriod - c_queue_section)
                Else
                    calc = meanQueue - timePeriod * capacityFlow * (gamma - flowRatio)
                End If
            End If
        End If
        Return calc
    End Function

    ''' <summary>
    ''' Same NaN and infinity guard, for CalcQueueAtTime.
    ''' </summary>
    Private Shared Function CalculateQueueAtTime(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, elapsed As Double) As Double
        Dim calc As Double = CalcQueueAtTime(randomFactor, flowRatio, capacityFlow, demandFlow, elapsed)
        If Double.IsNaN(calc) Then : Throw New Exception("Error in Delay Calculation") : End If
        If Double.IsInfinity(calc) Then : Throw New Exception("Error in Delay Calculation") : End If
        Return calc
    End Function

    ''' <summary>
    ''' Plain queue curve at elapsed time t, found as a root of X^2 + bX − c/4 with divisor
    ''' capacity·t − r. Example paired with CalcDelay: r 0.5, capacity 100, demand 50 and t ≈ 0.0545
    ''' give b ≈ 3.553, c ≈ 3.003 and X ≈ 0.2, the queue that CalcDelay mapped to that time.
    ''' </summary>
    Private Shared Function CalcQueueAtTime(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, elapsed As Double) As Double
        Dim calc As Double
        If Math.Abs(capacityFlow * elapsed - randomFactor) > 0.000001 Then
            Dim b As Double = 0
            Dim c As Double = 0

            b = (capacityFlow * elapsed) ^ 2 - capacityFlow * demandFlow * elapsed ^ 2 + 2 * randomFactor * (demandFlow * elapsed)
            b = b / (capacityFlow * elapsed - randomFactor)

            c = 4 * randomFactor * (demandFlow * elapsed) ^ 2
            c = c / (capacityFlow * elapsed - randomFactor)

            Dim a As Double
            a = b ^ 2 + c
            If a < 0 And Math.Abs(a) < 0.0001 Then
                a = 0
            End If

            If capacityFlow * elapsed - randomFactor > 0.000001 Then
                calc = 0.5 * ((a) ^ 0.5 - b)
            Else
                calc = 0.5 * (-(a) ^ 0.5 - b)
            End If
        ElseIf capacityFlow * randomFactor > 0 Then
            Dim c_numerator As Double = randomFactor * (demandFlow * elapsed) ^ 2
            Dim c_denominator As Double = (capacityFlow * elapsed) ^ 2 - capacityFlow * demandFlow * elapsed ^ 2 + 2 * randomFactor * (demandFlow * elapsed)
            calc = c_numerator / c_denominator
        Else
            calc = demandFlow * elapsed
        End If
        Return calc
    End Function

    ''' <summary>
    ''' Same NaN and infinity guard, for CalcQueueAtTimeAlternate.
    ''' </summary>
    Private Shared Function CalculateQueueAtTimeAlternate(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, elapsed As Double) As Double
        Dim calc As Double = CalcQueueAtTimeAlternate(randomFactor, flowRatio, capacityFlow, demandFlow, elapsed)
        If Double.IsNaN(calc) Then : Throw New Exception("Error in Delay Calculation") : End If
        If Double.IsInfinity(calc) Then : Throw New Exception("Error in Delay Calculation") : End If
        Return calc
    End Function

    ''' <summary>
    ''' Alternate queue curve with divisor capacity·t + 1 − r, always taking the + root. Example: r
    ''' 0.5, capacity 100, demand 50 and t ≈ 0.04236 give b ≈ 2.342, c ≈ 5.683 and a queue of 0.5,
    ''' the value CalcQueue3 mapped to that time.
    ''' </summary>
    Private Shared Function CalcQueueAtTimeAlternate(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, elapsed As Double) As Double
        Dim calc As Double
        If Math.Abs(capacityFlow * elapsed + 1 - randomFactor) > 0.000001 Then
            Dim b As Double = 0
            Dim c As Double = 0

            b = (capacityFlow * elapsed) ^ 2 - capacityFlow * demandFlow * elapsed ^ 2 + capacityFlow * elapsed - 2 * (1 - randomFactor) * (demandFlow * elapsed)
            b = b / (capacityFlow * elapsed + 1 - randomFactor)

            c = 4 * demandFlow * elapsed * (capacityFlow * elapsed - (1 - randomFactor) * demandFlow * elapsed)
            c = c / (capacityFlow * elapsed + 1 - randomFactor)

            Dim a As Double
            a = b ^ 2 + c
            If a < 0 And Math.Abs(a) < 0.0001 Then
                a = 0
            End If

            calc = 0.5 * ((a) ^ 0.5 - b)
        Else
            ' A divisor within 1e-6 of zero returns all arrivals, demand·t; with zero capacity and
            ' r 1 that is 190 for demand 190 over one hour.
            calc = demandFlow * elapsed
        End If
        Return calc
    End Function

#End Region

#Region "Delay Formulae"
    ''' <summary>
    ''' Maps a queue to the elapsed time at which CalcQueueAtTime returns it, and returns 0 for an
    ''' empty or negative queue. Example: r 0.5, x 0.5, capacity 100, demand 50, queue 0.2 give
    ''' 0.2·(0.7 + sqrt(0.44))/(2·(50·0.45 − 20)) ≈ 0.2727/5 ≈ 0.0545 hours.
    ''' </summary>
    Private Shared Function CalcDelay(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, queue As Double) As Double
        If queue <= 0 Then
            Return 0
        End If
        Return queue * (queue + 2 * randomFactor * flowRatio + (queue ^ 2 + 4 * randomFactor * queue) ^ 0.5) / (2 * (demandFlow * (queue + randomFactor * flowRatio) - capacityFlow * queue))
    End Function

    ''' <summary>
    ''' Same NaN and infinity guard, for CalcQueue3.
    ''' </summary>
    Private Shared Function CalculateQueue3(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, queue As Double) As Double
        Dim calc As Double = CalcQueue3(randomFactor, flowRatio, capacityFlow, demandFlow, queue)
        If Double.IsNaN(calc) Then : Throw New Exception("Error in Delay Calculation") : End If
        If Double.IsInfinity(calc) Then : Throw New Exception("Error in Delay Calculation") : End If
        Return calc
    End Function

    ''' <summary>
    ''' Maps a queue to the elapsed time on the Alternate curve by solving c_a·t^2 + c_b·t + c_c = 0
    ''' with the (−c_b − sqrt(disc))/(2·c_a) root. If c_a is below 1e-7 it solves c_b·t + c_c = 0,
    ''' and returns 0 when both are tiny. Example: r 0.5, capacity 100, demand 50, queue 0.5 give
    ''' c_a −1250, c_b 50, c_c 0.125 and t = (−50 − sqrt(3125))/−2500 ≈ 0.0424.
    ''' </summary>
    Private Shared Function CalcQueue3(randomFactor As Double, flowRatio As Double, capacityFlow As Double, demandFlow As Double, queue As Double) As Double
        Dim calc As Double
        Dim c_a As Double = queue * (capacityFlow ^ 2 - capacityFlow * demandFlow) - demandFlow * (capacityFlow - (1 - randomFactor) * demandFlow)
        Dim c_b As Double = queue * (capacityFlow - 2 * (1 - randomFactor) * demandFlow) + queue ^ 2 * capacityFlow
        Dim c_c As Double = queue ^ 2 * (1 - randomFactor)

        If Math.Abs(c_a) < 0.0000001 Then
            If Math.Abs(c_b) < 0.0000001 Then
                calc = 0
            Else
                calc = -c_c / c_b
            End If
        Else
            calc = (-c_b - (c_b ^ 2 - 4 * c_a * c_c) ^ 0.5) / (2 * c_a)
        End If
        Return calc
    End Function

#End Region

    ''' <summary>
    ''' Two fixed cases, both with zero capacity on the queue and delay inputs, so those run the
    ''' ratio ≥ 1 branches. The first expects 190.498 from the oversaturation formula, queues of 190
    ''' and delays of 95 for 190 vehicles per hour over one hour from empty. The second starts near
    ''' 48 over about 0.58 hours, and its oversaturation inputs sit under capacity, giving 0.156.
    ''' </summary>
    Public Shared Sub RunSelfTests()
        VerifyDelayResults(0.5, 999999.0, 0, 190.00000000000003, 1, 0,
                  New Cpdm.Units.VehicleFlowRate(190.00000000000003, Cpdm.Units.Kind.Hours),    ' Flow
                  New Cpdm.Units.VehicleFlowRate(0, Cpdm.Units.Kind.Hours),     ' Capacity
                  190.498, 190.498, 190, 95, 190, 95)

        VerifyDelayResults(0.329118995614871, 4580.05141823648, 0.0, 122.495542803079, 0.57697657662303, 47.9805897213428,
                  New Cpdm.Units.VehicleFlowRate(133.489653530293, Cpdm.Units.Kind.Hours), New Cpdm.Units.VehicleFlowRate(560.64335282922, Cpdm.Units.Kind.Hours),
                  0.156, 0.156, 70.6636, 59.33, 118.6677, 59.33)
    End Sub

    ''' <summary>
    ''' Runs all six public calculations and throws on the first result more than 0.1 from its
    ''' expected value. testFlow and testCapacity feed only the two oversaturation checks, both
    ''' Stochastic. The other four build hourly units from capacityFlow, demandFlow, timePeriod and
    ''' initialQueue.
    ''' </summary>
    Public Shared Sub VerifyDelayResults(randomFactor As Double, maxCapacity As Double, capacityFlow As Double, demandFlow As Double,
                                timePeriod As Double, initialQueue As Double,
                                testFlow As Cpdm.Units.VehicleFlowRate, testCapacity As Cpdm.Units.VehicleFlowRate,
                                exp_oversat_queue As Double, exp_oversat_delay As Double,
                                exp_mean_queue_alt As Double, exp_mean_delay_alt As Double,
                                exp_mean_queue As Double, exp_mean_delay As Double)

        If Math.Abs(ComputeRandomPlusOversatQuantity(DelayDistribution.Stochastic, New Cpdm.Units.Duration(timePeriod, Cpdm.Units.Kind.Hours), testFlow, testCapacity).value - exp_oversat_queue) > 0.1 Then : Throw New Exception("Unit Test Failed") : End If
        If Math.Abs(ComputeRandomPlusOversatDelay(DelayDistribution.Stochastic, New Cpdm.Units.Duration(timePeriod, Cpdm.Units.Kind.Hours), testFlow, testCapacity).hour.hour - exp_oversat_delay) > 0.1 Then : Throw New Exception("Unit Test Failed") : End If
        If Math.Abs(ComputeRandomQueueAlternate(randomFactor, New Cpdm.Units.VehicleFlowRate(capacityFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.VehicleFlowRate(demandFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.Duration(timePeriod, Cpdm.Units.Kind.Hours), New MeasureModel.Fraction(initialQueue)).value - exp_mean_queue_alt) > 0.1 Then : Throw New Exception("Unit Test Failed") : End If
        If Math.Abs(ComputeRandomQueue(randomFactor, New Cpdm.Units.VehicleFlowRate(capacityFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.VehicleFlowRate(demandFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.Duration(timePeriod, Cpdm.Units.Kind.Hours), New MeasureModel.Fraction(initialQueue)).value - exp_mean_queue) > 0.1 Then : Throw New Exception("Unit Test Failed") : End If
        If Math.Abs(ComputeRandomDelayAlternate(randomFactor, New Cpdm.Units.VehicleFlowRate(capacityFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.VehicleFlowRate(demandFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.Duration(timePeriod, Cpdm.Units.Kind.Hours), New MeasureModel.Fraction(initialQueue)).hour.hour - exp_mean_delay_alt) > 0.1 Then : Throw New Exception("Unit Test Failed") : End If
        If Math.Abs(ComputeRandomDelay(randomFactor, New Cpdm.Units.VehicleFlowRate(capacityFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.VehicleFlowRate(demandFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.Duration(timePeriod, Cpdm.Units.Kind.Hours), New MeasureModel.Fraction(initialQueue)).hour.hour - exp_mean_delay) > 0.1 Then : Throw New Exception("Unit Test Failed") : End If
    End Sub

    ''' <summary>
    ''' Makes the same six calls without comparing them, so a problem surfaces only as an exception
    ''' from the NaN and infinity checks.
    ''' </summary>
    Public Shared Sub ExerciseDelayFunctions(randomFactor As Double, maxCapacity As Double, capacityFlow As Double, demandFlow As Double,
                                timePeriod As Double, initialQueue As Double,
                                testFlow As Cpdm.Units.VehicleFlowRate, testCapacity As Cpdm.Units.VehicleFlowRate)

        Dim oversatQueue As Double = ComputeRandomPlusOversatQuantity(DelayDistribution.Stochastic, New Cpdm.Units.Duration(timePeriod, Cpdm.Units.Kind.Hours), testFlow, testCapacity).value
        Dim oversatDelay As Double = ComputeRandomPlusOversatDelay(DelayDistribution.Stochastic, New Cpdm.Units.Duration(timePeriod, Cpdm.Units.Kind.Hours), testFlow, testCapacity).hour.hour
        Dim meanQueueAlt As Double = ComputeRandomQueueAlternate(randomFactor, New Cpdm.Units.VehicleFlowRate(capacityFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.VehicleFlowRate(demandFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.Duration(timePeriod, Cpdm.Units.Kind.Hours), New MeasureModel.Fraction(initialQueue)).value
        Dim meanQueue As Double = ComputeRandomQueue(randomFactor, New Cpdm.Units.VehicleFlowRate(capacityFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.VehicleFlowRate(demandFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.Duration(timePeriod, Cpdm.Units.Kind.Hours), New MeasureModel.Fraction(initialQueue)).value
        Dim meanDelayAlt As Double = ComputeRandomDelayAlternate(randomFactor, New Cpdm.Units.VehicleFlowRate(capacityFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.VehicleFlowRate(demandFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.Duration(timePeriod, Cpdm.Units.Kind.Hours), New MeasureModel.Fraction(initialQueue)).hour.hour
        Dim meanDelay As Double = ComputeRandomDelay(randomFactor, New Cpdm.Units.VehicleFlowRate(capacityFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.VehicleFlowRate(demandFlow, Cpdm.Units.Kind.Hours), New Cpdm.Units.Duration(timePeriod, Cpdm.Units.Kind.Hours), New MeasureModel.Fraction(initialQueue)).hour.hour

    End Sub
End Class
End Namespace
