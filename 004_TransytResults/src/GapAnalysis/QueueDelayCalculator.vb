' Computes a delay value for one stopline by matching arriving flow to departing flow in first-in,
' first-out order around the signal cycle. Each matched amount is weighted by a bounded factor
' that rises with the number of timesteps it waited. MovingVehiclesSpeed computes this factor from
' the wait and the cruise speed. The weighted sum is divided by the time segment length.
Imports App.Links
Imports Cpdm.Units
Imports MeasureModel
Imports NetworkModel

Namespace GapAnalysis
    Friend Class QueueDelayCalculator

        Public Shared Function ComputeDelay(ByVal link As SignalizedNetwork,
                                            ByVal resultsIn As LinkQueueResults) As DelayResult
            Dim lanecount = link.TimeSteps

            Dim weightedQueue As Double = 0
            Dim index As Integer = 0
            Dim setted = False
            ' Finds where a queue starts to form after being empty; if several such points exist,
            ' the last one found wins.
            For i = 0 To lanecount - 1
                If (resultsIn.queues(i).QueueEnd.value < 0.00001) Then
                    If (resultsIn.queues((i + 1) Mod lanecount).QueueEnd.value > 0.00001) Then
                        index = (i + 1) Mod lanecount
                        setted = True
                    End If
                End If
            Next

            ' With no such point, the start is the slot after the smallest queue end, later slots
            ' winning ties because of the <= test.
            If (setted = False) Then
                Dim queueval = resultsIn.queues(0).QueueEnd.value
                For i = 0 To lanecount - 1
                    If (resultsIn.queues(i).QueueEnd.value _
                    <= queueval) Then

                        index = (i + 1) Mod lanecount
                        queueval = resultsIn.queues(i).QueueEnd.value
                    End If
                Next
            End If

            Dim startPoint As Integer = index

            ' The first arrivals to match: inflow at the start timestep times the timestep length.
            Dim RunningQueue As Occupancy =
                FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(resultsIn.TimestepsPdm(startPoint).ResultInFlow,
                                                               link.TimestepLength)


            ' Departures are visited in cycle order starting at the chosen index.
            For i = 0 To lanecount - 1

                Dim laneint As Integer = (i + index) Mod lanecount
                Dim Queuelenght As Occupancy = FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(resultsIn.TimestepsPdm(laneint).OutFlow, link.TimestepLength)
                Do
                    Dim transfer As Occupancy = Occupancy.Zero
                    ' The transfer is the smaller of the arrivals still waiting and this
                    ' timestep's departures.
                    If Occupancy.IsAtLeast(RunningQueue, Queuelenght) Then
                        transfer = Queuelenght
                    Else
                        transfer = RunningQueue
                    End If

                    If (transfer.value > 0) Then
                        ' The wait in timesteps is the cycle distance from the arrival slot to the
                        ' departure slot, e.g. arrival 7 and departure 2 in a 10-step cycle give
                        ' 5.
                        Dim distance As Double = (laneint - startPoint + lanecount) Mod lanecount
                        Dim speed = MovingVehiclesSpeed(Duration.Multiply(link.TimestepLength, distance), resultsIn.InputData.CruiseSpeed)
                        weightedQueue += speed * transfer.value

                        Queuelenght = Occupancy.Subtract(Queuelenght, transfer)
                        RunningQueue = Occupancy.Subtract(RunningQueue, transfer)
                    End If

                    ' The inner loop stops once arrivals are left over for later departures or the
                    ' arrival slot has caught up with the departure slot; otherwise the next
                    ' arrival slot is loaded.
                    If (startPoint = laneint OrElse RunningQueue.value <> 0) Then
                        Exit Do
                    End If

                    startPoint = (startPoint + 1) Mod lanecount
                    RunningQueue = FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(resultsIn.TimestepsPdm(startPoint).ResultInFlow, link.TimestepLength)
                Loop
            Next
            ' The weighted total is divided by the segment length in seconds and returned as a
            ' duration.
            Return New DelayResult(weightedQueue / link.timeSegmentLength.second, Kind.Seconds)
        End Function

        Private Shared Function MovingVehiclesSpeed(ByVal time As Duration, ByVal cruiseSpeed As Speed) As Double
            ' The wait is held between 0 and 20 seconds, and a zero wait adds nothing.
            If (time.second > 20) Then
                time = New Duration(20, Kind.Seconds)
            End If

            If (time.second < 0) Then
                time = New Duration(0, Kind.Seconds)
            End If

            If (time.second = 0) Then
                Return 0
            End If


            ' The cruise speed in kph is divided by 7.2 and the result held between 1 and 9, e.g.
            ' 50 kph gives about 6.94.
            Dim speedInMPS = cruiseSpeed.kph / 7.2

            If speedInMPS > 9 Then
                speedInMPS = 9
            End If

            If speedInMPS < 1 Then
                speedInMPS = 1
            End If

            ' With a 10 s wait and the value 6.94 this is 10 / 14.89 ≈ 0.672, and the next line
            ' gives 2·0.820 − 0.672 ≈ 0.967.
            Dim Acceleration_time As Double = (time.second) *
                (1 / ((2 * speedInMPS) + 1))

            Dim Acceleration_distance As Double = (2 * Math.Sqrt(Acceleration_time)) - (Acceleration_time)

            ' 2√x − x reaches 1 at x = 1, so the factor rises to 1 and is set to 1 for anything
            ' past that point.
            If Acceleration_time > 1 Then
                Acceleration_distance = 1
            End If

            Return Acceleration_distance
        End Function


    End Class
End Namespace
