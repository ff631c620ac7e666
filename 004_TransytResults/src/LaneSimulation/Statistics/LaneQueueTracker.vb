' Tracks one endpoint's queue as a running mean of QueueState samples and as pcu and vehicle
' histograms counting how often each whole-number queue size was seen, with valueCount as the
' total. These match the size-to-count dictionaries and total that QueueStatistics uses for
' percentiles. The properties return the live dictionaries, not copies.
Imports App.Traffic.Analysis
Imports MeasureModel

Namespace LaneSimulation.Statistics
    Public Class LaneQueueTracker
        ' For each endpoint:
        Private meanQueue As QueueState = QueueState.Zero
        Private pcuCounts As New Dictionary(Of Integer, Integer)
        Private vehCounts As New Dictionary(Of Integer, Integer)
        Private valueCount As Integer = 0

        Public ReadOnly Property RollingQueueAnimation As QueueState
            Get
                Return meanQueue
            End Get
        End Property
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

        Public Sub New()
        End Sub

        Public Sub AddRollingQueue(sample As QueueState, count As Integer)
            If QueueStatistics.IsSampleDue(count) Then
                ' With count 1, the zero starting mean becomes the sample itself; later calls need
                ' count to be the sample's 1-based position.
                meanQueue = QueueState.Add(meanQueue, QueueState.Divide(QueueState.Subtract(sample, meanQueue), count))
            End If
        End Sub
        Public Sub AddLaneQueueValues(sample As QueueState, count As Integer)
            If QueueStatistics.IsSampleDue(count) Then
                ' CInt rounds half to even, so 2.5 goes to bucket 2 and 3.5 goes to bucket 4.
                Dim pcu As Integer = CInt(sample.pcu.value)
                Dim veh As Integer = CInt(sample.veh.value)
                If Not pcuCounts.ContainsKey(pcu) Then pcuCounts.Add(pcu, 0)
                If Not vehCounts.ContainsKey(veh) Then vehCounts.Add(veh, 0)
                pcuCounts(pcu) += 1
                vehCounts(veh) += 1
                ' Every accepted sample adds one to each dictionary, so valueCount equals either
                ' dictionary's total.
                valueCount += 1
            End If
        End Sub
    End Class
End Namespace
