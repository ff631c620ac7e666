' Summarises opposing vehicle traffic over a run of time steps for a pedestrian stop line. It
' reads per-step ApproachFlow values from the stop line's opposing-traffic cache, wrapping step
' numbers into the network's time-step range. A window can be summarised in one pass. A running
' summary can also be seeded from one step and then extended one step at a time, provided
' consecutive steps are fed in order. Each extension rebuilds the sums from the stored averages
' and the step count, adds the new step and averages again. OpposingFlowState holds the result as
' read-only values.
Imports Cpdm.Units
Imports Utilities.Units
Imports TRANSYTDataModel
Imports Model.Pedestrians
Imports Model.PedestrianCrossing
Imports FrameworkModelUnits.Flow
Imports Cpdm.Timing


Namespace OpposingFlowCapacity
    Friend Class OpposingFlowCalculator

        ''' <summary>
        ''' The loop bounds are inclusive, so stepCount + 1 cache entries are visited, from
        ''' startStep to startStep + stepCount. The returned state records stepCount as its
        ''' TimestepsOver.
        ''' </summary>
        Public Shared Function BuildOpposingFlowWindow(ByVal pedStopline As PedestrianStopline, ByVal startStep As Integer, ByVal stepCount As Integer) As OpposingFlowState
            Dim offset As Integer = pedStopline.InputData._network.TimeSteps
            Dim trafficCache As OpposingTrafficCache = pedStopline.PedOpposingTrafficCache
            Dim firstStep As Integer = startStep
            Dim lastStep As Integer = startStep + stepCount
            Dim minimumFree As Double = 1.0
            Dim totalFlow As New FlowRate(UnitFlowPCU.Zero, 1.0)
            Dim weightedSpeed As New Speed(0, SpeedUnit.KilometresPerHour)
            Dim speedSum As New Speed(0, SpeedUnit.KilometresPerHour)
            Dim weightedSatFlow As New FlowRate(UnitFlowPCU.Zero, 1.0)
            Dim satFlowSum As New FlowRate(UnitFlowPCU.Zero, 1.0)
            Dim stepsCounted As Integer = 0
            For i As Integer = firstStep To lastStep
                ' Adding offset before wrapping keeps the value handed to ModuloWrapper shifted by
                ' one full time-step range, so the wrapped index stays within the network's
                ' TimeSteps range.
                Dim opposingFlow As ApproachFlow = trafficCache.GetApproach(ModuloWrapper.WrapIntoRange(i + offset, offset))
                totalFlow += opposingFlow.Arrivals
                ' Speed and saturation flow are each kept two ways: weighted by the accumulated
                ' flow total at this step, and as a plain sum. The plain sum is the fallback when
                ' no flow arrives at all.
                weightedSpeed = Speed.Add(weightedSpeed, Speed.Multiply(opposingFlow.AverageSpeed, totalFlow.veh.hour))
                speedSum = Speed.Add(speedSum, opposingFlow.AverageSpeed)
                weightedSatFlow += opposingFlow.SaturationFlow * totalFlow.veh.hour
                satFlowSum += opposingFlow.SaturationFlow
                stepsCounted += 1
                Dim inverseSatFlow As Double = 1.0 / opposingFlow.SaturationFlow.veh.second
                ' Free fraction is a running minimum of 1 minus arrivals over saturation flow.
                ' With saturation 0.5 veh/s and arrivals 0.25 veh/s, one step gives 0.5, and a
                ' later busier step can only lower it.
                minimumFree = Math.Min(minimumFree, 1.0 - inverseSatFlow * opposingFlow.Arrivals.veh.second)
            Next
            Dim opposingFlowPcuHourIn As FlowRate = totalFlow / stepsCounted
            Dim opposingVehicleSpeedIn As Speed = weightedSpeed / totalFlow.veh.hour
            ' A zero flow total makes the weighted division yield NaN or Infinity, so the plain
            ' mean over the visited steps replaces it.
            If totalFlow.veh.hour = 0 Then
                opposingVehicleSpeedIn = speedSum / stepsCounted
            End If

            Dim averageSatFlow As FlowRate = weightedSatFlow / totalFlow.veh.hour
            If totalFlow.veh.hour = 0 Then
                averageSatFlow = satFlowSum / stepsCounted
            End If
            Return New OpposingFlowState(stepCount, opposingFlowPcuHourIn.pcu.hour, opposingFlowPcuHourIn.veh.hour, minimumFree, opposingVehicleSpeedIn, averageSatFlow.veh.hour)
        End Function

        ''' <summary>
        ''' Gives the state for a single time step, using the stop line's walk-on-red bunching
        ''' factor. The timestep is wrapped into the network's TimeSteps range before the cache is
        ''' read.
        ''' </summary>
        Public Shared Function GetOpposingFlowState(ByVal pedStopline As PedestrianStopline, ByVal timestep As Integer) As OpposingFlowState
            Dim offset As Integer = pedStopline.InputData._network.TimeSteps

            Dim trafficCache As OpposingTrafficCache = pedStopline.PedOpposingTrafficCache
            Dim WalkOnRed As Double = pedStopline.WalkOnRedData.Input._bunchingFactor
            Dim index As Integer = ModuloWrapper.WrapIntoRange(timestep, offset)
            Dim opposingFlow As ApproachFlow = trafficCache.GetApproach(index)
            Dim result As OpposingFlowState = OpposingFlowCalculator.CreateOpposingFlowState(opposingFlow, WalkOnRed)
            Return result
        End Function

        ''' <summary>
        ''' Seeds a running summary from one step, with TimestepsOver 0 meaning one step is covered.
        ''' The free fraction is clamped to the range 0 to 1. For example, saturation 0.5 veh/s,
        ''' arrivals 0.25 veh/s and factor 1 give 0.5, while factor 2 gives 0. The last field holds
        ''' saturation flow divided by the factor rather than raw saturation flow.
        ''' </summary>
        Public Shared Function CreateOpposingFlowState(ByVal opposingFlow As ApproachFlow, ByVal WalkOnRed As Double) As OpposingFlowState
            Dim freeFraction As Double = 1.0
            Dim inverseSatFlow As Double = 1.0 / opposingFlow.SaturationFlow.veh.second
            freeFraction = Math.Max(Math.Min(freeFraction, 1.0 - inverseSatFlow * opposingFlow.Arrivals.veh.second * WalkOnRed), 0.0)

            Dim flowDenseCurveClearTimeDO As Double = 0.0
            ' A zero or negative bunching factor cannot be divided by, so the fixed value 9999 is
            ' used instead.
            If WalkOnRed > 0.0 Then
                flowDenseCurveClearTimeDO = opposingFlow.SaturationFlow.veh.hour / WalkOnRed
            Else
                flowDenseCurveClearTimeDO = 9999
            End If

            Return New OpposingFlowState(0, opposingFlow.Arrivals.pcu.hour, opposingFlow.Arrivals.veh.hour, freeFraction, opposingFlow.AverageSpeed, flowDenseCurveClearTimeDO)

        End Function

        ''' <summary>
        ''' Extends a running state by exactly one step. The check requires previous.TimestepsOver +
        ''' 1 to equal stepIndex - firstStepIndex. A state seeded at firstStepIndex (TimestepsOver
        ''' 0) must therefore next be called with firstStepIndex + 1. Skipping or repeating a step
        ''' throws.
        ''' </summary>
        Public Shared Function NextOpposingFlowState(ByVal previous As OpposingFlowState, ByVal pedStopline As PedestrianStopline, ByVal startStep As Integer, ByVal stepIndex As Integer, ByVal firstStepIndex As Integer) As OpposingFlowState
            Dim offset As Integer = pedStopline.InputData._network.TimeSteps
            Dim trafficCache As OpposingTrafficCache = pedStopline.PedOpposingTrafficCache
            Dim WalkOnRed As Double = pedStopline.WalkOnRedData.Input._bunchingFactor
            If previous.TimestepsOver + 1 <> stepIndex - firstStepIndex Then
                Throw New Exception("Fail - Prev Flow should be one less timestep")
            End If
            Dim index As Integer = ModuloWrapper.WrapIntoRange(startStep + stepIndex, offset)
            Dim opposingFlow As ApproachFlow = trafficCache.GetApproach(index)
            Return OpposingFlowCalculator.AdvanceOpposingFlowState(previous, opposingFlow, WalkOnRed)
        End Function

        ''' <summary>
        ''' Rebuilds sums from the previous averages times their step count (TimestepsOver + 1),
        ''' adds this step and divides again. For example, a previous average of 600 veh/h over one
        ''' step plus 900 veh/h now gives a sum of 1500 over 2 steps, so 750.
        ''' </summary>
        Public Shared Function AdvanceOpposingFlowState(ByVal prevAccumulatedAcrossTheStopLine As OpposingFlowState, ByVal opposingTrafficThisTime As ApproachFlow, ByVal WalkOnRed As Double) As OpposingFlowState
            Dim prevVeh As Double = prevAccumulatedAcrossTheStopLine.OpposingFlowVehHour
            Dim prevPcu As Double = prevAccumulatedAcrossTheStopLine.OpposingFlowPcuHour
            Dim prevSatFlow As Double = prevAccumulatedAcrossTheStopLine.OpposingVehicleSatFlowVehHour
            Dim kph As Double = prevAccumulatedAcrossTheStopLine.OpposingVehicleSpeed.kph
            Dim stepCount As Integer = prevAccumulatedAcrossTheStopLine.TimestepsOver + 1
            Dim vehSum As Double = prevVeh * stepCount
            Dim pcuSum As Double = prevPcu * stepCount
            ' Saturation flow and speed totals are weighted by the rebuilt vehicle total. This
            ' makes the previous weighted average exactly recoverable when it was flow weighted.
            Dim weightedSatFlowSum As Double = prevSatFlow * vehSum
            Dim satFlowSum As Double = prevSatFlow * stepCount
            Dim weightedKphSum As Double = kph * vehSum
            Dim kphSum As Double = kph * stepCount
            Dim veh As Double = opposingTrafficThisTime.Arrivals.veh.hour
            Dim pcu As Double = opposingTrafficThisTime.Arrivals.pcu.hour
            Dim flowDenseCurveClearTimeDO As Double = 0.0
            If WalkOnRed > 0.0 Then
                flowDenseCurveClearTimeDO = opposingTrafficThisTime.SaturationFlow.veh.hour / WalkOnRed
            Else
                flowDenseCurveClearTimeDO = 9999
            End If
            Dim kph2 As Double = opposingTrafficThisTime.AverageSpeed.kph
            Dim inverseSatFlow As Double = 1.0 / opposingTrafficThisTime.SaturationFlow.veh.second
            ' Free fraction carries forward as a running minimum across the whole window, scaled
            ' by the bunching factor and floored at 0.
            Dim freeFraction As Double = Math.Max(Math.Min(prevAccumulatedAcrossTheStopLine.OpposingFlowFree, 1.0 - inverseSatFlow * opposingTrafficThisTime.Arrivals.veh.second * WalkOnRed), 0.0)
            ' The new step contributes its saturation flow divided by the factor, or 9999, the
            ' same quantity CreateOpposingFlowState stores. This keeps the average in one
            ' consistent form.
            weightedSatFlowSum += flowDenseCurveClearTimeDO * veh
            satFlowSum += flowDenseCurveClearTimeDO
            weightedKphSum += kph2 * veh
            kphSum += kph2
            stepCount += 1
            vehSum += veh
            pcuSum += pcu
            Dim averageKph As Double = weightedKphSum / vehSum
            ' If no vehicles have arrived in any step so far, the weighted averages are NaN. The
            ' plain per-step means are used instead.
            If vehSum = 0.0 Then
                averageKph = kphSum / stepCount
            End If
            Dim averageSatFlow As Double = weightedSatFlowSum / vehSum
            If vehSum = 0.0 Then
                averageSatFlow = satFlowSum / stepCount
            End If
            Dim averageVeh As Double = vehSum / stepCount
            Dim averagePcu As Double = pcuSum / stepCount
            Dim averageSpeed As New Speed(averageKph, SpeedUnit.KilometresPerHour)
            Return New OpposingFlowState(prevAccumulatedAcrossTheStopLine.TimestepsOver + 1, averagePcu, averageVeh, freeFraction, averageSpeed, averageSatFlow)
        End Function

        ''' <summary>
        ''' Same stepping contract as NextOpposingFlowState, but the check compares against
        ''' stepIndex directly, so steps are counted from 0 with no first-step offset.
        ''' </summary>
        Public Shared Function NextOpposingFlowSummary(ByVal pedAccumulate As OpposingFlowData, ByVal pedStopline As PedestrianStopline, ByVal startStep As Integer, ByVal stepIndex As Integer) As OpposingFlowData
            Dim offset As Integer = pedStopline.InputData._network.TimeSteps
            Dim trafficCache As OpposingTrafficCache = pedStopline.PedOpposingTrafficCache
            If pedAccumulate.TimestepsOver + 1 <> stepIndex Then
                Throw New Exception("Fail - Prev Flow should be one less timestep")
            End If
            Dim index As Integer = ModuloWrapper.WrapIntoRange(startStep + stepIndex, offset)
            Dim opposingFlow As ApproachFlow = trafficCache.GetApproach(index)
            Return OpposingFlowCalculator.AdvanceOpposingFlowSummary(pedAccumulate, opposingFlow)
        End Function

        ''' <summary>
        ''' Extends an OpposingFlowData summary by one step using unit-typed flows and speeds.
        ''' Unlike AdvanceOpposingFlowState it applies no bunching factor. The new step's speed and
        ''' saturation flow are added weighted by the flow total after this step's arrivals are
        ''' included.
        ''' </summary>
        Public Shared Function AdvanceOpposingFlowSummary(ByVal pedAccumulate As OpposingFlowData, ByVal opposingTrafficThisTime As ApproachFlow) As OpposingFlowData
            Dim stepCount As Integer = pedAccumulate.TimestepsOver + 1
            Dim flowDenseCurveFlowCS As FlowRate = pedAccumulate.OpposingFlow * stepCount
            Dim kph As Speed = Speed.Multiply(pedAccumulate.OpposingVehicleSpeed, flowDenseCurveFlowCS.veh.hour)
            Dim kph2 As Speed = Speed.Multiply(pedAccumulate.OpposingVehicleSpeed, stepCount)
            Dim veh As FlowRate = pedAccumulate.OpposingVehicleSatFlow * flowDenseCurveFlowCS.veh.hour
            Dim veh2 As FlowRate = pedAccumulate.OpposingVehicleSatFlow * stepCount

            flowDenseCurveFlowCS += opposingTrafficThisTime.Arrivals

            kph = Speed.Add(kph, Speed.Multiply(opposingTrafficThisTime.AverageSpeed, flowDenseCurveFlowCS.veh.hour))
            kph2 = Speed.Add(kph2, opposingTrafficThisTime.AverageSpeed)
            veh += opposingTrafficThisTime.SaturationFlow * flowDenseCurveFlowCS.veh.hour
            veh2 += opposingTrafficThisTime.SaturationFlow
            stepCount += 1
            Dim flowDenseCurveFlowDO As FlowRate = flowDenseCurveFlowCS / stepCount

            Dim flowDenseCurveSpeedDO As Speed = kph
            flowDenseCurveSpeedDO /= flowDenseCurveFlowCS.veh.hour
            ' A zero accumulated flow would make the weighted averages undefined, so plain means
            ' over stepCount steps are used.
            If flowDenseCurveFlowCS.veh.hour = 0.0 Then
                flowDenseCurveSpeedDO = kph2 / stepCount
            End If
            Dim flowDenseCurveClearTimeDO As FlowRate = veh
            flowDenseCurveClearTimeDO /= flowDenseCurveFlowCS.veh.hour
            If flowDenseCurveFlowCS.veh.hour = 0.0 Then
                flowDenseCurveClearTimeDO = veh2 / stepCount
            End If
            Dim inverseSatFlow As Double = 1.0 / opposingTrafficThisTime.SaturationFlow.veh.second
            ' The free fraction is a running minimum against OpposingFlowBunched. No lower bound
            ' at 0 is applied here.
            Dim freeFraction As Double = Math.Min(pedAccumulate.OpposingFlowBunched, 1.0 - inverseSatFlow * opposingTrafficThisTime.Arrivals.veh.second)


            Return New OpposingFlowData(pedAccumulate.TimestepsOver + 1, flowDenseCurveFlowDO, freeFraction, flowDenseCurveSpeedDO, flowDenseCurveClearTimeDO)

        End Function

    End Class

    ''' <summary>
    ''' Read-only summary of opposing traffic. TimestepsOver is one less than the number of steps
    ''' averaged, and the advance methods rely on that.
    ''' </summary>
    Friend Class OpposingFlowState
        Public Sub New(ByVal timestepsOverIn As Integer, ByVal opposingFlowPcuHourIn As Double, ByVal opposingFlowVehHourIn As Double, ByVal opposingFlowFreeIn As Double, ByVal opposingVehicleSpeedIn As Speed, ByVal opposingVehicleSatFlowVehHourIn As Double)
            TimestepsOver = timestepsOverIn
            OpposingFlowPcuHour = opposingFlowPcuHourIn
            OpposingFlowVehHour = opposingFlowVehHourIn
            OpposingFlowFree = opposingFlowFreeIn
            OpposingVehicleSpeed = opposingVehicleSpeedIn
            OpposingVehicleSatFlowVehHour = opposingVehicleSatFlowVehHourIn
            ' Only when a debugger is attached, NaN or infinite speed, flows or saturation flow
            ' throw at construction. This stops a bad division at the point where it happened.
            ' OpposingFlowFree and TimestepsOver are not checked.
            If System.Diagnostics.Debugger.IsAttached Then
                If Double.IsNaN(OpposingVehicleSpeed.mps) Then
                    Throw New System.ArgumentException("Vehicle speed is odd!")
                End If
                If Double.IsInfinity(OpposingVehicleSpeed.mps) Then
                    Throw New System.ArgumentException("Vehicle speed is odd!")
                End If
                If Double.IsNaN(OpposingFlowPcuHour) Then
                    Throw New System.ArgumentException("Opposing Flow is odd!")
                End If
                If Double.IsInfinity(OpposingFlowPcuHour) Then
                    Throw New System.ArgumentException("Opposing Flow is odd!")
                End If
                If Double.IsNaN(OpposingFlowVehHour) Then
                    Throw New System.ArgumentException("Opposing Flow is odd!")
                End If
                If Double.IsInfinity(OpposingFlowVehHour) Then
                    Throw New System.ArgumentException("Opposing Flow is odd!")
                End If
                If Double.IsNaN(OpposingVehicleSatFlowVehHour) Then
                    Throw New System.ArgumentException("Opposing Flow is odd!")
                End If
                If Double.IsInfinity(OpposingVehicleSatFlowVehHour) Then
                    Throw New System.ArgumentException("Opposing Flow is odd!")
                End If
            End If
        End Sub
        Public ReadOnly TimestepsOver As Integer
        Public ReadOnly OpposingFlowPcuHour As Double
        Public ReadOnly OpposingFlowVehHour As Double
        Public ReadOnly OpposingFlowFree As Double
        Public ReadOnly OpposingVehicleSpeed As Speed
        Public ReadOnly OpposingVehicleSatFlowVehHour As Double
    End Class

End Namespace
