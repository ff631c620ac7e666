' Keeps running means of integrated queue, in vehicles and pcu, and of average delay per arrival.
' Each is updated in place from one sample at a time as mean + (sample − mean) / n. The
' integrated-queue means take n from the caller's count, while the delay mean counts its own
' accepted samples.
Imports App.Traffic.Analysis
Imports Cpdm.Units
Imports DelayMetrics

Namespace LaneSimulation.Statistics
    Public Class DelayQueueMetrics
        ' For each endpoint
        Private meanDelayPerArr As AverageDelayPerVeh = New AverageDelayPerVeh(0, Kind.Hours)
        ''' <summary>
        ''' Counts only accepted delay samples, since adjustBack False can refuse some.
        ''' </summary>
        Private delaySamples As Double = 0
        Private meanIntegratedQueueVeh As VehicleTotalDelay = New VehicleTotalDelay(0, Kind.Hours)
        Private meanIntegratedQueuePcu As New PcuTotalDelay(0, Kind.Hours)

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


        Public Sub New(options As Control.SimulationOptions)
        End Sub

        Public Sub AddIntegratedQueue(vehDelay As VehicleTotalDelay, pcuDelay As PcuTotalDelay, count As Integer)
            If QueueStatistics.IsSampleDue(count) Then
                ' count is this sample's 1-based position: mean 4, sample 10 and count 2 give 4 +
                ' 6/2 = 7.
                meanIntegratedQueueVeh = meanIntegratedQueueVeh + (vehDelay - meanIntegratedQueueVeh) / count
                meanIntegratedQueuePcu = meanIntegratedQueuePcu + (pcuDelay - meanIntegratedQueuePcu) / count
            End If
        End Sub
        Public Sub AddDelayPerArr(sample As AverageDelayPerVeh, count As Integer, Optional adjustBack As Boolean = True)
            If QueueStatistics.IsSampleDue(count) Then
                ' With adjustBack False, samples below the current mean in seconds are dropped
                ' without advancing delaySamples, so the mean can only rise.
                If adjustBack OrElse sample.second >= meanDelayPerArr.second Then
                    delaySamples += 1
                    meanDelayPerArr = meanDelayPerArr + (sample - meanDelayPerArr) / delaySamples
                End If
            End If
        End Sub
    End Class

End Namespace
