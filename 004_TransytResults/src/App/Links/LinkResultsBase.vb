' Turns one link's per-timestep profiles into the figures reported for that link. A subclass
' constructor passes its model's timesteps to the base, fills arrays of arrivals, departures,
' entries and uniform queue, and calls Calculate. Calculate averages those arrays, counts stops
' and flow on red, fixes the link's share of its stopline and finally computes fuel. The read-only
' properties build the rest on demand from the stored values and the stopline's shared detailed
' results, chaining delay and stops into costs, weighted costs, penalties and the final
' performance index. Offset rotates every per-timestep array together so they stay aligned.
Imports App.NetworkSimulation
Imports App.Stopline.Timesteps
Imports App.Stoplines
Imports Cpdm.Units
Imports DelayMetrics
Imports FrameworkModelUnits.Flow
Imports MeasureModel
Imports NetworkModel

Namespace App.Links

    ''' <summary>
    ''' Results of one approach (link) to a stopline, worked out from its simulated profiles: the
    ''' uniform delay and stops from its own queue, its share (by flow) of the stopline's
    ''' random-plus-oversaturated delay, stops and penalties, the journey and fuel figures, and the
    ''' performance index from the network's values of delay and stops with the link's weightings.
    ''' LinkQueueResults and CtmResults supply the profiles of their own models.
    ''' </summary>
    Friend MustInherit Class LinkResultsBase
        Implements IStoplineResults

        Protected _inputData As Approach
        ''' <summary>
        ''' Detailed results of the stopline this link feeds; they supply the green test for each
        ''' timestep, the pedestrian phases and the random-plus-oversaturated figures that this link
        ''' takes a share of.
        ''' </summary>
        Protected _stoplineResults As IStoplineDetailedResults
        Protected _timesteps As LinkTimestepBase()
        Protected _justPi As Boolean

        ''' <summary>
        ''' Kept after Calculate because offset rotates them and GetFlowsByTimestep reads arrivals
        ''' and entries again.
        ''' </summary>
        Protected _uniformQueue As Double()
        Protected _arrivals As Double()
        Protected _departures As Double()
        Protected _entries As Double()

        Private _averageEntryFlow As UnitFlowPCU
        Private _averageOutFlow As UnitFlowPCU
        Private _flowOnRed As Occupancy
        ''' <summary>
        ''' Fraction of the stopline's random-plus-oversaturated delay, queues, stops and penalties
        ''' charged to this link; set once in Calculate.
        ''' </summary>
        Private _share As Double
        Private _uniformDelay As Double
        Private _uniformStops As Double
        Private _fuel As FuelResults
        Private _walkOnRedDuringGreen As UnitFlowPCU
        Private _walkOnRedAfterGreen As UnitFlowPCU
        Private _walkOnRedBeforeGreen As UnitFlowPCU
        Private _walkOnRedGapAccepting As UnitFlowPCU

        ''' <summary>
        ''' Properties read the fields that Calculate sets, so a subclass must call Calculate from
        ''' its own constructor, as LinkQueueResults does, before any result is read.
        ''' </summary>
        Protected Sub New(ByVal linkIn As StoplineBase, ByVal timestepsIn As ArrayList, ByVal justPiIn As Boolean)
            _inputData = linkIn.InputData
            _stoplineResults = linkIn.StoplineVbmixed.results
            _justPi = justPiIn
            ' Upper bound Count - 1 gives an empty array for an empty list; DirectCast throws if
            ' any element is not a LinkTimestepBase.
            _timesteps = New LinkTimestepBase(timestepsIn.Count - 1) {}
            For index As Integer = 0 To timestepsIn.Count - 1
                _timesteps(index) = DirectCast(timestepsIn(index), LinkTimestepBase)
            Next
        End Sub

        Protected ReadOnly Property Network As SignalizedNetwork
            Get
                Return _inputData.Network
            End Get
        End Property

        ''' <summary>
        ''' arrivals are the flows reaching the stopline, departures those leaving it and entries
        ''' those entering the link, all in pcu per hour; uniformQueue is the back of queue in pcu,
        ''' one value per timestep each. With uniformDelay below zero the mean of uniformQueue is
        ''' the uniform delay.
        ''' </summary>
        Protected Sub Calculate(ByVal uniformQueue As Double(), ByVal arrivals As Double(), ByVal departures As Double(), ByVal entries As Double(), Optional ByVal uniformDelay As Double = -1.0)
            _uniformQueue = uniformQueue
            _arrivals = arrivals
            _departures = departures
            _entries = entries
            ' The loop takes its count from uniformQueue, so arrivals, departures and entries must
            ' have at least that many values.
            Dim count As Integer = uniformQueue.Length
            Dim stepLength As Duration = Network.TimestepLength

            Dim entry As Double = 0.0
            Dim out As Double = 0.0
            Dim queue As Double = 0.0
            Dim onRed As Double = 0.0
            Dim stopped As Double = 0.0
            For index As Integer = 0 To count - 1
                Dim green As Boolean = _stoplineResults.IsGreenPhase(index)
                entry += entries(index)
                out += departures(index)
                queue += uniformQueue(index)
                ' Flow in pcu per hour times the step length in hours gives the pcu arriving in
                ' that step.
                If Not green Then onRed += arrivals(index) * stepLength.hour
                ' Arrivals meet a queue, or a red signal, and stop.
                If uniformQueue((index - 1 + count) Mod count) > 0.001 Or Not green Then
                    ' Example: 600 pcu/h over a 1 s step adds 600 / 3600 = 0.167 pcu stopped.
                    stopped += arrivals(index) * stepLength.hour
                End If
            Next
            ' Means over all timesteps; with no timesteps the Double division gives NaN rather
            ' than an exception.
            _averageEntryFlow = New UnitFlowPCU(entry / count, Kind.Hours)
            _averageOutFlow = New UnitFlowPCU(out / count, Kind.Hours)
            _flowOnRed = New Occupancy(onRed)
            ' The mean queue in pcu is read as pcu-hours of delay per hour; a caller passing a
            ' value of zero or more replaces it, and the default of -1 keeps the mean.
            _uniformDelay = queue / count
            If uniformDelay >= 0.0 Then _uniformDelay = uniformDelay
            ' The summed pcu are read as one cycle's stops and divided by the cycle in hours: 10
            ' stops in a 60 s cycle give 10 / (1/60) = 600 stops per hour.
            _uniformStops = stopped / Network.CycleLength.hour

            ' This link's part of the stopline's random-plus-oversaturated figures and penalties.
            If _stoplineResults.TotalEntryFlow.hour > 0.0 Then
                ' Share by entry flow: 300 pcu/h on a stopline taking 900 in total gives a share
                ' of one third.
                _share = _averageEntryFlow.hour / _stoplineResults.TotalEntryFlow.hour
            Else
                ' With no entry flow at the stopline, each of its links takes an equal part.
                _share = 1.0 / _inputData.Stopline.Links.Count
            End If

            ' Needs _departures, set above, to be in place.
            CalculateWalkOnRed()

            ' Must come last: AverageRandomPlusOversaturatedDelay and AverageStops read _share and
            ' _uniformStops, which are set above.
            _fuel = VehicleEmissions.VehicleClassConverter.ComputeEmissions(Network.FuelParams, _inputData.CruiseSpeed, _inputData.Length, _averageEntryFlow, AverageUniformDelay, AverageRandomPlusOversaturatedDelay, AverageStops, Network.timeSegmentLength)
        End Sub

        ''' <summary>
        ''' Pedestrians leaving a walk-on-red crossing, by the pedestrian phase of each timestep:
        ''' green, amber after green, red before green and blue while gaps are accepted.
        ''' </summary>
        Private Sub CalculateWalkOnRed()
            Dim green As Double = 0.0
            Dim afterGreen As Double = 0.0
            Dim beforeGreen As Double = 0.0
            Dim gapAccepting As Double = 0.0
            Dim count As Integer = _departures.Length
            ' Without walk-on-red data all four flows stay zero.
            If _inputData.Stopline.WalkOnRedData IsNot Nothing Then
                For index As Integer = 0 To count - 1
                    ' Pedestrian phases are read at the same index as this link's departures; a
                    ' phase outside the four cases adds to none of the sums.
                    Select Case _stoplineResults.Timesteps(index).PedPhase
                        Case OpposingFlowCapacity.PeriodColour.Green
                            green += _departures(index)
                        Case OpposingFlowCapacity.PeriodColour.Amber
                            afterGreen += _departures(index)
                        Case OpposingFlowCapacity.PeriodColour.Red
                            beforeGreen += _departures(index)
                        Case OpposingFlowCapacity.PeriodColour.Blue
                            gapAccepting += _departures(index)
                    End Select
                Next
            End If
            _walkOnRedDuringGreen = New UnitFlowPCU(green / count, Kind.Hours)
            _walkOnRedAfterGreen = New UnitFlowPCU(afterGreen / count, Kind.Hours)
            _walkOnRedBeforeGreen = New UnitFlowPCU(beforeGreen / count, Kind.Hours)
            _walkOnRedGapAccepting = New UnitFlowPCU(gapAccepting / count, Kind.Hours)
        End Sub

        ''' <summary>
        ''' Total delay in pcu-hours per hour.
        ''' </summary>
        Private ReadOnly Property TotalDelay As Double
            Get
                ' Example: uniform 1.5 pcu-h/h plus a stopline queue of 3 pcu at a share of one
                ' third gives 2.5 pcu-hours per hour.
                Return _uniformDelay + _stoplineResults.AverageRandomPlusOversaturatedQueue.value * _share
            End Get
        End Property

        Private ReadOnly Property ValueOfDelay As Double
            Get
                ' Pedestrian stoplines price delay at the pedestrian value, all others at the
                ' vehicle value.
                If _inputData.Stopline._isPedestrian Then Return Network.PedestrianValueOfDelay
                Return Network.VehicleValueOfDelay
            End Get
        End Property

        Public ReadOnly Property InputData As Approach Implements IStoplineResults.InputData
            Get
                Return _inputData
            End Get
        End Property

        Public ReadOnly Property AverageCruiseTimePerPcu As Duration Implements IStoplineResults.AverageCruiseTimePerPcu
            Get
                Return _inputData.AverageCruiseTime
            End Get
        End Property

        Public ReadOnly Property AverageDelayPerVeh As AverageDelayPerVeh Implements IStoplineResults.AverageDelayPerVeh
            Get
                If _averageEntryFlow.hour <= 0.0 Then Return DelayMetrics.AverageDelayPerVeh.Zero
                ' Pcu-hours per hour divided by pcu per hour gives hours per pcu: 2 / 400 = 0.005
                ' h, or 18 s.
                Return New DelayMetrics.AverageDelayPerVeh(TotalDelay / _averageEntryFlow.hour, Kind.Hours)
            End Get
        End Property

        Public ReadOnly Property AverageEntryFlow As UnitFlowPCU Implements IStoplineResults.AverageEntryFlow
            Get
                Return _averageEntryFlow
            End Get
        End Property

        Public ReadOnly Property AverageOutFlow As UnitFlowPCU Implements IStoplineResults.AverageOutFlow
            Get
                Return _averageOutFlow
            End Get
        End Property

        Public ReadOnly Property AverageUniformDelay As PcuDelayRate Implements IStoplineResults.AverageUniformDelay
            Get
                ' The uniform delay, from the mean queue or the caller's override, wrapped as a
                ' rate.
                Return New PcuDelayRate(New PcuTotalDelay(_uniformDelay, Kind.Hours), Kind.Hours)
            End Get
        End Property

        Public ReadOnly Property AverageRandomPlusOversaturatedDelay As PcuDelayRate Implements IStoplineResults.AverageRandomPlusOversaturatedDelay
            Get
                ' Uses the same stopline queue and share as TotalDelay, so this plus
                ' AverageUniformDelay matches TotalDelay.
                Return New PcuDelayRate(New PcuTotalDelay(_stoplineResults.AverageRandomPlusOversaturatedQueue.value * _share, Kind.Hours), Kind.Hours)
            End Get
        End Property

        ''' <summary>
        ''' Pcu arriving on red in a cycle.
        ''' </summary>
        Public ReadOnly Property AverageFlowOnRed As Occupancy Implements IStoplineResults.AverageFlowOnRed
            Get
                Return _flowOnRed
            End Get
        End Property

        Public ReadOnly Property AverageRandomPlusOversaturatedQueue As Occupancy Implements IStoplineResults.AverageRandomPlusOversaturatedQueue
            Get
                ' The stopline's mean queue scaled by this link's share.
                Return Occupancy.Multiply(_stoplineResults.AverageRandomPlusOversaturatedQueue, _share)
            End Get
        End Property

        Public ReadOnly Property AverageStops As DelayResult Implements IStoplineResults.AverageStops
            Get
                ' This link's own uniform stops plus its share of the stopline's random stops,
                ' both per hour.
                Return DelayResult.Add(UniformStops, RandomStops)
            End Get
        End Property

        ''' <summary>
        ''' Pcu-miles per hour.
        ''' </summary>
        Public ReadOnly Property DistanceTravelled As Double Implements IStoplineResults.DistanceTravelled
            Get
                ' Entry flow times link length: 400 pcu/h over 0.5 mile gives 200 pcu-miles per
                ' hour.
                Return _averageEntryFlow.hour * _inputData.Length.mile
            End Get
        End Property

        Public ReadOnly Property EndOfTimeSegmentRandomPlusOversaturatedQueue As Occupancy Implements IStoplineResults.EndOfTimeSegmentRandomPlusOversaturatedQueue
            Get
                ' The stopline's queue at the end of the time segment, scaled by this link's
                ' share.
                Return Occupancy.Multiply(_stoplineResults.EndOfTimesegmentRandomPlusOversaturatedQueue.pcu, _share)
            End Get
        End Property

        Public ReadOnly Property FinalPerformanceIndex As Double Implements IStoplineResults.FinalPerformanceIndex
            Get
                ' Penalties are added after weighting, so the delay and stop weightings never
                ' scale them.
                Return WeightedPerformanceIndex + AllPenalties
            End Get
        End Property

        Public ReadOnly Property Fuel As FuelResults Implements IStoplineResults.Fuel
            Get
                Return _fuel
            End Get
        End Property

        Public ReadOnly Property JourneyTimePerPcu As Duration Implements IStoplineResults.JourneyTimePerPcu
            Get
                ' Cruise time plus the mean delay per pcu from AverageDelayPerVeh, which is zero
                ' when there is no entry flow.
                Return Duration.Add(_inputData.AverageCruiseTime, New Duration(AverageDelayPerVeh.hour, Kind.Hours))
            End Get
        End Property

        Public ReadOnly Property MeanJourneySpeed As Speed Implements IStoplineResults.MeanJourneySpeed
            Get
                ' Guards the division when there is no flow and so no time spent.
                If TimeSpent <= 0.0 Then Return Speed.Zero
                ' Pcu-miles per hour over pcu-hours per hour gives miles per hour.
                Return New Speed(DistanceTravelled / TimeSpent, SpeedUnit.MilesPerHour)
            End Get
        End Property

        ''' <summary>
        ''' Stops as a percentage of the pcu entering.
        ''' </summary>
        Public ReadOnly Property MeanStopsPerVeh As Double Implements IStoplineResults.MeanStopsPerVeh
            Get
                If _averageEntryFlow.hour <= 0.0 Then Return 0.0
                ' Example: 300 stops per hour at 600 pcu/h gives 50.
                Return AverageStops.hour / _averageEntryFlow.hour * 100.0
            End Get
        End Property

        Public ReadOnly Property RandomStops As DelayResult Implements IStoplineResults.RandomStops
            Get
                ' The stopline's random stops split by the same share as its delay.
                Return New DelayResult(_stoplineResults.RandomStops.hour * _share, Kind.Hours)
            End Get
        End Property

        Public ReadOnly Property UniformStops As DelayResult Implements IStoplineResults.UniformStops
            Get
                Return New DelayResult(_uniformStops, Kind.Hours)
            End Get
        End Property

        ''' <summary>
        ''' Pcu-hours per hour: cruising plus delay.
        ''' </summary>
        Public ReadOnly Property TimeSpent As Double Implements IStoplineResults.TimeSpent
            Get
                ' Example: 400 pcu/h with a 30 s cruise time gives 3.33 pcu-hours per hour, plus
                ' TotalDelay.
                Return _averageEntryFlow.hour * _inputData.AverageCruiseTime.hour + TotalDelay
            End Get
        End Property

        Public ReadOnly Property UnweightedCostOfDelay As Double Implements IStoplineResults.UnweightedCostOfDelay
            Get
                ' Delay in pcu-hours per hour priced at the pedestrian or vehicle value chosen by
                ' ValueOfDelay.
                Return TotalDelay * ValueOfDelay
            End Get
        End Property

        ''' <summary>
        ''' The value of stops is per hundred stops.
        ''' </summary>
        Public ReadOnly Property UnweightedCostOfStops As Double Implements IStoplineResults.UnweightedCostOfStops
            Get
                ' Stops always use the vehicle value of stops, even on a pedestrian stopline.
                Return AverageStops.hour * Network.VehicleValueOfStops / 100.0
            End Get
        End Property

        Public ReadOnly Property UnweightedPerformanceIndex As Double Implements IStoplineResults.UnweightedPerformanceIndex
            Get
                ' Costs before the link's delay and stop weightings are applied.
                Return UnweightedCostOfDelay + UnweightedCostOfStops
            End Get
        End Property

        Public ReadOnly Property WeightedCostOfDelay As Double Implements IStoplineResults.WeightedCostOfDelay
            Get
                ' The link's own delay weighting scales only the delay cost.
                Return UnweightedCostOfDelay * _inputData.DelayWeighting
            End Get
        End Property

        Public ReadOnly Property WeightedCostOfStops As Double Implements IStoplineResults.WeightedCostOfStops
            Get
                ' The link's own stop weighting scales only the stop cost.
                Return UnweightedCostOfStops * _inputData.StopWeighting
            End Get
        End Property

        Public ReadOnly Property WeightedPerformanceIndex As Double Implements IStoplineResults.WeightedPerformanceIndex
            Get
                ' Feeds FinalPerformanceIndex, where penalties are added.
                Return WeightedCostOfDelay + WeightedCostOfStops
            End Get
        End Property

        ''' <summary>
        ''' Pcu of mean max queue over the stopline's queue limit, times the link's penalty.
        ''' </summary>
        Public ReadOnly Property ExcessQueuePenalty As Double Implements IStoplineResults.ExcessQueuePenalty
            Get
                ' A negative link value is clamped to zero so it can never reduce the index.
                Return _stoplineResults.QueueLimitExcess.value * _share * Math.Max(0.0, _inputData.QueueExcessLimit)
            End Get
        End Property

        ''' <summary>
        ''' Percentage points of degree of saturation over the stopline's limit times the link's
        ''' excess penalty, and under the limit times its low penalty.
        ''' </summary>
        Public ReadOnly Property ExcessDosPenalty As Double Implements IStoplineResults.ExcessDosPenalty
            Get
                Dim stopline As CtmLink = _inputData.Stopline
                ' Without a degree of saturation limit on the stopline neither penalty applies.
                If Not stopline._dosLimitPresent Then Return 0.0
                ' Degree of saturation is a fraction, so it is scaled to percent before comparing:
                ' a limit of 90 with 0.8 gives a shortfall of 10; at or over the limit the
                ' shortfall is zero.
                Dim shortfall As Double = Math.Max(0.0, stopline._dosLimit - _stoplineResults.DegreeOfSaturation * 100.0)
                ' Both penalty values are clamped at zero and the sum is split by this link's
                ' share.
                Return (_stoplineResults.DosLimitExcess * Math.Max(0.0, _inputData.DosExcessLimit) + shortfall * Math.Max(0.0, _inputData.DosLowLimit)) * _share
            End Get
        End Property

        ''' <summary>
        ''' Pedestrian flow accepting gaps over the crossing's limit, times its penalty.
        ''' </summary>
        Public ReadOnly Property PedGapAcceptingPenalty As Double Implements IStoplineResults.PedGapAcceptingPenalty
            Get
                Dim walkOnRed As PedestrianCrossingInfo = _inputData.Stopline.WalkOnRedData
                ' No walk-on-red data, or no gap-accepting penalty on it, means no penalty.
                If walkOnRed Is Nothing OrElse Not walkOnRed._hasGapAcceptingPenalty Then Return 0.0
                ' Only flow above the limit is charged; a flow under it gives zero, not a negative
                ' amount.
                Return Math.Max(0.0, _walkOnRedGapAccepting.hour - walkOnRed._gapAcceptingLimit.hour) * walkOnRed._gapAcceptingPenalty
            End Get
        End Property

        Public ReadOnly Property AllPenalties As Double Implements IStoplineResults.AllPenalties
            Get
                ' Summed into FinalPerformanceIndex on top of the weighted index.
                Return ExcessQueuePenalty + ExcessDosPenalty + PedGapAcceptingPenalty
            End Get
        End Property

        Public ReadOnly Property Flow As Cpdm.Units.FlowRate Implements IStoplineResults.Flow
            Get
                Return _inputData.Flow
            End Get
        End Property

        Public ReadOnly Property timesteps As LinkTimestepBase() Implements IStoplineResults.timesteps
            Get
                Return _timesteps
            End Get
        End Property

        ''' <summary>
        ''' Percentage difference between the flow entering the link and the flow leaving it.
        ''' </summary>
        Public ReadOnly Property FlowMeanModulusOfError As Double Implements IStoplineResults.FlowMeanModulusOfError
            Get
                If _averageEntryFlow.hour <= 0.0 Then Return 0.0
                Return Math.Abs(_averageEntryFlow.hour - _averageOutFlow.hour) / _averageEntryFlow.hour * 100.0
            End Get
        End Property

        Public ReadOnly Property PedWalkOnRedFlowDuringGreen As UnitFlowPCU Implements IStoplineResults.PedWalkOnRedFlowDuringGreen
            Get
                Return _walkOnRedDuringGreen
            End Get
        End Property

        Public ReadOnly Property PedWalkOnRedFlowDuringAfterGreen As UnitFlowPCU Implements IStoplineResults.PedWalkOnRedFlowDuringAfterGreen
            Get
                Return _walkOnRedAfterGreen
            End Get
        End Property

        Public ReadOnly Property PedWalkOnRedFlowDuringBeforeGreen As UnitFlowPCU Implements IStoplineResults.PedWalkOnRedFlowDuringBeforeGreen
            Get
                Return _walkOnRedBeforeGreen
            End Get
        End Property

        Public ReadOnly Property PedWalkOnRedFlowDuringGapAccepting As UnitFlowPCU Implements IStoplineResults.PedWalkOnRedFlowDuringGapAccepting
            Get
                Return _walkOnRedGapAccepting
            End Get
        End Property

        ''' <summary>
        ''' Flows at a position along the link, from 0 at its entry to 1 at the stopline: the
        ''' entry profile moved on by that share of the cruise time, or the arrivals at the
        ''' stopline itself.
        ''' </summary>
        Public Function GetFlowsByTimestep(ByVal simulator As NetworkSimulator, ByVal scale As Double) As UnitFlowPCU() Implements IStoplineResults.GetFlowsByTimestep
            ' Uses the entry profile's length, so the arrivals must be at least as long when scale
            ' reaches 1.
            Dim count As Integer = _entries.Length
            Dim flows(count - 1) As UnitFlowPCU
            ' Timesteps of cruise time to the given position, rounded by CInt: scale 0.5 with a 20
            ' s cruise and 2 s steps gives 5.
            Dim steps As Integer = CInt(scale * Duration.Divide(_inputData.AverageCruiseTime, simulator.InputData.TimestepLength))
            For index As Integer = 0 To count - 1
                ' At the stopline, or any scale past it, the arrivals are reported directly.
                If scale >= 1.0 Then
                    flows(index) = New UnitFlowPCU(_arrivals(index), Kind.Hours)
                Else
                    ' VB Mod keeps the sign of the dividend, so the second Mod wraps negative
                    ' results: index 2, steps 5, count 10 gives -3, then 7.
                    flows(index) = New UnitFlowPCU(_entries(((index - steps) Mod count + count) Mod count), Kind.Hours)
                End If
            Next
            Return flows
        End Function

        Public Overridable Sub Dispose() Implements IStoplineResults.Dispose
            ' Each timestep is disposed before the array is dropped; once it is Nothing, a later
            ' call skips the loop.
            If _timesteps IsNot Nothing Then
                For Each timestep As LinkTimestepBase In _timesteps
                    timestep.Dispose()
                Next
            End If
            _timesteps = Nothing
            _inputData = Nothing
            _stoplineResults = Nothing
        End Sub

        ''' <summary>
        ''' Results cover one time segment, so there is nothing to select.
        ''' </summary>
        Public Sub SetTimestep(ByVal index As Integer) Implements IStoplineResults.SetTimestep
        End Sub

        Public Overridable Sub offset(ByVal amount As Integer) Implements IStoplineResults.offset
            ' All per-timestep arrays turn by the same amount so each index still refers to the
            ' same step; averages and other scalars from Calculate are sums, which rotation leaves
            ' unchanged.
            _timesteps = StoplineResultsBase.Rotate(_timesteps, amount)
            _uniformQueue = StoplineResultsBase.Rotate(_uniformQueue, amount)
            _arrivals = StoplineResultsBase.Rotate(_arrivals, amount)
            _departures = StoplineResultsBase.Rotate(_departures, amount)
            _entries = StoplineResultsBase.Rotate(_entries, amount)
        End Sub

    End Class

End Namespace
