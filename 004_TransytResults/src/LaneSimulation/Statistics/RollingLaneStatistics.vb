' Keeps per-lane running averages of queue, flow, capacity, departure, stop, delay and
' integrated-queue results across simulation runs, along with a rolling maximum queue,
' queue-length histograms and one tracker per capture interval. Every accumulator takes a sample
' count asStats and does nothing unless QueueStatistics.IsSampleDue(asStats) holds. Most fold the
' new value in as old + (new − old) / asStats. FeedConvergenceSample pushes one chosen running
' mean into a ConvergenceTracker. SetConvergence then stores the caller's value and re-tests
' CanStop, so a sample counts in that test only if it was fed before SetConvergence is called.
Imports App.Traffic.Analysis
Imports Control
Imports Cpdm.Units
Imports DelayMetrics
Imports FrameworkModelUnits.Flow
Imports LaneSimulation.Context
Imports LaneSimulation.Support
Imports LaneSimulationModel.Vehicles
Imports MeasureModel

Namespace LaneSimulation.Statistics

	Public Class RollingLaneStatistics

		Public ReadOnly Property RollingQueue() As QueueState
			Get
				Return _rollingQueue
			End Get
		End Property

		''' <summary>
		''' Starts at zero so the first update with asStats = 1 replaces it with the sample itself:
		''' 0 + (x − 0) / 1 = x.
		''' </summary>
		Dim _rollingQueue As QueueState = QueueState.Zero

		Public ReadOnly Property RollingQueueEndOfRed() As QueueState
			Get
				Return _rollingQueueEndOfRed
			End Get
		End Property

		Dim _rollingQueueEndOfRed As QueueState = QueueState.Zero

		Public ReadOnly Property RollingQueueEndOfGreen() As QueueState
			Get
				Return _rollingQueueEndOfGreen
			End Get
		End Property

		Dim _rollingQueueEndOfGreen As QueueState = QueueState.Zero

		Public ReadOnly Property RollingQueueMax() As QueueState
			Get
				Return _rollingQueueMax
			End Get
		End Property

		''' <summary>
		''' Holds the largest pcu queue seen so far; AccumulateQueueStats replaces it only when a
		''' new Max is strictly greater in pcu.
		''' </summary>
		Dim _rollingQueueMax As QueueState

		Public ReadOnly Property MaxQueueStorage() As Occupancy
			Get
				Return _maxQueueStorage
			End Get
		End Property

		Private ReadOnly _maxQueueStorage As Occupancy

		Public ReadOnly Property RollingQueueMeanMax() As QueueState
			Get
				Return _rollingQueueMeanMax
			End Get
		End Property

		Dim _rollingQueueMeanMax As QueueState = QueueState.Zero

		Public ReadOnly Property RollingQueueMeanMaxEoTS() As QueueState
			Get
				Return _rollingQueueMeanMaxEoTS
			End Get
		End Property

		Dim _rollingQueueMeanMaxEoTS As QueueState = QueueState.Zero

		Public ReadOnly Property RollingMeanDelayPerArr() As AverageDelayPerVeh
			Get
				Return _rollingMeanDelayPerArr
			End Get
		End Property

		Dim _rollingMeanDelayPerArr As New AverageDelayPerVeh(0, Kind.Hours)
		''' <summary>
		''' Delay keeps its own sample counter, separate from asStats, because
		''' AccumulateDelayPerArrival can skip samples and the mean must divide by the number
		''' actually taken.
		''' </summary>
		Dim _delaySampleCount As Double = 0

		Public ReadOnly Property RollingMeanIntegratedQueueVeh() As VehicleTotalDelay
			Get
				Return _rollingMeanIntegratedQueueVeh
			End Get
		End Property

		Dim _rollingMeanIntegratedQueueVeh As New VehicleTotalDelay(0, Kind.Hours)

		Public ReadOnly Property RollingMeanIntegratedQueuePcu() As PcuTotalDelay
			Get
				Return _rollingMeanIntegratedQueuePcu
			End Get
		End Property

		Dim _rollingMeanIntegratedQueuePcu As New PcuTotalDelay(0, Kind.Hours)

		Public ReadOnly Property LaneQueueValuesEndpointPcu() As IDictionary(Of Integer, Integer)
			Get
				Return _laneQueueValuesEndpointPcu
			End Get
		End Property

		''' <summary>
		''' Histogram keyed by queue length rounded to whole pcu, whose value is the number of
		''' samples seen at that length.
		''' </summary>
		Dim _laneQueueValuesEndpointPcu As Dictionary(Of Integer, Integer)

		Public ReadOnly Property LaneQueueValuesEndpointVeh() As IDictionary(Of Integer, Integer)
			Get
				Return _laneQueueValuesEndpointVeh
			End Get
		End Property

		Dim _laneQueueValuesEndpointVeh As Dictionary(Of Integer, Integer)

		Public ReadOnly Property LaneQueueValuesCountsEndpoint() As Integer
			Get
				Return _laneQueueValuesCountsEndpoint
			End Get
		End Property

		''' <summary>
		''' Total samples recorded into both histograms, so the counts in each dictionary sum to
		''' this.
		''' </summary>
		Dim _laneQueueValuesCountsEndpoint As Integer

		Public ReadOnly Property RollingCapacity() As UnitFlowPCU
			Get
				Return _rollingCapacity
			End Get
		End Property

		Dim _rollingCapacity As UnitFlowPCU = UnitFlowPCU.Zero

		Public ReadOnly Property RollingThroughput() As FlowRate
			Get
				Return _rollingThroughput
			End Get
		End Property

		Dim _rollingThroughput As FlowRate = FlowRate.Zero

		Public ReadOnly Property RollingThroughputWithPausing() As FlowRate
			Get
				Return _rollingThroughputWithPausing
			End Get
		End Property

		Dim _rollingThroughputWithPausing As FlowRate = FlowRate.Zero

		Public ReadOnly Property RollingDemandFlow() As FlowRate
			Get
				Return _rollingDemandFlow
			End Get
		End Property

		Dim _rollingDemandFlow As FlowRate = FlowRate.Zero

		Public ReadOnly Property RollingDepartures() As Occupancy
			Get
				Return _rollingDepartures
			End Get
		End Property

		Dim _rollingDepartures As Occupancy = Occupancy.Zero

		Public ReadOnly Property RollingStops() As Double
			Get
				Return _rollingStops
			End Get
		End Property

		Dim _rollingStops As Double

		''' <summary>
		''' Default indexed property giving relative error percent minus tolerance, so zero or below
		''' means the error is within tolerance; error 3.5 with tolerance 5 gives −1.5.
		''' </summary>
		Default Public ReadOnly Property DistanceFromConverged(tolerance As Double) As Double
			Get
				Return _convergence.GetRelativeErrorPercent() - tolerance
			End Get
		End Property

		Public ReadOnly Property CanStop(tolerance As Double) As Boolean
			Get
				' Requires at least three samples before the relative error is used, so it stays
				' False even when the tracker reports 0 for a small mean.
				Return If(_convergence.Count > 2 AndAlso _convergence.GetRelativeErrorPercent() <= tolerance, True, False)
			End Get
		End Property

		Public ReadOnly Property CurrentConvergence() As Double
			Get
				Return _currentConvergence
			End Get
		End Property

		''' <summary>
		''' Starts at 99999, the same value the tracker reports after one sample, until
		''' SetConvergence first stores a value.
		''' </summary>
		Dim _currentConvergence As Double = 99999

		Public ReadOnly Property Converged() As Boolean
			Get
				Return _converged
			End Get
		End Property

		Dim _converged As Boolean = False


		''' <summary>
		''' One QueueMetrics per stream pair, created on demand by GetResultsForKey.
		''' </summary>
		Public ResultsByKey As New Dictionary(Of TrafficStreamPair, QueueMetrics)
		Public TimeSegments As LaneQueueTracker()
		Private _convergence As ConvergenceTracker

		''' <summary>
		''' maxQueueStorageIn is only kept for MaxQueueStorage; no accumulator in this class reads
		''' it.
		''' </summary>
		Public Sub New(options As SimulationOptions, maxQueueStorageIn As Occupancy)
			_maxQueueStorage = maxQueueStorageIn

			' CInt rounds half to even. The array is declared with upper bound length, so 900 s /
			' 60 s = 15 gives indices 0..15, one tracker per animation interval of a segment and a spare.
			Dim length = CInt(options.timesegmentLength.second / options.captureInterval.second)
			TimeSegments = New LaneQueueTracker(length) {}

			For index = 0 To UBound(TimeSegments)
				TimeSegments(index) = New LaneQueueTracker
			Next

			_laneQueueValuesEndpointPcu = New Dictionary(Of Integer, Integer)
			_laneQueueValuesEndpointVeh = New Dictionary(Of Integer, Integer)
			_laneQueueValuesCountsEndpoint = 0

			_convergence = New ConvergenceTracker
		End Sub

		Public Sub AccumulateQueueStats(ByVal alignment As VehicleQueue, ByVal asStats As Integer)
			If QueueStatistics.IsSampleDue(asStats) Then
				' Running-mean step: a mean of 4 after two samples and a third value of 10 at
				' asStats = 3 gives 4 + (10 − 4) / 3 = 6, the same as (4·2 + 10) / 3.
				Me._rollingQueue = QueueState.Add(Me._rollingQueue, QueueState.Divide(QueueState.Subtract(alignment.QueueForTimeSegmentEnd, Me._rollingQueue), asStats))
				Me._rollingQueueEndOfRed = QueueState.Add(Me._rollingQueueEndOfRed, QueueState.Divide(QueueState.Subtract(alignment.EndOfRed, Me._rollingQueueEndOfRed), asStats))
				Me._rollingQueueEndOfGreen = QueueState.Add(Me._rollingQueueEndOfGreen, QueueState.Divide(QueueState.Subtract(alignment.EndOfGreen, Me._rollingQueueEndOfGreen), asStats))
				' MidpointMeanMax feeds RollingQueueMeanMax, while MeanMax on the next line feeds
				' RollingQueueMeanMaxEoTS.
				Me._rollingQueueMeanMax = QueueState.Add(Me._rollingQueueMeanMax, QueueState.Divide(QueueState.Subtract(alignment.MidpointMeanMax, Me._rollingQueueMeanMax), asStats))
				Me._rollingQueueMeanMaxEoTS = QueueState.Add(Me._rollingQueueMeanMaxEoTS, QueueState.Divide(QueueState.Subtract(alignment.MeanMax, Me._rollingQueueMeanMaxEoTS), asStats))
				' Only the pcu quantity is compared, and the stored maximum is rebuilt from the
				' new pcu value and its PcuFactor.
				If Occupancy.IsGreaterThan(alignment.Max.pcu, Me._rollingQueueMax.pcu) Then
					Me._rollingQueueMax = New QueueState(alignment.Max.pcu, alignment.Max.PcuFactor)
				End If
			End If
		End Sub

		Public Sub RecordSegmentQueue(ByVal queue As QueueState, ByVal alignmentIndex As Integer, ByVal asStats As Integer)
			If QueueStatistics.IsSampleDue(asStats) Then
				' alignmentIndex must lie in 0..UBound(TimeSegments) or the array access throws;
				' the tracker does its own averaging with asStats.
				Me.TimeSegments(alignmentIndex).AddRollingQueue(queue, asStats)
			End If
		End Sub

		Public Sub AccumulateThroughput(ByVal throughput As FlowRate, ByVal asStats As Integer)
			If QueueStatistics.IsSampleDue(asStats) Then
				Me._rollingThroughput = FlowRate.Add(Me._rollingThroughput, FlowRate.Divide(FlowRate.Subtract(throughput, Me._rollingThroughput), asStats))
			End If
		End Sub

		Public Sub AccumulateThroughputWithPausing(ByVal throughput As FlowRate, ByVal asStats As Integer)
			If QueueStatistics.IsSampleDue(asStats) Then
				Me._rollingThroughputWithPausing = FlowRate.Add(Me._rollingThroughputWithPausing, FlowRate.Divide(FlowRate.Subtract(throughput, Me._rollingThroughputWithPausing), asStats))
			End If
		End Sub

		Public Sub AccumulateDemandFlow(ByVal demandFlow As FlowRate, ByVal asStats As Integer)
			If QueueStatistics.IsSampleDue(asStats) Then
				Me._rollingDemandFlow = FlowRate.Add(Me._rollingDemandFlow, FlowRate.Divide(FlowRate.Subtract(demandFlow, Me._rollingDemandFlow), asStats))
			End If
		End Sub

		Public Sub AccumulateDepartures(ByVal departures As Occupancy, ByVal asStats As Integer)
			If QueueStatistics.IsSampleDue(asStats) Then
				Me._rollingDepartures = Occupancy.Add(Me._rollingDepartures, Occupancy.Divide(Occupancy.Subtract(departures, Me._rollingDepartures), asStats))
			End If
		End Sub

		Public Sub AccumulateStops(ByVal stops As Double, ByVal asStats As Integer)
			If QueueStatistics.IsSampleDue(asStats) Then
				' Same running-mean step on a plain Double, so the result is a mean number of
				' stops per sample rather than a total.
				_rollingStops += (stops - _rollingStops) / asStats
			End If
		End Sub

		Public Sub AccumulateCapacity(ByVal capacity As UnitFlowPCU, ByVal asStats As Integer)
			If QueueStatistics.IsSampleDue(asStats) Then
				Me._rollingCapacity = UnitFlowPCU.Add(Me._rollingCapacity, UnitFlowPCU.Divide(UnitFlowPCU.Subtract(capacity, Me._rollingCapacity), asStats))
			End If
		End Sub

		Public Sub AccumulateIntegratedQueue(ByVal integratedQueueVeh As VehicleTotalDelay, ByVal integratedQueuePcu As PcuTotalDelay, ByVal asStats As Integer)
			If QueueStatistics.IsSampleDue(asStats) Then
				' Vehicle and pcu totals use the same step and divisor, so both averages always
				' cover the same samples.
				Me._rollingMeanIntegratedQueueVeh = Me._rollingMeanIntegratedQueueVeh + (integratedQueueVeh - Me._rollingMeanIntegratedQueueVeh) / asStats
				Me._rollingMeanIntegratedQueuePcu = Me._rollingMeanIntegratedQueuePcu + (integratedQueuePcu - Me._rollingMeanIntegratedQueuePcu) / asStats
			End If
		End Sub

		Public Sub AccumulateDelayPerArrival(ByVal meanDelayPerArrInSeconds As AverageDelayPerVeh, ByVal asStats As Integer, Optional ByVal appendOnly As Boolean = True)
			If QueueStatistics.IsSampleDue(asStats) Then
				' With appendOnly False, a sample is taken only if it is at least the current
				' mean. For a mean of 20 s, a 15 s sample is ignored. A 30 s sample raises the
				' count, say from 2 to 3, and the mean to 20 + 10 / 3 ≈ 23.3 s.
				If appendOnly OrElse meanDelayPerArrInSeconds.second >= Me._rollingMeanDelayPerArr.second Then
					Me._delaySampleCount += 1
					Me._rollingMeanDelayPerArr = Me._rollingMeanDelayPerArr + (meanDelayPerArrInSeconds - Me._rollingMeanDelayPerArr) / Me._delaySampleCount
				End If
			End If
		End Sub

		Public Sub RecordLaneQueueValues(ByVal queue As QueueState, ByVal asStats As Integer)
			If QueueStatistics.IsSampleDue(asStats) Then
				' CInt rounds half to even, so 2.5 pcu falls in bucket 2 and 3.5 pcu in bucket 4.
				Dim pcu As Integer = CInt(queue.pcu.value)
				Dim veh As Integer = CInt(queue.veh.value)

				' A zero bucket is added first so the increments below never hit a missing key.
				If Not _laneQueueValuesEndpointPcu.ContainsKey(pcu) Then
					_laneQueueValuesEndpointPcu.Add(pcu, 0)
				End If

				If Not _laneQueueValuesEndpointVeh.ContainsKey(veh) Then
					_laneQueueValuesEndpointVeh.Add(veh, 0)
				End If

				_laneQueueValuesEndpointPcu(pcu) += 1
				_laneQueueValuesEndpointVeh(veh) += 1
				Me._laneQueueValuesCountsEndpoint += 1
			End If
		End Sub

		Public Sub RecordSegmentQueueSample(ByVal queue As QueueState, ByVal alignmentIndex As Integer, ByVal asStats As Integer)
			If QueueStatistics.IsSampleDue(asStats) Then
				Me.TimeSegments(alignmentIndex).AddLaneQueueValues(queue, asStats)
			End If
		End Sub

		''' <summary>
		''' Repeated calls with an equal key return the same QueueMetrics instance, so callers
		''' update it in place.
		''' </summary>
		Public Function GetResultsForKey(ByVal automata As TrafficStreamPair) As QueueMetrics
			Dim metrics As QueueMetrics
			If Me.ResultsByKey.ContainsKey(automata) Then
				metrics = Me.ResultsByKey.Item(automata)
			Else
				Me.ResultsByKey.Add(automata, New QueueMetrics)
				metrics = Me.ResultsByKey(automata)
			End If
			Return metrics
		End Function

		Public Sub FeedConvergenceSample(ByVal asStats As Integer, ByVal randomSeed As SimulationContext)
			If Not QueueStatistics.IsSampleDue(asStats) Then Exit Sub

			' Only the queue, delay or throughput running mean is sampled, as the options choose.
			' Any other criteria type adds nothing, so CanStop stays False.
			Select Case randomSeed.Options.criteriaType
				Case SimulationOptions.StopCriteriaType.Queue
					Me._convergence.AddSample(Me._rollingQueue.pcu.value)
				Case SimulationOptions.StopCriteriaType.Delay
					Me._convergence.AddSample(Me._rollingMeanDelayPerArr.second)
				Case SimulationOptions.StopCriteriaType.Throughput
					Me._convergence.AddSample(Me._rollingThroughput.pcu.hour)
				Case Else
					Exit Sub
			End Select
		End Sub

		''' <summary>
		''' convergenceValue only backs CurrentConvergence; Converged comes from the tracker's own
		''' samples through CanStop, not from this argument.
		''' </summary>
		Public Sub SetConvergence(ByVal convergenceValue As Double, ByVal asStats As Integer, ByVal tolerance As Double)
			If Not QueueStatistics.IsSampleDue(asStats) Then Exit Sub

			_currentConvergence = convergenceValue
			_converged = CanStop(tolerance)
		End Sub
	End Class
End Namespace
