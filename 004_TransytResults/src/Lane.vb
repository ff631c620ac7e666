Imports Animation
Imports Control
Imports Cpdm.Units
Imports DelayCalculation
Imports DelayMetrics
Imports Events
Imports FrameworkModelUnits.Flow
Imports LaneSimulation.Context
Imports LaneSimulation.Statistics
Imports LaneSimulationModel.Vehicles
Imports Localisation
Imports MeasureModel

''' -------------------------------------------------------------------------------------------------
''' <summary>   Class representing a single traffic lane. </summary>
''' -------------------------------------------------------------------------------------------------
Namespace LaneSimulationModel.Layout
''' <summary>
''' Departures are event driven. A lane holds at most one pending departure event, and it is
''' released only when the downstream lanes have space and any signal allows it.
''' </summary>
Public Class Lane
    Inherits ItemWithSignals

#Region "   MEMBER VARIABLES    "

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Id of this lane. </summary>
    ''' -------------------------------------------------------------------------------------------------
    Public ReadOnly Id As String                                          '   Name/Id of lane.
    Public ParentStream As TrafficStream                                 '   TrafficStream to which this lane belongs
    Public StoragePcu As Integer = 0                                      '   Storage of the lane in PCU

    Private _timesegments() As RollingLaneStatistics                        '   Statistics for each time segment
    Private WithEvents _departingVehsWindow As FlowWindow     '   Window for departing traffic
    Private WithEvents _arrivingVehsWindow As FlowWindow      '   Window for arriving traffic
    Private WithEvents _departingVehsWindowForControllingFlow As IFlowSource

    Private _accumulatedDelay As VehiclePcuDelay
    Private _departureCount As Integer
    ''' <summary>
    ''' Weighted stop delay of departed vehicles, waiting to be recorded by RecordTimestepStats.
    ''' </summary>
    Public _pendingDelay As Double
    Private _departureRate As FlowRate
    ''' <summary>
    ''' Negative flow balance carried between rate calculations.
    ''' </summary>
    Private _flowShortfall As UnitFlowPCU = UnitFlowPCU.Zero

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Indicates how vehicles are allowed to depart from this lane </summary>
    ''' -------------------------------------------------------------------------------------------------
    Private arrivalMode_ As PathType = PathType.Exponential

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Queue for representing 'Waiting' vehicles </summary>
    ''' -------------------------------------------------------------------------------------------------
    Private WithEvents _queue As VehicleQueue

    Private expectedArrivingVeh_ As Vehicle
    Private Signals_corresponding_to_expectedArrivingVeh As Boolean = False
    ''' <summary>
    ''' Used by ScheduleNextDeparture to decide whether a lone vehicle may leave at once.
    ''' </summary>
    Private _lastDepartureTime As Duration = Duration.Zero

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Holds the scheduled departure event (If any) </summary>
    ''' -------------------------------------------------------------------------------------------------
    Private allowResumeBackOfQueue_ As VehicleEvent = Nothing

    ''' <summary>
    ''' These three values describe the pending departure as scheduled and are the basis for
    ''' rescaling it.
    ''' </summary>
    Private _departureScheduledAt As Duration
    Private _departureHeadway As Duration
    Private _departureScheduledRate As FlowRate
    Private _controllingFlowEnabled As Boolean

    ''' <summary>
    ''' Lanes of the streams that conflict with this one, filled in Initialize on the first
    ''' interval.
    ''' </summary>
    Private _downstreamLanes As List(Of Lane) = New List(Of Lane)
    Private maxFlowByMovement_ As Dictionary(Of TrafficStreamPair, UnitFlowPCU)  '   Cache of max flow permitted for each movement
    ''' <summary>
    ''' Vehicles dispatched to this lane that have not yet joined the queue. Each one holds 1 PCU of
    ''' storage.
    ''' </summary>
    Public VehiclesInLane As List(Of Vehicle) = New List(Of Vehicle)
    Private _lastAnimationEvent As TimedEvent
    ''' <summary>
    ''' Stop count for each queued vehicle. An entry is added on arrival and removed on departure.
    ''' </summary>
    Public _vehicleDelays As Dictionary(Of Vehicle, Integer) = New Dictionary(Of Vehicle, Integer)

    ''' <summary>
    ''' Queue of vehicles waiting in this lane
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Queue As VehicleQueue
        Get
            Return _queue
        End Get
    End Property

    ''' <summary>
    ''' Timesegment data for traffic leaving this lane 
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Timesegments As RollingLaneStatistics()
        Get
            Return _timesegments
        End Get
    End Property

    ''' <summary>
    ''' Window for traffic leaving this lane
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property DepartingVehsWindow As FlowWindow
        Get
            Return _departingVehsWindow
        End Get
    End Property

    '''  <summary>
    ''' Window for traffic leaving this lane that controls the flow of other streams
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property DepartingVehsWindowForControllingFlow As IFlowSource
        Get
            Return _departingVehsWindowForControllingFlow
        End Get
    End Property

    ''' <summary>
    ''' Window for traffic entering this lane
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property ArrivingVehsWindow As FlowWindow
        Get
            Return _arrivingVehsWindow
        End Get
    End Property

    ''' <summary>
    ''' Max Flow allowed from this lane for each movement.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property MaxFlowByMovement As Dictionary(Of TrafficStreamPair, UnitFlowPCU)
        Get
            Return maxFlowByMovement_
        End Get
    End Property

    Public ReadOnly Property DownstreamLanes As List(Of Lane)
        Get
            Return _downstreamLanes
        End Get
    End Property

#End Region

#Region "   CONSTRUCTORS    "

    ''' <summary>
    ''' The queue, windows and statistics stay Nothing until Initialize runs, and most members
    ''' require them.
    ''' </summary>
    Public Sub New(ByVal idIn As String, ByVal storagePCUIn As Integer, ByVal parentTrafficStreamIn As TrafficStream)
        Id = idIn
        StoragePcu = storagePCUIn
        ParentStream = parentTrafficStreamIn
    End Sub

#End Region

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Determines whether this lane has space for the specified arriving vehicle. </summary>
    '''
    ''' <param name="vehicle">  The arriving vehicle. </param>
    '''
    ''' <returns>   <c>true</c> if there is space; otherwise, <c>false</c>. </returns>
    ''' -------------------------------------------------------------------------------------------------
    Public Function HasSpaceFor(ByVal vehicle As Vehicle) As Boolean
        ' Each vehicle still travelling toward this lane counts as exactly 1 PCU, whatever its
        ' size, on top of the PCU already queued. A vehicle that is itself in transit is not
        ' counted against its own space. For example, with StoragePcu 10, 6.5 PCU queued and 3 in
        ' transit, 0.5 PCU is left, so the result is false.
        Dim totalVehsPCU As Double = _queue.BackOfQueue.pcu.value + VehiclesInLane.Count
        If VehiclesInLane.Contains(vehicle) Then
            totalVehsPCU -= 1
        End If
        ' At least one whole PCU must be free. A remainder between 0 and 1 counts as full.
        Return (StoragePcu - totalVehsPCU) >= 1.0#
    End Function

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Records the queue length for a frame. </summary>
    ''' -------------------------------------------------------------------------------------------------
    Public Sub UpdateTimesegment(ByVal context As SimulationContext, ByVal timeStep As SimulationStep, ByVal frameNo As Integer)
        ' The time segment index must lie within 0 to Options.TimesegmentCount, the bounds created in
        ' Initialize.
        Dim stats As RollingLaneStatistics = _timesegments(timeStep.TimeSegment)
        stats.RecordSegmentQueue(_queue.Length, frameNo, timeStep.Trial)
        stats.RecordSegmentQueueSample(_queue.Length, frameNo, timeStep.Trial)
    End Sub

    Public Sub StartQueueUpdate(ByVal context As SimulationContext, ByVal timeStep As SimulationStep)
        _queue.ResetStatistics()
    End Sub

    Public Sub EndQueueUpdate(ByVal context As SimulationContext, ByVal timeStep As SimulationStep)
        _queue.UpdateMidpointMeanMax()
    End Sub

    Public Sub RecordTimestepStats(ByVal context As SimulationContext, ByVal timeStep As SimulationStep)

        Dim timeSegmentData As RollingLaneStatistics = _timesegments(timeStep.TimeSegment)
        Dim delay As Double
        Dim counted As Integer

        ' If no queue was recorded at the end of red, record the queue now
        Dim queueLengthAtEndOfRedTimeSegment As QueueState = _queue.EndOfRed
        ' A zero end-of-red queue means none was recorded during the step, so the current queue is
        ' recorded instead.
        If Not (queueLengthAtEndOfRedTimeSegment.pcu.value > 0) Then
            _queue.RecordEndOfRed()
        End If

        timeSegmentData.AccumulateQueueStats(_queue, timeStep.Trial)

        Dim departingVehicleTotalsForTimeSegment As FlowRate = _departingVehsWindow.TotalFlow
        timeSegmentData.AccumulateThroughput(departingVehicleTotalsForTimeSegment, timeStep.Trial)

        Dim departingVehicleTotalsByClass As FlowRate = departingVehicleTotalsForTimeSegment
        timeSegmentData.AccumulateThroughputWithPausing(departingVehicleTotalsByClass, timeStep.Trial)

        Dim arrivingVehicleTotalsForTimeSegment As FlowRate = _arrivingVehsWindow.TotalFlow
        timeSegmentData.AccumulateDemandFlow(arrivingVehicleTotalsForTimeSegment, timeStep.Trial)

        For Each vehicleClass As TrafficStreamPair In ParentStream.Movements
            Dim movementStats As QueueMetrics = timeSegmentData.GetResultsForKey(vehicleClass)
            Dim arrivingVehicleTotalsByClass_ As FlowRate = _arrivingVehsWindow(vehicleClass, Nothing)
            movementStats.AddRollingDemandFlow(arrivingVehicleTotalsByClass_, timeStep.Trial)
        Next

        ' The departure count is reset after it is recorded, so each step holds only its own
        ' departures.
        timeSegmentData.AccumulateDepartures(New Occupancy(_departureCount), timeStep.Trial)
        _departureCount = 0

        delay = 0.0
        counted = 0
        ' Sums the stop weights of tracked queued vehicles. It stops once every queued vehicle
        ' has been counted.
        For Each queuedVeh As Vehicle In Queue
            If _vehicleDelays.Keys.Contains(queuedVeh) Then
                delay += DelayWeight(_vehicleDelays(queuedVeh))
                counted += 1
                If counted = Queue.Count Then
                    Exit For
                End If
            End If
        Next

        ' Departure delays gathered since the last step are added to the queued delay, recorded,
        ' and then cleared so each step reports only its own.
        _pendingDelay += delay
        timeSegmentData.AccumulateStops(_pendingDelay, timeStep.Trial)
        _pendingDelay = 0.0

        For Each queuedVeh As Vehicle In _queue
            Dim adjustment As VehiclePcuDelay = DelayUpdater.GetLaneDelayAdjustment(context, timeStep, queuedVeh)
            _accumulatedDelay = _accumulatedDelay + adjustment
        Next

        timeSegmentData.AccumulateIntegratedQueue(_accumulatedDelay.veh, _accumulatedDelay.pcu, timeStep.Trial)
        ' The delay is reset after being recorded, so the next step accumulates from zero.
        _accumulatedDelay = VehiclePcuDelay.Unit()

        timeSegmentData.RecordLaneQueueValues(_queue.QueueForTimeSegmentEnd, timeStep.Trial)

        timeSegmentData.FeedConvergenceSample(timeStep.Trial, context)

        timeSegmentData.SetConvergence(timeSegmentData(context.Options.StopCriteriaValue), timeStep.Trial, context.Options.StopCriteriaValue)

    End Sub

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Calculates the rate at which vehicles may depart from this lane. </summary>
    ''' -------------------------------------------------------------------------------------------------
    Private Sub UpdateVehicleFlowForEachDesiredFlow(ByVal vehicle As Vehicle, Optional ByVal timeStep As SimulationStep = Nothing)

        Dim arrivalsPCU_ As UnitFlowPCU = Nothing
        Dim trafficStreamVehNumber As Boolean = False

        If ParentStream.PathType = PathKind.Unopposed Then
            arrivalsPCU_ = UnitFlowPCU.Divide(ParentStream.Flow, ParentStream.Lanes.Count)
        Else
            Dim MaxFlowPermitted As Tuple(Of UnitFlowPCU?, Boolean) = ConflictCalculator.GetConflictFlow(ParentStream.OwningNetwork, vehicle, ParentStream.Profiles, ParentStream.PathType, timeStep)
            trafficStreamVehNumber = True
            arrivalsPCU_ = UnitFlowPCU.Divide(MaxFlowPermitted.Item1.Value, ParentStream.Lanes.Count)
            ' A signalised stream whose conflict result sets the flag is not treated as
            ' conflicting when the give-way state is derived.
            If MaxFlowPermitted.Item2 AndAlso ParentStream.IsSignalised Then
                trafficStreamVehNumber = False
            End If
        End If

        ' Any negative flow left over from the last call is carried into this one. If the result
        ' is still negative, it is kept as the new shortfall and the departure rate is held at
        ' zero. Otherwise the shortfall is cleared.
        arrivalsPCU_ = UnitFlowPCU.Add(arrivalsPCU_, _flowShortfall)
        If arrivalsPCU_.hour < 0 Then
            _flowShortfall = arrivalsPCU_
            arrivalsPCU_ = UnitFlowPCU.Zero
        Else
            _flowShortfall = UnitFlowPCU.Zero
        End If

        _departureRate = New FlowRate(arrivalsPCU_, 1.0)

        arrivalMode_ = ConflictCalculator.GetGiveWayState(vehicle, Me, trafficStreamVehNumber, arrivalMode_, Signals_corresponding_to_expectedArrivingVeh, expectedArrivingVeh_, Signals)
    End Sub

    Private Sub UpdateVehicleFlowForEachControllingFlow(ByVal timeStep As SimulationStep)

        If _controllingFlowEnabled AndAlso DepartingVehsWindowForControllingFlow IsNot Nothing Then

            ' The cache is created lazily, with every movement of the parent stream at zero, so
            ' later lookups by movement always find a key.
            If maxFlowByMovement_ Is Nothing Then
                maxFlowByMovement_ = New Dictionary(Of TrafficStreamPair, UnitFlowPCU)
                For Each movement As TrafficStreamPair In ParentStream.Movements
                    maxFlowByMovement_.Add(movement, UnitFlowPCU.Zero)
                Next
            End If

            ' Movement limits are recalculated only from the second trial onward, and only for
            ' monitored streams.
            If timeStep.Trial > 1 AndAlso ParentStream.IsMonitored Then
                Dim arrivingFlow_ As FlowRate = _arrivingVehsWindow.TotalFlow
                Dim maxFlow_ As UnitFlowPCU = arrivingFlow_.pcu
                Dim flowThatHasArrived As UnitFlowPCU = maxFlow_

                For Each pathDestination As TrafficStreamPair In ParentStream.Movements
                    ' Each movement starts from the flow that has actually arrived for it.
                    maxFlowByMovement_(pathDestination) = _arrivingVehsWindow(pathDestination, Nothing).pcu
                Next

                ' Only a queue longer than 1 PCU rescales the movements. For each movement, the
                ' arrived flow is scaled by the ratio of its maximum flow to the total arrived
                ' flow.
                If _queue.LengthPCU.value > 1.0F Then
                    For Each movement As TrafficStreamPair In ParentStream.Movements

                        ' With signals, the signal's movement limit is used. It is replaced by the
                        ' opposed maximum for SingleConflict streams, and for MultipleConflicts streams that have a
                        ' matching conflict. Without signals, the lane capacity is used.
                        If Signals IsNot Nothing Then
                            maxFlow_ = Signals.GetUnitFlow(movement)
                            If ParentStream.PathType = PathKind.SingleConflict Then
                                maxFlow_ = ParentStream.Profiles.First().MaxFlowOpposed
                            ElseIf ParentStream.PathType = PathKind.MultipleConflicts AndAlso movement.Destination IsNot Nothing Then
                                Dim conflict As StreamConflict = ParentStream.Profiles.Where(Function(candidate) candidate.DestinationTrafficStream = movement.Destination.Name).FirstOrDefault()
                                If conflict IsNot Nothing Then
                                    maxFlow_ = conflict.MaxFlowOpposed
                                End If
                            End If
                        Else
                            maxFlow_ = ConflictCalculator.GetLaneCapacity(Me)
                        End If

                        ' When nothing has arrived, the ratio is skipped and the movement is
                        ' limited to zero.
                        If flowThatHasArrived.hour = 0.0 Then
                            maxFlowByMovement_(movement) = UnitFlowPCU.Zero
                        Else
                            Dim flowRatio As Double = UnitFlowPCU.Divide(maxFlow_, flowThatHasArrived)
                            maxFlowByMovement_(movement) = UnitFlowPCU.Multiply(maxFlowByMovement_(movement), flowRatio)
                        End If
                    Next
                End If

                For Each flow As TrafficStreamPair In ParentStream.Movements
                    ' The cast holds because this code runs only with controlling flow enabled,
                    ' and in that case Initialize only ever creates a VehicleWindow.
                    DirectCast(DepartingVehsWindowForControllingFlow, VehicleWindow).SetMovementFlow(maxFlowByMovement_(flow), flow)
                Next

                ' Controlled flows are recomputed only when this lane has conflicting lanes.
                If _downstreamLanes.Count > 0 Then
                    ParentStream.ComputeControlledFlows(timeStep)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Method to register an arriving vehicle as waiting in the queue.
    ''' </summary>
    ''' <param name="context"></param>
    ''' <param name="timeStep"></param>
    ''' <param name="vehicle"></param>
    ''' <remarks></remarks>
    Public Sub AddArrivingVehicle(ByVal context As SimulationContext, ByVal timeStep As SimulationStep, ByVal vehicle As Vehicle)
        vehicle.Traverser.Advance()

        ' If vehicle is on the arriving list, remove it
        If VehiclesInLane.Remove(vehicle) Then
            AddAnimationEvent(context, timeStep, QueueEvent.QueueEventType.Release, vehicle, Nothing)
        End If

        ' Add to queue
        _queue.AddVehicle(context, timeStep, vehicle)

        ArrivingVehsWindow.ApplyDelay(context, timeStep, vehicle)

        If ParentStream.IsMonitored Then
            UpdateVehicleFlowForEachControllingFlow(timeStep)
        End If

        'Add animation for joining of queue
        _lastAnimationEvent = AddAnimationEvent(context, timeStep, QueueEvent.QueueEventType.Join, vehicle, Nothing)

        vehicle.UpdateTimeStep(timeStep)

        ' Dictionary.Add throws if the vehicle is already tracked, so a vehicle must leave through
        ' DepartVehicle before it can join a queue again. It starts with a stop count of 1.
        _vehicleDelays.Add(vehicle, 1)

        ' If this is the first vehicle in the queue, let the front of the queue update
        If _queue.Count = 1 Then
            context.Results.AddReadyEvent(New VehicleEvent(timeStep.Time, StateE.signalsGoGreen, Me, Nothing))
        End If
    End Sub

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Schedules the departure of the vehicle at the front of the queue. </summary>
    ''' <param name="context">             The simulation context </param>
    ''' <param name="timeStep">          The current step. </param>
    ''' -------------------------------------------------------------------------------------------------
    Public Sub ScheduleNextDeparture(ByVal context As SimulationContext, ByVal timeStep As SimulationStep)
        ' Only one departure may be pending. It is cleared in DepartVehicle and in Initialize.
        If allowResumeBackOfQueue_ Is Nothing Then
            Dim vehBeingReleased_ As Vehicle
            Dim departureTime As Duration

            ' An empty queue schedules nothing.
            If _queue.LengthVeh.value <> 0.0# Then
                vehBeingReleased_ = _queue.PeekFront()

                UpdateVehicleFlowForEachDesiredFlow(vehBeingReleased_, timeStep)

                'Calculate the time after which the vehicle at the head of the queue may depart
                departureTime = ConflictCalculator.CalculateHeadway(Me, context, _departureRate, arrivalMode_)
                ' Mode Staggered applies for a single headway and then becomes Uniform.
                If arrivalMode_ = PathType.Staggered Then
                    arrivalMode_ = PathType.Uniform
                End If

                ' A lone vehicle in Uniform mode may be released at once, depending on how the
                ' time since the last departure compares with the headway.
                If arrivalMode_ = PathType.Uniform AndAlso Queue.Count = 1 AndAlso Duration.IsAtLeast(Duration.Subtract(timeStep.Time, _lastDepartureTime), departureTime) Then
                    departureTime = Duration.Zero
                End If

                ' The scheduling time, rate and headway are kept so that RescheduleDeparture can
                ' rescale this departure if the rate changes.
                _departureScheduledAt = timeStep.Time
                _departureScheduledRate = _departureRate
                _departureHeadway = departureTime

                allowResumeBackOfQueue_ = New VehicleEvent(Duration.Add(timeStep.Time, departureTime), StateE.depart, Me, vehBeingReleased_)
                context.Results.AddEvent(allowResumeBackOfQueue_)
            End If
        End If
    End Sub

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Reschedules the pending departure when the departure rate has changed. </summary>
    ''' <param name="context">             The simulation context </param>
    ''' <param name="timeStep">          The current step. </param>
    ''' <param name="comment">       (Optional) The comment. </param>
    ''' -------------------------------------------------------------------------------------------------
    Public Sub RescheduleDeparture(ByVal context As SimulationContext, ByVal timeStep As SimulationStep, Optional ByVal comment As String = "")
        Dim headway As Duration
        Dim departureTime As Duration

        If allowResumeBackOfQueue_ IsNot Nothing Then
            Dim previousRate As New FlowRate(_departureRate.pcu, 1.0)
            ' The carried shortfall is cleared before the rate is recomputed, so the new rate is
            ' compared without an old negative balance pulling it down.
            _flowShortfall = UnitFlowPCU.Zero

            UpdateVehicleFlowForEachDesiredFlow(allowResumeBackOfQueue_._vehicle, timeStep)

            If Not UnitFlowPCU.AreEqual(_departureRate.pcu, previousRate.pcu) Then
                Select Case arrivalMode_
                    Case PathType.Uniform, PathType.Staggered
                        ' In modes Uniform and Staggered the original headway is rescaled by the
                        ' ratio of the scheduled rate to the new rate. It stays anchored at the
                        ' original schedule time, so the wait already served is not restarted.
                        Dim rateRatio As Double = UnitFlowPCU.Divide(_departureScheduledRate.pcu, _departureRate.pcu)
                        headway = Duration.Multiply(_departureHeadway, rateRatio)
                        departureTime = Duration.Add(_departureScheduledAt, headway)
                    ' In modes Exponential and Immediate a fresh headway is calculated from the current
                    ' time instead.
                    Case PathType.Exponential, PathType.Immediate
                        headway = ConflictCalculator.CalculateHeadway(Me, context, _departureRate, arrivalMode_)
                        departureTime = Duration.Add(timeStep.Time, headway)
                End Select

                ' A rescaled time can fall before now, so it is clamped to the current time.
                If departureTime.second < timeStep.Time.second Then
                    departureTime = timeStep.Time
                End If

                ' The event is replaced only when its time changes. The old event is removed
                ' before the new one is added, so at most one departure per lane is ever pending.
                If allowResumeBackOfQueue_._timeSeconds <> departureTime.second Then
                    context.Results.MarkCancelled(allowResumeBackOfQueue_)
                    allowResumeBackOfQueue_ = New VehicleEvent(departureTime, StateE.depart, Me, allowResumeBackOfQueue_._vehicle)
                    context.Results.AddEvent(allowResumeBackOfQueue_)
                End If
            End If
        End If
    End Sub

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Method to remove a departing vehicle. </summary>
    ''' <param name="context"></param>
    ''' <param name="timeStep"></param>
    ''' <param name="vehicle"></param>
    ''' <exception cref="Exception">    Raised when the vehicle at the front of the queue is not the departing one. </exception>
    ''' -------------------------------------------------------------------------------------------------
    Public Sub DepartVehicle(ByVal context As SimulationContext, ByVal timeStep As SimulationStep, ByVal vehicle As Vehicle)
        ' The pending departure is cleared first, so every early return below leaves
        ' ScheduleNextDeparture free to schedule again.
        allowResumeBackOfQueue_ = Nothing

        Dim nextLaneGroup As TrafficStream = vehicle.DesiredNextTrafficStream
        Dim newLaneGroup As Lane = Nothing
        Dim downstreamBlocked As Boolean = False
        Dim departingVeh As Vehicle
        Dim recordDeparture As Boolean

        ' Check that every lane of the next traffic stream has space
        If nextLaneGroup IsNot Nothing Then
            For Each nextLane As Lane In nextLaneGroup.Lanes
                If Not nextLane.HasSpaceFor(vehicle) Then
                    nextLaneGroup = Nothing
                    downstreamBlocked = True
                End If
            Next
        ElseIf ParentStream.Parameters IsNot Nothing Then

            newLaneGroup = ParentStream.Parameters.RouteIncomingVehicle(context, vehicle, timeStep)
            If newLaneGroup Is Nothing Then
                nextLaneGroup = Nothing
                downstreamBlocked = True
            Else
                nextLaneGroup = newLaneGroup.ParentStream
            End If
        End If

        ' When the downstream lanes are blocked, the vehicle stays at the front of the queue. Its
        ' identity is remembered for the give-way state calculation.
        If downstreamBlocked Then
            arrivalMode_ = PathType.Immediate
            expectedArrivingVeh_ = vehicle
            Signals_corresponding_to_expectedArrivingVeh = False
            Return
        End If

        ' When the signal does not release, the vehicle also stays queued. The flag records that
        ' the hold was caused by the signal, not by lack of downstream space.
        If (Signals IsNot Nothing) AndAlso (Not Signals.IsBlocked(timeStep, context)) Then
            arrivalMode_ = PathType.Immediate
            Signals_corresponding_to_expectedArrivingVeh = True
            Return
        End If

        ' The discharged vehicle must be the one the departure event was scheduled for. If it is
        ' not, the queue and the event list have diverged and the run stops.
        departingVeh = _queue.DischargeVehicle(context, timeStep)
        If departingVeh IsNot vehicle Then
            Throw New Exception("Major error: vehicle at front of queue is not the departing one!")
        End If

        recordDeparture = True
        Dim lastEvent As Integer
        ' When this check holds, the departure is not animated and the vehicle's stop count is
        ' dropped here. As a result, no weighted delay is added for it below.
        If Duration.AreEqual(departingVeh.LastTimeStep.Time, timeStep.Time) Then
            recordDeparture = False
            Queue.ResetMaxWhenEmpty(departingVeh.QueueLength)
            _vehicleDelays.Remove(departingVeh)
            If context.CurrentAnimationLog IsNot Nothing Then
                'Remove the last entry so that this movement doesn't get animated twice
                lastEvent = context.CurrentAnimationLog.events.Count - 1
                context.CurrentAnimationLog.events.RemoveAt(lastEvent)
            End If
        End If

        ' The weighted stop delay of each departed vehicle is held in _pendingDelay until
        ' RecordTimestepStats consumes it.
        If _vehicleDelays.Keys.Contains(departingVeh) Then
            _pendingDelay += DelayWeight(_vehicleDelays(departingVeh))
            _vehicleDelays.Remove(departingVeh)
        End If

        _departingVehsWindow.ApplyDelay(context, timeStep, departingVeh)        ' Main departing vehicles window
        If _departingVehsWindowForControllingFlow IsNot Nothing Then
            _departingVehsWindowForControllingFlow.ApplyDelay(context, timeStep, departingVeh)
        End If

        _departureCount += 1

        _lastDepartureTime = timeStep.Time

        If recordDeparture Then
            AddAnimationEvent(context, timeStep, QueueEvent.QueueEventType.Leave, vehicle, Nothing)
        End If

        ' Update delays
        DelayUpdater.ApplyLaneDelay(timeStep, departingVeh, Me, True)
        DelayUpdater.ApplyStreamDelay(timeStep, departingVeh, ParentStream, True)
        ParentStream.TimesegmentDelay = ParentStream.TimesegmentDelay + DelayUpdater.GetStreamDelayAdjustment(context, timeStep, vehicle)

        ' An empty queue resets the give-way state. In mode Exponential the vehicle that just left is
        ' remembered for the next give-way calculation.
        If _queue.Count = 0 Then
            arrivalMode_ = PathType.Immediate
            Signals_corresponding_to_expectedArrivingVeh = False
            expectedArrivingVeh_ = Nothing
        ElseIf arrivalMode_ = PathType.Exponential Then
            expectedArrivingVeh_ = vehicle
            Signals_corresponding_to_expectedArrivingVeh = False
        End If

        ' If the vehicle moves on to a downstream lane, schedule its arrival there
        If nextLaneGroup IsNot Nothing Then

            vehicle.LastQueueTimeStep = timeStep

            Dim targetLane As Lane
            If newLaneGroup IsNot Nothing Then
                targetLane = newLaneGroup
            Else
                targetLane = DownstreamLaneSelector.SelectDownstreamLane(context.RandomSource, vehicle, nextLaneGroup.Lanes, timeStep, context)

                If targetLane Is Nothing Then

                    ' No permitted lane of the desired stream was found. The whole run is
                    ' abandoned rather than leaving the vehicle stranded.
                    Throw New SimulationException(String.Format(Translator.Translate("Some vehicles are unable to travel through the network.{0}Desired traffic stream: {1}{0}Time: {2:0.00} minutes{0}{0}Please check the movements allowed on each lane.  No results have been calculated.{0}{0}" &
                                                                    "This error may also occur if flows and queues are very large or if vehicles are unable to enter the network for any other reason."),
                                                       vbCrLf,
                                                       vehicle.Traverser.CurrentStream.Name,
                                                       timeStep.Time.minute))
                End If
            End If

            ' Add to arriving vehicles of new lane to keep track of it
            targetLane.VehiclesInLane.Add(vehicle)

            If context.CurrentAnimationLog IsNot Nothing Then
                'Remember it joins a new lane
                context.CurrentAnimationLog.Add(New QueueEvent(timeStep.Time, nextLaneGroup.Name, targetLane.Id, QueueEvent.QueueEventType.Hold, vehicle, targetLane.Queue, ParentStream.Name))
            End If

            ' The arrival time is this stream's travel time to the next stream, looked up by this
            ' stream's name.
            Dim arrivalTime_ As New Duration(nextLaneGroup(ParentStream.Name), Kind.Seconds)

            context.Results.AddEvent(New VehicleEvent(Duration.Add(timeStep.Time, arrivalTime_), StateE.arrive, targetLane, vehicle))
        End If

        ' Departing frees space, so every non-empty lane in the group gets a front-of-queue event.
        ' The random order keeps the sequence of same-time events from being fixed by lane order.
        UnblockLaneGroupQueues(context, timeStep)

        If Queue.Length.veh.value > 0.0# Then
            context.Results.AddReadyEvent(New VehicleEvent(timeStep.Time, StateE.signalsGoGreen, Me, Nothing))
        End If

        If ParentStream.IsMonitored Then
            UpdateVehicleFlowForEachControllingFlow(timeStep)
        End If

    End Sub

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Weight given to the delay of a vehicle that has stopped the given number of times. </summary>
    ''' -------------------------------------------------------------------------------------------------
    Private Function DelayWeight(ByVal stopCount As Integer) As Double
        ' The weight rises from 1 toward 3 as stops increase, following 1 + 2(1 - e^(-(n-1)/2)).
        ' The values for 2 to 5 stops are that formula precomputed, for example 3 stops gives 1 +
        ' 2(1 - e^-1) = 2.264241. Six stops gives about 2.836.
        Dim weight As Double
        If stopCount = 1 Then
            weight = 1.0
        ElseIf stopCount = 2 Then
            weight = 1.786939
        ElseIf stopCount = 3 Then
            weight = 2.264241
        ElseIf stopCount = 4 Then
            weight = 2.55374
        ElseIf stopCount = 5 Then
            weight = 2.729329
        Else
            weight = 1.0 + 2.0 * (1.0 - Math.Exp(-(stopCount - 1) / 2))
        End If
        Return weight
    End Function

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Initializes (or re-initialises) data before a simulation run. </summary>
    ''' -------------------------------------------------------------------------------------------------
    Public Sub Initialize(ByVal context As SimulationContext, ByVal firstInterval As Boolean)

        _controllingFlowEnabled = context.Options.UseQuickResponseV2

        _queue = New VehicleQueue(ParentStream.Movements, Signals IsNot Nothing, ParentStream.Name)

        _flowShortfall = UnitFlowPCU.Zero

        ' The flow windows are rebuilt on every call, discarding counts from the previous
        ' interval.
        _arrivingVehsWindow = New FlowWindow(ParentStream.Movements, context.Options, context.Options.defaultDuration, "Arriving In: " & ToString(), Me)
        _departingVehsWindow = New FlowWindow(ParentStream.Movements, context.Options, context.Options.defaultDuration, "Departing from: " & ToString(), Me)

        ' A controlling window exists only for monitored or locked streams. The list of
        ' conflicting lanes is rebuilt only on the first interval.
        If ParentStream.IsMonitored Or ParentStream.IsLocked Then
            If _controllingFlowEnabled Then
                If firstInterval Then
                    _downstreamLanes.Clear()
                    For Each conflictingStream As TrafficStream In GiveWayUtilities.GetConflictingStreams(ParentStream, True)
                        For Each conflictingLane As Lane In conflictingStream.Lanes
                            _downstreamLanes.Add(conflictingLane)
                        Next
                    Next
                End If

                ' With controlling flow enabled, the window is created only when there are
                ' conflicting lanes or the stream is locked.
                If _downstreamLanes.Count > 0 Or ParentStream.IsLocked Then
                    _departingVehsWindowForControllingFlow = New VehicleWindow(ParentStream.Movements, context.Options, context.Options.defaultDuration, "Controlling Departing from: " & ToString(), Me, ParentStream.Paths, ParentStream.PathsByMovement)
                End If
            Else
                _departingVehsWindowForControllingFlow = New FlowWindow(ParentStream.Movements, context.Options, context.Options.defaultDuration, "Controlling Departing from: " & ToString(), Me)
            End If
        End If

        ' Reset to 0 all statistics and movement counters
        _accumulatedDelay = VehiclePcuDelay.Unit()
        _departureCount = 0
        _pendingDelay = 0.0
        _departureRate = FlowRate.Zero
        arrivalMode_ = PathType.Exponential
        Signals_corresponding_to_expectedArrivingVeh = False
        expectedArrivingVeh_ = Nothing
        ' Only the reference to the pending departure is dropped here. Any event already queued in
        ' Results is not removed.
        allowResumeBackOfQueue_ = Nothing
        _departureScheduledAt = Nothing
        _departureScheduledRate = Nothing
        _departureHeadway = Nothing
        VehiclesInLane.Clear()
        _vehicleDelays.Clear()

        If firstInterval Then

            ' VB array bounds are inclusive, so Options.TimesegmentCount = 4 gives five segments, 0 to 4.
            ' These statistics are created only on the first interval and are kept across later
            ' intervals.
            _timesegments = New RollingLaneStatistics(context.Options.TimesegmentCount) {}
            For i_ = 0 To context.Options.TimesegmentCount
                _timesegments(i_) = New RollingLaneStatistics(context.Options, New Occupancy(StoragePcu))
            Next

        End If

    End Sub

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Applies the lane delay to every queued vehicle. </summary>
    ''' -------------------------------------------------------------------------------------------------
    Public Sub UpdateQueuedVehicles(ByVal context As SimulationContext, ByVal timeStep As SimulationStep)
        For Each queuedVeh As Vehicle In _queue
            DelayUpdater.ApplyLaneDelay(timeStep, queuedVeh, Me, False)
        Next
    End Sub

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Facility to return a string describing a lane - Debugging purposes. </summary>
    '''
    ''' <returns>   A string describing a lane. </returns>
    ''' -------------------------------------------------------------------------------------------------
    Public Overrides Function ToString() As String
        Return ("Traffic Stream, Lane: " & ParentStream.Name & ", " & Id)
    End Function

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Adds an event to the animation log, if there is one. </summary>
    ''' <param name="context">    The simulation context. </param>
    ''' <param name="timeStep">   The current step. </param>
    ''' <param name="eventType">     The type of event. </param>
    ''' <param name="vehicle">   The vehicle. </param>
    ''' <param name="eventLane">        The lane (this lane if not given). </param>
    ''' -------------------------------------------------------------------------------------------------
    Private Function AddAnimationEvent(ByVal context As SimulationContext, ByVal timeStep As SimulationStep, ByVal eventType As QueueEvent.QueueEventType, ByVal vehicle As Vehicle, Optional ByVal eventLane As Lane = Nothing) As TimedEvent

        ' Without an animation log nothing is recorded and Nothing is returned.
        If context.CurrentAnimationLog Is Nothing Then Return Nothing

        If eventLane Is Nothing Then eventLane = Me

        Dim cpv As New QueueEvent(timeStep.Time, eventLane.ParentStream.Name, eventLane.Id, eventType, vehicle, Queue, "")
        context.CurrentAnimationLog.Add(cpv)
        Return cpv
    End Function

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Lets the front of each non-empty queue in the lane group update, in random order. </summary>
    '''
    ''' <param name="context">    The simulation context. </param>
    ''' <param name="timeStep">  The current step. </param>
    ''' -------------------------------------------------------------------------------------------------
    Private Sub UnblockLaneGroupQueues(ByVal context As SimulationContext, ByVal timeStep As SimulationStep)

        For Each i As Lane In New RandomOrderEnumerable(Of Lane)(context.RandomSource, ParentStream.LaneGroup)
            If i.Queue.Length.veh.value > 0.0# Then
                context.Results.AddReadyEvent(New VehicleEvent(timeStep.Time, StateE.signalsGoGreen, i, Nothing))
            End If
        Next

    End Sub

    Private Sub OnBackOfQueueChanged(ByVal context As SimulationContext, ByVal timeStep As SimulationStep) Handles _queue.BackOfQueueChanged
        UnblockLaneGroupQueues(context, timeStep)
    End Sub

    Private Sub OnControllingFlowChanged(ByVal context As SimulationContext, ByVal timeStep As SimulationStep, ByVal comment As String) Handles _departingVehsWindowForControllingFlow.FlowChanged
        ' A change in this lane's controlling flow reschedules the pending departure on every lane
        ' of each controlled stream.
        For Each controlledStream As TrafficStream In ParentStream.ControlledStreams
            For Each controlledLane As Lane In controlledStream.Lanes
                controlledLane.RescheduleDeparture(context, timeStep, comment)
            Next
        Next
    End Sub

    Private Sub OnArrivingFlowChanged(ByVal context As SimulationContext, ByVal timeStep As SimulationStep, ByVal comment As String) Handles _arrivingVehsWindow.FlowChanged
    End Sub

    ''' <summary>
    ''' A pause reaches a downstream lane only after this stream's travel time to it. It is sent
    ''' only for paths that lane's stream carries and only when that travel time is positive.
    ''' </summary>
    Private Sub OnUpstreamFlowPaused(ByVal context As SimulationContext, ByVal timeStep As SimulationStep, ByVal pausedPaths As ICollection(Of OdMatrixPath)) Handles _departingVehsWindowForControllingFlow.UpstreamFlowPaused
        For Each downstreamLane As Lane In _downstreamLanes
            For Each pausedPath As OdMatrixPath In pausedPaths
                If downstreamLane.ParentStream.Paths.Contains(pausedPath) AndAlso downstreamLane.ParentStream(ParentStream.Name) > 0.0# Then
                    context.Results.AddEvent(New WindowPauseEvent(Duration.Add(timeStep.Time, New Duration(downstreamLane.ParentStream(ParentStream.Name), Kind.Seconds)), StateB.pause, pausedPath, downstreamLane))
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' A resume is applied at once, with no travel-time delay.
    ''' </summary>
    Private Sub OnUpstreamFlowUnpaused(ByVal context As SimulationContext, ByVal timeStep As SimulationStep, ByVal resumedPaths As ICollection(Of OdMatrixPath)) Handles _departingVehsWindowForControllingFlow.UpstreamFlowUnpaused
        For Each downstreamLane As Lane In _downstreamLanes
            For Each resumedPath As OdMatrixPath In resumedPaths
                If downstreamLane.ParentStream.Paths.Contains(resumedPath) Then
                    downstreamLane.DepartingVehsWindowForControllingFlow.RemovePath(timeStep, resumedPath)
                End If
            Next
        Next
    End Sub

    Protected Overrides Sub Finalize()
        MyBase.Finalize()
    End Sub
End Class
End Namespace
