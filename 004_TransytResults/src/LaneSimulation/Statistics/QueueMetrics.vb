' Gathers, for one endpoint, running means of queue state, throughput with and without pausing,
' demand flow, departures, integrated queue in vehicles and pcu, and delay per arrival, plus pcu
' and vehicle queue-size histograms for percentiles. Each Add method first asks
' QueueStatistics.IsSampleDue, then updates one statistic in place as mean + (sample − mean) /
' count. Each series therefore gives its plain average only when the caller numbers that series'
' samples 1, 2, 3 and so on. Delay per arrival keeps its own counter instead, and the histogram
' and queue logic match LaneQueueTracker.
Imports App.Traffic.Analysis
Imports Cpdm.Units
Imports DelayMetrics
Imports MeasureModel

Namespace LaneSimulation.Statistics
    Public Class QueueMetrics

        ' For each endpoint:

        Private meanQueue As QueueState = QueueState.Zero
        Private meanDelayPerArr As AverageDelayPerVeh = New AverageDelayPerVeh(0, Kind.Hours)
        ''' <summary>
        ''' Kept separate from the callers' counts because AddRollingDelayPerArr can refuse samples.
        ''' </summary>
        Private delaySamples As Double = 0
        Private meanIntegratedQueueVeh As VehicleTotalDelay = New VehicleTotalDelay(0, Kind.Hours)
        Private meanIntegratedQueuePcu As New PcuTotalDelay(0, Kind.Hours)
        ''' <summary>
        ''' Histograms mapping rounded queue size to number of samples, in pcu and in vehicles;
        ''' valueCount is their shared total.
        ''' </summary>
        Private pcuCounts As New Dictionary(Of Integer, Integer)
        Private vehCounts As New Dictionary(Of Integer, Integer)
        Private valueCount As Integer = 0
        Private flowWeight As Double = 1
        Private meanThroughput As FlowRate = FlowRate.Zero
        Private meanThroughputWithPausing As FlowRate = FlowRate.Zero
        Private meanDemandFlow As FlowRate = FlowRate.Zero
        Private meanDepartures As Occupancy = Occupancy.Zero
        Private departureWeight As Double = 1

        Public ReadOnly Property RollingQueue As QueueState
            Get
                Return meanQueue
            End Get
        End Property
        Public ReadOnly Property RollingMeanDelayPerArr As AverageDelayPerVeh
            Get
                Return meanDelayPerArr
            End Get
        End Property
        Public ReadOnly Property RollingMeanIntegratedQueueVeh As VehicleTotalDelay
            Get
                Return meanIntegratedQueueVeh
            End Get
        End Property
        Public ReadOnly Property RollingMeanIntegratedQueuePcu As PcuTotalDelay
            Get
                Return meanIntegratedQueuePcu
            End Get
        End Property
        ''' <summary>
        ''' Returns the live dictionary, so callers see later samples and can alter the counts.
        ''' </summary>
        Public ReadOnly Property LaneQueueValuesEndpointPcu As IDictionary(Of Integer, Integer)
            Get
                Return pcuCounts
            End Get
        End Property
        Public ReadOnly Property LaneQueueValuesEndpointVeh As IDictionary(Of Integer, Integer)
            Get
                Return vehCounts
            End Get
        End Property
        Public ReadOnly Property LaneQueueValuesCountsEndpoint As Integer
            Get
                Return valueCount
            End Get
        End Property
        Public ReadOnly Property RollingThroughput As FlowRate
            Get
                Return meanThroughput
            End Get
        End Property
        Public ReadOnly Property RollingThroughputWithPausing As FlowRate
            Get
                Return meanThroughputWithPausing
            End Get
        End Property
        Public ReadOnly Property RollingDemandFlow As FlowRate
            Get
                Return meanDemandFlow
            End Get
        End Property
        Public ReadOnly Property RollingDepartures As Occupancy
            Get
                Return meanDepartures
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub AddRollingQueueSample(sample As QueueState, count As Integer)
            If QueueStatistics.IsSampleDue(count) Then
                ' Mean 4, sample 10 and count 2 give 4 + (10 − 4) / 2 = 7; count 1 replaces the
                ' zero start with the sample.
                meanQueue = QueueState.Add(meanQueue, QueueState.Divide(QueueState.Subtract(sample, meanQueue), count))
            End If
        End Sub
        Public Sub AddRollingThroughput(sample As FlowRate, count As Integer)
            If QueueStatistics.IsSampleDue(count) Then
                ' Throughput has its own series, so the count passed here should number throughput
                ' samples only for the result to be their plain average.
                meanThroughput = FlowRate.Add(meanThroughput, FlowRate.Divide(FlowRate.Subtract(sample, meanThroughput), count))
            End If
        End Sub
        Public Sub AddRollingThroughputWithPausing(sample As FlowRate, count As Integer)
            If QueueStatistics.IsSampleDue(count) Then
                ' Same update as throughput, kept apart so paused and unpaused figures average
                ' independently.
                meanThroughputWithPausing = FlowRate.Add(meanThroughputWithPausing, FlowRate.Divide(FlowRate.Subtract(sample, meanThroughputWithPausing), count))
            End If
        End Sub
        Public Sub AddRollingDemandFlow(sample As FlowRate, count As Integer)
            If QueueStatistics.IsSampleDue(count) Then
                meanDemandFlow = FlowRate.Add(meanDemandFlow, FlowRate.Divide(FlowRate.Subtract(sample, meanDemandFlow), count))
            End If
        End Sub
        Public Sub AddRollingDepartures(sample As Occupancy, count As Integer)
            If QueueStatistics.IsSampleDue(count) Then
                ' Departures are averaged as an Occupancy using the same incremental step.
                meanDepartures = Occupancy.Add(meanDepartures, Occupancy.Divide(Occupancy.Subtract(sample, meanDepartures), count))
            End If
        End Sub
        Public Sub AddRollingIntegratedQueue(vehDelay As VehicleTotalDelay, pcuDelay As PcuTotalDelay, count As Integer)
            If QueueStatistics.IsSampleDue(count) Then
                ' Both integrated-queue series share one count, so they advance together.
                meanIntegratedQueueVeh = meanIntegratedQueueVeh + (vehDelay - meanIntegratedQueueVeh) / count
                meanIntegratedQueuePcu = meanIntegratedQueuePcu + (pcuDelay - meanIntegratedQueuePcu) / count
            End If
        End Sub
        Public Sub AddRollingDelayPerArr(sample As AverageDelayPerVeh, count As Integer, Optional adjustBack As Boolean = True)
            If QueueStatistics.IsSampleDue(count) Then
                ' With adjustBack False, samples below the mean in seconds are skipped without
                ' advancing delaySamples, so the mean can only rise; the default True accepts
                ' every sample.
                If adjustBack OrElse sample.second >= meanDelayPerArr.second Then
                    delaySamples += 1
                    meanDelayPerArr = meanDelayPerArr + (sample - meanDelayPerArr) / delaySamples
                End If
            End If
        End Sub
        Public Sub AddLaneQueueSample(sample As QueueState, count As Integer)
            If QueueStatistics.IsSampleDue(count) Then
                ' CInt rounds half to even, so 2.5 pcu lands in bucket 2 and 3.5 in bucket 4.
                Dim pcu As Integer = CInt(sample.pcu.value)
                Dim veh As Integer = CInt(sample.veh.value)
                If Not pcuCounts.ContainsKey(pcu) Then pcuCounts.Add(pcu, 0)
                If Not vehCounts.ContainsKey(veh) Then vehCounts.Add(veh, 0)
                pcuCounts(pcu) += 1
                vehCounts(veh) += 1
                ' Each accepted sample adds one to both dictionaries, so valueCount matches either
                ' total.
                valueCount += 1
            End If
        End Sub
    End Class
End Namespace
