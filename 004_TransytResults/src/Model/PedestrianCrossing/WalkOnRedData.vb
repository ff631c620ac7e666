' Estimates the flow across a pedestrian crossing for one timestep. ComputeCrossingFlow makes
' OpposingTrafficCache fill, in one pass, the traffic flow opposing the crossing and a colour for
' each timestep. Green and red timesteps return the saturation flow for the crossing; amber and
' blue timesteps go to ComputeIntergreenFlow. That method weighs gap-acceptance probabilities
' across the cycle by a logit crossing probability and returns the smaller of a queue-based
' departure rate and a capacity limit. ApproachFlow, ConflictEntry and ConflictGroup are immutable
' holders for the cache's results and the crossing's conflicting approaches.
Imports Cpdm.Units

Namespace Model.PedestrianCrossing

    Friend Class CrossingFlowCalculator
        Public Sub New()
            'Do nothing
        End Sub

        ''' <summary>
        ''' The saturation flow comes from the queue built up to timestepEnd and the crossing width.
        ''' The period colour is read for timestep and also written to that timestep's result.
        ''' </summary>
        Public Shared Function ComputeCrossingFlow(pedestrianStopline As Model.Pedestrians.PedestrianStopline, timestep As Integer, timestepEnd As Integer) As FrameworkModelUnits.Flow.UnitFlowPCU

            Dim walkOnRedData As NetworkModel.PedestrianCrossingInfo = pedestrianStopline.WalkOnRedData.Input
            Dim intergreenPeriodDataIn As NetworkModel.SignalizedNetwork = pedestrianStopline.InputData._network

            'Forces the Opposing traffic rates to be calculated - no need to waste an argument
            Dim PedestrianOpposingTraffics As OpposingTrafficCache = pedestrianStopline.PedOpposingTrafficCache
            ' Must run before GetPeriod below, because the cached periods are filled only by
            ' EnsureComputed.
            PedestrianOpposingTraffics.EnsureComputed()

            'Delays minus intial Queues
            Dim delaysPedestrians As Model.Pedestrians.PedestrianStopline.QueueDelayResult = pedestrianStopline.ComputeQueueDelay(timestepEnd)
            'Potential outflows
            Dim potentialOutFlowPcu As FrameworkModelUnits.Flow.UnitFlowPCU = OpposingFlowCapacity.SaturationFlowCalculator.ComputeSaturationFlow(delaysPedestrians.Queue, walkOnRedData._crossingWidth.metre)

            Dim pedIntergreenPeriod As OpposingFlowCapacity.PeriodColour = PedestrianOpposingTraffics.GetPeriod(timestep)
            ' Saves the colour on the stopline's per-timestep result so it can be read after this
            ' call.
            pedestrianStopline.Timesteps2(timestep).Period = pedIntergreenPeriod

            Select Case pedIntergreenPeriod
                Case OpposingFlowCapacity.PeriodColour.Green     'If there is a demand Then the demand is always filtered, but in this instance, the demand is nothing
                    Return potentialOutFlowPcu
                Case OpposingFlowCapacity.PeriodColour.Red  'I have realised that Intergreen does not increase the pedestrian demand. The PedestrianFilteredOutFlow follows the Opposing traffic flow, but this can never follw the pedestrian demand
                    Return potentialOutFlowPcu
                ' Amber and blue are the two non-green colours that ClassifyPeriod gives when some
                ' timestep between this one and a green carries opposing arrivals.
                Case OpposingFlowCapacity.PeriodColour.Amber, OpposingFlowCapacity.PeriodColour.Blue
                    Return CrossingFlowCalculator.ComputeIntergreenFlow(pedestrianStopline, timestep, delaysPedestrians, potentialOutFlowPcu, pedIntergreenPeriod)
            End Select

            ' Reached only for a colour outside the four cases, such as the Black default of
            ' SimulationResults.
            Throw New System.NotImplementedException("Unknown Pedestrian Period")
        End Function

        ''' <summary>
        ''' Sums each cycle step's share of bunched and delayed arrival probability, weighted by the
        ''' logit crossing probability. It then turns the results into a queue-based departure rate
        ''' and a capacity cap and returns the smaller of the two.
        ''' </summary>
        Private Shared Function ComputeIntergreenFlow(pedestrianStopline As Model.Pedestrians.PedestrianStopline, timestep As Integer, queueDelay As Model.Pedestrians.PedestrianStopline.QueueDelayResult, potentialOutFlow As FrameworkModelUnits.Flow.UnitFlowPCU, period As OpposingFlowCapacity.PeriodColour) As FrameworkModelUnits.Flow.UnitFlowPCU
            'I have found that the average arrivals will be higher than average departures.
            'We cannot predict the average periods, when we cannot predict the average arrivals made during an intergreen Period.

            Dim walkOnRedData As NetworkModel.PedestrianCrossingInfo = pedestrianStopline.WalkOnRedData.Input
            Dim intergreenPeriodDataIn As NetworkModel.SignalizedNetwork = pedestrianStopline.InputData._network

            ' The cache's average green length per green period is passed to the logit model.
            Dim opposingTrafficSafetyMargin As Duration = pedestrianStopline.PedOpposingTrafficCache.GetAverageCycleTime()

            'Create a queue that grows as time interval (Queue delay)
            Dim pcuLength As FrameworkModelUnits.UnitDistance = intergreenPeriodDataIn.PcuLength
            ' Average delay per queued PCU; an empty queue gets zero instead.
            Dim CT_Condition As DelayMetrics.AverageDelayPerVeh = queueDelay.Delay / queueDelay.Queue
            If queueDelay.Queue.value = 0 Then CT_Condition = New DelayMetrics.AverageDelayPerVeh(0, Kind.Seconds)

            Dim waitingPedestrians As Double = 0.0
            Dim PedsToDepart As Double = 0

            Dim timestepIndex As Integer = 0            '0 based counter of the Intergreen timesteps
            Dim OpposingTraffic As OpposingFlowCapacity.OpposingFlowState = OpposingFlowCapacity.OpposingFlowCalculator.GetOpposingFlowState(pedestrianStopline, timestep)

            Dim stateOffset As Integer = 0
            ' Both probabilities start at 1, so the first step's share is 1 minus its own
            ' probability.
            Dim prevBunchedProbability As Double = 1D
            Dim prevDelayedProbability As Double = 1D
            timestepIndex = 0

            'Suspended Pedestrians from earlier timesteps,  used to adjust the bridge
            Dim bunchedTotal As Double = 0D

            Dim delayedTotal As Double = 0D

            ' One pass per timestep of the cycle, each advancing the opposing flow state by one
            ' step from the one before it.
            Do While timestepIndex < intergreenPeriodDataIn.TimeSteps

                Dim nextOpposingTraffic As OpposingFlowCapacity.OpposingFlowState = OpposingFlowCapacity.OpposingFlowCalculator.NextOpposingFlowState(OpposingTraffic, pedestrianStopline, timestep, timestepIndex + 1, stateOffset)
                Dim linkTimestep_Pedestrians As Cpdm.Units.VehicleFlowRate = New Cpdm.Units.VehicleFlowRate(nextOpposingTraffic.OpposingVehicleSatFlowVehHour, Kind.Hours)
                Dim linkTimestep24hr As Cpdm.Units.VehicleFlowRate = New Cpdm.Units.VehicleFlowRate(nextOpposingTraffic.OpposingFlowVehHour, Kind.Hours)  'Long term intergreen average hourly arrivals
                ' Ratio of PCU to vehicle opposing flow, set to 1 when there is no vehicle flow.
                Dim probNoOpposingTraffic As Double = nextOpposingTraffic.OpposingFlowPcuHour / nextOpposingTraffic.OpposingFlowVehHour
                If nextOpposingTraffic.OpposingFlowVehHour = 0 Then
                    probNoOpposingTraffic = 1
                End If
                FrameworkModelUnits.UnitDistance.Divide(FrameworkModelUnits.UnitDistance.Multiply(pcuLength, probNoOpposingTraffic), nextOpposingTraffic.OpposingVehicleSpeed)
                ' The safety margin is the time at the start of this step and the intergreen
                ' length is the time at its end. With a 2 s step and index 3, these are 6 s and 8
                ' s.
                Dim stopPedestrianSafetyMargin As Duration = Duration.Multiply(intergreenPeriodDataIn.TimestepLength, timestepIndex)
                Dim PedTimestepIntergreen As Duration = Duration.Multiply(intergreenPeriodDataIn.TimestepLength, timestepIndex + 1)

                'The First has the value of 1 as both the Arrivals and the QueueDepartures are 100% likely
                Dim bunchedProbability As Double = OpposingFlowCapacity.GapAcceptanceCalculator.BunchedArrivalProbability(linkTimestep_Pedestrians, linkTimestep24hr, PedTimestepIntergreen, nextOpposingTraffic.OpposingFlowFree)
                ' Each step's share is the drop in probability since the previous step. For
                ' example, 1 → 0.7 → 0.4 → 0.2 gives shares 0.3, 0.3, 0.2.
                Dim m_1_Next As Double = prevBunchedProbability - bunchedProbability
                Dim delayedProbability As Double = OpposingFlowCapacity.GapAcceptanceCalculator.DelayedArrivalProbability(linkTimestep_Pedestrians, linkTimestep24hr, PedTimestepIntergreen, nextOpposingTraffic.OpposingFlowFree)
                Dim m_2_Next As Double = prevDelayedProbability - delayedProbability

                ' The totals include step 0, which is needed for the remainder added at the last
                ' step, even though step 0's share itself is not weighted below.
                bunchedTotal += m_1_Next
                delayedTotal += m_2_Next

                ' Step 0 only updates the totals; crossing probabilities are applied from step 1
                ' on.
                If timestepIndex > 0 Then

                    Dim crossingProbability As Double = 0
                    ' The caller only passes Amber or Blue, so one of these two branches always
                    ' sets the probability.
                    If period = OpposingFlowCapacity.PeriodColour.Blue Then
                        crossingProbability = OpposingFlowCapacity.LogisticModel.ComputeLogitProbability(stopPedestrianSafetyMargin, walkOnRedData._crossingWidth, CT_Condition, walkOnRedData._laneCount, linkTimestep24hr, walkOnRedData._trafficDirection, walkOnRedData._impairedShare, opposingTrafficSafetyMargin, walkOnRedData._lookDirection, walkOnRedData._crossingStyle, walkOnRedData._adultShare, walkOnRedData._over60Share)
                    ElseIf period = OpposingFlowCapacity.PeriodColour.Amber Then
                        crossingProbability = OpposingFlowCapacity.LogisticModel.ComputeLogitProbability(stopPedestrianSafetyMargin, walkOnRedData._crossingWidth, CT_Condition, walkOnRedData._laneCount, linkTimestep24hr, walkOnRedData._trafficDirection, walkOnRedData._impairedShare, opposingTrafficSafetyMargin, walkOnRedData._lookDirection, walkOnRedData._crossingStyle, walkOnRedData._adultShare, walkOnRedData._over60Share)
                    Else
                        'Do nothing
                    End If


                    'I have a probabilty and the departures here judge the real situation
                    If timestepIndex = pedestrianStopline.InputData._network.TimeSteps - 1 Then

                        ' The shares telescope, so bunchedTotal equals 1 minus the latest bunched
                        ' probability. The last step therefore adds all the probability still
                        ' left beyond the loop to its own share, and the same holds for the delayed share.
                        m_1_Next += 1 - bunchedTotal
                        ' Over three steps with bunched probabilities 0.7, 0.4 and 0.2, the total
                        ' reaches 0.8, so the last share grows from 0.2 to 0.4.
                        m_2_Next += 1 - delayedTotal

                    End If
                    Dim waitingShare As Double = m_1_Next * crossingProbability
                    Dim departingShare As Double = m_2_Next * crossingProbability

                    waitingPedestrians += waitingShare
                    PedsToDepart += departingShare

                    ' These checks run only under an attached debugger; the departure checks after
                    ' the loop run every time.
                    If System.Diagnostics.Debugger.IsAttached Then
                        If Double.IsNaN(waitingPedestrians) Then
                            Throw New Exception("Arrivals probability has gone weird")
                        End If
                        If Double.IsInfinity(waitingPedestrians) Then
                            Throw New Exception("Arrivals probability has gone weird")
                        End If
                        If Double.IsNaN(PedsToDepart) Then
                            Throw New Exception("Queue probability has gone weird")
                        End If
                        If Double.IsInfinity(PedsToDepart) Then
                            Throw New Exception("Queue probability has gone weird")
                        End If
                    End If
                End If


                timestepIndex += 1
                ' The next iteration advances from the state just computed, so the opposing flow
                ' states are built as a chain across the cycle.
                OpposingTraffic = nextOpposingTraffic
                prevBunchedProbability = bunchedProbability
                prevDelayedProbability = delayedProbability

            Loop

            ' Total backlog of the stopline's links at this timestep, each link's per-second
            ' backlog times its timestep length.
            Dim queuedPCUs As MeasureModel.Occupancy = MeasureModel.Occupancy.Zero

            For Each configurationLink As Cpdm.Approaches.GivewayController In pedestrianStopline.links

                queuedPCUs = MeasureModel.Occupancy.Add(queuedPCUs, FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(New FrameworkModelUnits.Flow.UnitFlowPCU(configurationLink.States(timestep).Backlog, Kind.Seconds), configurationLink.InputData.Network.TimestepLength))
            Next

            ' Unqueued PCUs are weighted by the delayed share and queued PCUs by the bunched
            ' share, then divided by the timestep length. With queue 10, queued 4, shares 0.5 and
            ' 0.3 and a 2 s step, this gives (6×0.5 + 4×0.3)/2 = 2.1 PCU/s.
            Dim PedDeparturePCUUnfilered As FrameworkModelUnits.Flow.UnitFlowPCU = MeasureModel.Occupancy.Divide(MeasureModel.Occupancy.Add(MeasureModel.Occupancy.Multiply(MeasureModel.Occupancy.Subtract(queueDelay.Queue, queuedPCUs), PedsToDepart), MeasureModel.Occupancy.Multiply(queuedPCUs, waitingPedestrians)), pedestrianStopline.InputData._network.TimestepLength)
            ' The cap is the bunched share of the saturation flow. For example, 0.3 × 5 PCU/s =
            ' 1.5, which would win over the 2.1 above.
            Dim PedPCUFilteredMinuimExitCapacityPossible As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(waitingPedestrians, potentialOutFlow)


            ' Negative results are clamped to zero before the NaN and infinity checks and the
            ' final comparison.
            If PedDeparturePCUUnfilered.hour < 0 Then PedDeparturePCUUnfilered = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
            If PedPCUFilteredMinuimExitCapacityPossible.hour < 0 Then PedPCUFilteredMinuimExitCapacityPossible = FrameworkModelUnits.Flow.UnitFlowPCU.Zero

            If Double.IsNaN(PedDeparturePCUUnfilered.hour) Then
                Throw New Exception("Predicted Departures is Odd")
            End If
            If Double.IsInfinity(PedDeparturePCUUnfilered.hour) Then
                Throw New Exception("Predicted Departures is Odd")
            End If
            If Double.IsNaN(PedPCUFilteredMinuimExitCapacityPossible.hour) Then
                Throw New Exception("Maximum Departures is Odd")
            End If
            If Double.IsInfinity(PedPCUFilteredMinuimExitCapacityPossible.hour) Then
                Throw New Exception("Maximum Departures is Odd")
            End If

            If FrameworkModelUnits.Flow.UnitFlowPCU.IsLessThan(PedDeparturePCUUnfilered, PedPCUFilteredMinuimExitCapacityPossible) Then
                Return PedDeparturePCUUnfilered
            Else
                Return PedPCUFilteredMinuimExitCapacityPossible
            End If
        End Function

    End Class

    ' Pedestrian Entities

    ''' <summary>
    ''' Record the pedestrian safetyMargin for opposing traffic, on (the results from) walk on red data. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class OpposingTrafficCache
        ''' <summary>
        ''' Stays False until EnsureComputed fills the arrays, and Allocate sets it back to False.
        ''' </summary>
        Private _computed As Boolean = False

        Private _stopline As Model.Pedestrians.PedestrianStopline

        ''' <summary>
        ''' Indexed by timestep; filled only by EnsureComputed.
        ''' </summary>
        Private _approaches() As ApproachFlow
        Private _periods() As OpposingFlowCapacity.PeriodColour
        Private _averageTime As Duration    'The Pedestrian Opposing Traffic Intergreen Start Buffer Time

        Public Sub New(pedestrianStoplineIn As Model.Pedestrians.PedestrianStopline)
            Me._stopline = pedestrianStoplineIn
        End Sub

        ''' <summary>
        ''' ReDim to TimeSteps gives TimeSteps + 1 slots, and EnsureComputed fills slots 0 to
        ''' TimeSteps - 1. The constructor does not call this, so it must run before EnsureComputed,
        ''' which would otherwise index Nothing arrays.
        ''' </summary>
        Public Sub Allocate()
            Dim intergreenPeriodDataIn As NetworkModel.SignalizedNetwork = Me._stopline.InputData._network

            ReDim Me._approaches(intergreenPeriodDataIn.TimeSteps)
            ReDim Me._periods(intergreenPeriodDataIn.TimeSteps)
            Me._averageTime = New Duration
            Me._computed = False
        End Sub

        ''' <summary>
        ''' Fills the cache once; later calls do nothing until Allocate clears the flag.
        ''' </summary>
        Public Sub EnsureComputed()
            If Me._computed = False Then
                'Pedestrian related data
                Dim intergreenPeriodDataIn As NetworkModel.SignalizedNetwork = Me._stopline.InputData._network
                Me._averageTime = OpposingTrafficCache.ComputeAverageTime(Me._stopline)

                ' Approaches are filled before periods because ClassifyPeriod walks the cycle
                ' reading GetApproach for other timesteps.
                For i As Integer = 0 To intergreenPeriodDataIn.TimeSteps - 1
                    Me._approaches(i) = OpposingTrafficCache.BuildApproachFlow(Me._stopline, i)
                Next


                For i As Integer = 0 To intergreenPeriodDataIn.TimeSteps - 1
                    Me._periods(i) = OpposingTrafficCache.ClassifyPeriod(Me._stopline, i)
                Next

                Me._computed = True
            End If
        End Sub

        ''' <summary>
        ''' Valid only after EnsureComputed; before that the slot is empty.
        ''' </summary>
        Public Function GetApproach(timestep As Integer) As ApproachFlow
            Return Me._approaches(timestep)
        End Function

        Public Function GetPeriod(timestep As Integer) As OpposingFlowCapacity.PeriodColour
            Return Me._periods(timestep)
        End Function

        Public Function GetAverageCycleTime() As Duration
            Return Me._averageTime
        End Function

        'Forms the Results from Opposing Traffic from links

        Private Shared Function BuildApproachFlow(pedestrianStopline As Model.Pedestrians.PedestrianStopline, timestep As Integer) As ApproachFlow
            'Arrivals Hourly flow Passes back all the data needed to record this particular direction's data.
            'Pedestrian Arrivals being the holding value for the arrivals per Hour of PcuFactor (=1) vehicles by units

            Dim intergreenPeriodDataIn As NetworkModel.SignalizedNetwork = pedestrianStopline.InputData._network
            ' Sums, over each conflicting approach, the flows of that approach's links at a
            ' timestep shifted back by the clearance time, together with the approach's saturation
            ' flow and a flow-weighted average cruise speed.
            Dim timeSteps As Integer = intergreenPeriodDataIn.TimeSteps  'Number of Timesteps in the Intergreen Data

            'Check if there is a Ped Stopline for walk on reds

            If pedestrianStopline.WalkOnRedData.Conflicts.Count = 0 Then 'No demand
                ' With no conflicts, the result is zero arrivals, 30 km/h and 1800 per hour
                ' saturation.
                Return New ApproachFlow(New Cpdm.Units.FlowRate(FrameworkModelUnits.Flow.UnitFlowPCU.Zero, New Cpdm.Units.VehicleFlowRate(0, Kind.Hours)), New Speed(30, SpeedUnit.KilometresPerHour), New Cpdm.Units.FlowRate(New FrameworkModelUnits.Flow.UnitFlowPCU(1800, Kind.Hours), New Cpdm.Units.VehicleFlowRate(1800, Kind.Hours)))
            End If

            Dim Arrivals_Tot As Cpdm.Units.FlowRate = New Cpdm.Units.FlowRate(FrameworkModelUnits.Flow.UnitFlowPCU.Zero, Cpdm.Units.VehicleFlowRate.Zero)
            Dim Saturation_Tot As Cpdm.Units.FlowRate = New Cpdm.Units.FlowRate(FrameworkModelUnits.Flow.UnitFlowPCU.Zero, Cpdm.Units.VehicleFlowRate.Zero)

            'Speed
            Dim linkTotalSpeed As Speed = New Speed(0, SpeedUnit.KilometresPerHour)
            Dim CruiseSpeedTotal As Speed = New Speed(0, SpeedUnit.KilometresPerHour)
            Dim linksCount As Integer = 0                                 'Cruise Speed of each Link added together as an average
            Dim offsetTimestep As Integer

            For Each obj As ConflictEntry In pedestrianStopline.WalkOnRedData.Conflicts

                ' The clearance time in timesteps is converted with CInt, which rounds halves to
                ' even: 5 s over 2 s steps gives 2.5, which becomes 2. The result goes through
                ' WrapIntoRange with timeSteps before it is used as an index.
                offsetTimestep = Cpdm.Timing.ModuloWrapper.WrapIntoRange(timestep - CInt(Duration.Divide(obj.ApproachInput._clearanceTime, intergreenPeriodDataIn.TimestepLength)), timeSteps)

                Dim arrivals_Part As Cpdm.Units.FlowRate = New Cpdm.Units.FlowRate(FrameworkModelUnits.Flow.UnitFlowPCU.Zero, Cpdm.Units.VehicleFlowRate.Zero)

                For Each configurationLink As App.Stoplines.StoplineBase In obj.Stopline.links

                    Dim configurationLinkHourlyArrivals As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                    Dim congurationLink24Pcu As Cpdm.Units.VehicleFlowRate = Cpdm.Units.VehicleFlowRate.Zero

                    ' Traffic leaving the junction is read from the link's out flow, and traffic
                    ' entering from its unified result out flow. Both are PCU per second, and
                    ' vehicles are PCU divided by the link's PCU factor.
                    Select Case obj.ApproachInput._trafficDirection
                        Case NetworkModel.SignalState.OutOfJunction
                            configurationLinkHourlyArrivals = New FrameworkModelUnits.Flow.UnitFlowPCU(configurationLink._stoplineStates(offsetTimestep)._outFlow, Kind.Seconds)
                            congurationLink24Pcu = New Cpdm.Units.VehicleFlowRate(configurationLinkHourlyArrivals.second / configurationLink.InputData.Flow.PcuFactor, Kind.Seconds)
                        Case NetworkModel.SignalState.IntoJunction
                            configurationLinkHourlyArrivals = New FrameworkModelUnits.Flow.UnitFlowPCU(configurationLink._stoplineStates(offsetTimestep).getSomeKindOfUnifiedResultOutFlow, Kind.Seconds)
                            congurationLink24Pcu = New Cpdm.Units.VehicleFlowRate(configurationLinkHourlyArrivals.second / configurationLink.InputData.Flow.PcuFactor, Kind.Seconds)
                        Case Else
                            Throw New System.NotImplementedException("Unknown Traffic Direction")
                    End Select

                    'Adding part arrivals to all arrivals.
                    arrivals_Part = Cpdm.Units.FlowRate.Add(arrivals_Part, New Cpdm.Units.FlowRate(configurationLinkHourlyArrivals, congurationLink24Pcu))
                    ' Each cruise speed is weighted by its vehicle flow per hour, and a plain sum
                    ' and count are also kept in case the total flow is zero.
                    linkTotalSpeed = Speed.Add(linkTotalSpeed, Speed.Multiply(configurationLink.InputData.CruiseSpeed, congurationLink24Pcu.hour))
                    CruiseSpeedTotal = Speed.Add(CruiseSpeedTotal, configurationLink.InputData.CruiseSpeed)
                    linksCount += 1
                Next

                Dim saturationPart As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                Dim saturationPart24Pcu As Cpdm.Units.VehicleFlowRate = Cpdm.Units.VehicleFlowRate.Zero

                ' Saturation comes from the conflict's own flow when traffic leaves the junction,
                ' and from the stopline's saturation flow when it enters.
                Select Case obj.ApproachInput._trafficDirection
                    Case NetworkModel.SignalState.OutOfJunction
                        saturationPart = obj.ApproachInput._conflictFlow
                        saturationPart24Pcu = New Cpdm.Units.VehicleFlowRate(saturationPart.second / arrivals_Part.PcuFactor, Kind.Seconds)
                    Case NetworkModel.SignalState.IntoJunction
                        saturationPart = obj.Stopline.InputData._saturationFlow
                        saturationPart24Pcu = New Cpdm.Units.VehicleFlowRate(saturationPart.second / arrivals_Part.PcuFactor, Kind.Seconds)
                    Case Else
                        Throw New System.NotImplementedException("Unknown Traffic Direction!")
                End Select

                Saturation_Tot = Cpdm.Units.FlowRate.Add(Saturation_Tot, New Cpdm.Units.FlowRate(saturationPart, saturationPart24Pcu))
                'Adding part arrivals to the total arrivals.
                Arrivals_Tot = Cpdm.Units.FlowRate.Add(Arrivals_Tot, arrivals_Part)
            Next

            ' Flow-weighted mean speed: links at 36 km/h with 100 veh/h and at 54 km/h with 300
            ' veh/h give 19800/400 = 49.5 km/h. With zero total flow, this is replaced by the
            ' plain mean of the cruise speeds.
            Dim averageSpeed As Speed = Speed.Divide(linkTotalSpeed, Arrivals_Tot.veh.hour)
            If Arrivals_Tot.veh.hour = 0 Then
                averageSpeed = Speed.Divide(CruiseSpeedTotal, linksCount)
            End If

            Return New ApproachFlow(Arrivals_Tot, averageSpeed, Saturation_Tot)
        End Function

        ''' <summary>
        ''' Steps forward from timestep until an enabled one is found. Any step on the way with
        ''' opposing arrivals above 0.001 PCU/s, or a full lap without an enabled step, gives False.
        ''' The starting step is checked too.
        ''' </summary>
        Private Shared Function ReachesGreenForward(pedestrianStopline As Model.Pedestrians.PedestrianStopline, timestep As Integer) As Boolean
            Dim timeSteps As Integer = pedestrianStopline.InputData._network.TimeSteps
            Dim m_PedestrianOpposingTrafficParallel As OpposingTrafficCache = pedestrianStopline.PedOpposingTrafficCache
            Dim index As Integer
            Dim threshold As FrameworkModelUnits.Flow.UnitFlowPCU = New FrameworkModelUnits.Flow.UnitFlowPCU(0.001, Kind.Seconds)

            index = timestep
            Do Until pedestrianStopline.Timesteps(index).Input._isEnabled
                If FrameworkModelUnits.Flow.UnitFlowPCU.IsGreaterThan(m_PedestrianOpposingTrafficParallel.GetApproach(index).Arrivals.pcu, threshold) Then
                    Return False
                End If

                index = Cpdm.Timing.ModuloWrapper.WrapIntoRange(index + 1, timeSteps)
                If index = timestep Then
                    Return False
                End If
            Loop

            Return True
        End Function

        ''' <summary>
        ''' Mirror of ReachesGreenForward that steps backwards through the cycle.
        ''' </summary>
        Private Shared Function ReachesGreenBackward(pedestrianStopline As Model.Pedestrians.PedestrianStopline, timestep As Integer) As Boolean
            Dim timeSteps As Integer = pedestrianStopline.InputData._network.TimeSteps
            Dim m_PedestrianOpposingTrafficParallel As OpposingTrafficCache = pedestrianStopline.PedOpposingTrafficCache
            Dim index As Integer
            Dim threshold As FrameworkModelUnits.Flow.UnitFlowPCU = New FrameworkModelUnits.Flow.UnitFlowPCU(0.001, Kind.Seconds)

            index = timestep
            Do Until pedestrianStopline.Timesteps(index).Input._isEnabled
                If FrameworkModelUnits.Flow.UnitFlowPCU.IsGreaterThan(m_PedestrianOpposingTrafficParallel.GetApproach(index).Arrivals.pcu, threshold) Then
                    Return False
                End If

                index = Cpdm.Timing.ModuloWrapper.WrapIntoRange(index - 1, timeSteps)
                If index = timestep Then
                    Return False
                End If
            Loop

            Return True
        End Function

        ''' <summary>
        ''' An enabled timestep is Green. Otherwise the timestep is Red when the next green ahead is
        ''' reached with no opposing arrivals on the way, Amber when only the last green behind is,
        ''' and Blue when neither is.
        ''' </summary>
        Private Shared Function ClassifyPeriod(pedestrianStopline As Model.Pedestrians.PedestrianStopline, timestep As Integer) As OpposingFlowCapacity.PeriodColour
            Dim result As OpposingFlowCapacity.PeriodColour

            If pedestrianStopline.Timesteps(timestep).Input._isEnabled Then
                result = OpposingFlowCapacity.PeriodColour.Green
            Else
                If OpposingTrafficCache.ReachesGreenForward(pedestrianStopline, timestep) Then
                    result = OpposingFlowCapacity.PeriodColour.Red
                Else
                    If OpposingTrafficCache.ReachesGreenBackward(pedestrianStopline, timestep) Then
                        result = OpposingFlowCapacity.PeriodColour.Amber
                    Else
                        result = OpposingFlowCapacity.PeriodColour.Blue
                    End If
                End If
            End If

            Return result
        End Function


        ''' <summary>
        ''' Average length of an enabled period. Enabled timestep lengths are summed, and each
        ''' enabled step followed by a disabled one (wrapping round the cycle) ends one period. For
        ''' example, ten 2 s steps enabled at 0–2 and 5–6 give 10 s over 2 periods, 5 s.
        ''' </summary>
        Private Shared Function ComputeAverageTime(stopline As Cpdm.Stoplines.Approach) As Duration
            Dim timeSteps As Integer = stopline.InputData._network.TimeSteps
            Dim enabledTime As Duration = New Duration(0, Kind.Seconds)

            Dim periodCount As Integer = 0
            For i As Integer = 0 To timeSteps - 1
                If stopline.Timesteps(i).Input._isEnabled Then
                    enabledTime = Duration.Add(enabledTime, stopline.InputData._network.TimestepLength)
                    Dim nextIndex As Integer = Cpdm.Timing.ModuloWrapper.WrapIntoRange(i + 1, timeSteps)
                    If Not stopline.Timesteps(nextIndex).Input._isEnabled Then
                        periodCount += 1
                    End If
                End If
            Next

            ' Zero periods happens both when nothing is enabled and when every step is enabled,
            ' and both return zero.
            If periodCount = 0 Then
                'the end of the InterGreen is the default value
                Return Duration.Zero
            Else
                Return Duration.Divide(enabledTime, periodCount)
            End If

        End Function

    End Class

    ''' <summary>
    ''' Arrivals of PCU s per Hour and the departures in a given time on intergreen
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ApproachFlow
        ''' <summary>
        ''' Opposing arrivals, their average speed and the saturation flow for one timestep, fixed
        ''' at construction.
        ''' </summary>
        Public ReadOnly Arrivals As Cpdm.Units.FlowRate
        Public ReadOnly AverageSpeed As Speed
        Public ReadOnly SaturationFlow As Cpdm.Units.FlowRate

        Public Sub New(flowIn As Cpdm.Units.FlowRate, speedIn As Speed, saturationFlowIn As Cpdm.Units.FlowRate)
            Me.Arrivals = flowIn
            Me.AverageSpeed = speedIn
            Me.SaturationFlow = saturationFlowIn

            ' Flows and speed are checked for NaN and infinity only when a debugger is attached.
            If System.Diagnostics.Debugger.IsAttached Then
                If Double.IsNaN(Me.AverageSpeed.mps) Then Throw New ArgumentException("Speed is Odd!")
                If Double.IsInfinity(Me.AverageSpeed.mps) Then Throw New ArgumentException("Speed is Odd!")

                If Double.IsNaN(Me.Arrivals.pcu.hour) Then Throw New ArgumentException("Flow is Odd!")
                If Double.IsInfinity(Me.Arrivals.pcu.hour) Then Throw New ArgumentException("Flow is Odd!")
                If Double.IsNaN(Me.Arrivals.veh.hour) Then Throw New ArgumentException("Flow is Odd!")
                If Double.IsInfinity(Me.Arrivals.veh.hour) Then Throw New ArgumentException("Flow is Odd!")

                If Double.IsNaN(Me.SaturationFlow.veh.hour) Then Throw New ArgumentException("Sat Flow is Odd!")
                If Double.IsInfinity(Me.SaturationFlow.veh.hour) Then Throw New ArgumentException("Sat Flow is Odd!")
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Links one walk-on-red conflict's input to the approach stopline whose links supply the
    ''' opposing flow.
    ''' </summary>
    Public Class ConflictEntry

        Public ReadOnly ApproachInput As NetworkModel.WalkOnRedConflict
        Public ReadOnly Stopline As Cpdm.Stoplines.Approach
        Public Sub New(inputDataIn As NetworkModel.WalkOnRedConflict, stoplineIn As Cpdm.Stoplines.Approach)
            Me.ApproachInput = inputDataIn
            Me.Stopline = stoplineIn
        End Sub

    End Class

    ''' <summary>
    ''' All of a crossing's conflicts with its crossing inputs; an empty list makes
    ''' BuildApproachFlow return its default flows.
    ''' </summary>
    Public Class ConflictGroup
        Public ReadOnly Input As NetworkModel.PedestrianCrossingInfo
        Public ReadOnly Conflicts As IList(Of ConflictEntry)
        Public Sub New(inputDataIn As NetworkModel.PedestrianCrossingInfo, conflictsIn As List(Of ConflictEntry))
            Me.Input = inputDataIn
            Me.Conflicts = conflictsIn
        End Sub
    End Class

End Namespace
