Namespace LaneQueueModel
    Partial Public Class LaneQueueTracker
        Dim parentNetconData_0 As DiagramRendering.NetconDataBase
        Dim resultsSnapshot_0 As App.Traffic.Analysis.SimulationResults
        Dim _trafficStreamView As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectTrafficStream
        Dim trafficStream_0 As TRANSYTDataModel.TRANSYTData.TrafficStream
        Dim _lane As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane
        Public DisplayName As String
        Dim crossingID_0 As String
        Dim controllerID_0 As String
        Public QueueTotal As Double
        Dim movementString_0 As String
        ''' <summary>
        ''' Holds the schedule entry at scheduleIndex_0. It stays 0 while scheduledTimes_0 is empty.
        ''' </summary>
        Dim nextScheduledTime_0 As Integer = 0
        Dim scheduledTimes_0 As New List(Of Integer)
        Dim scheduleIndex_0 As Integer = 0
        Dim _queue As New System.Collections.Generic.Queue(Of QueueEntry)
        Dim pendingArrivals_0 As New List(Of QueueEntry)
        Dim currentTime_0 As Cpdm.Units.Duration = Cpdm.Units.Duration.Zero
        Dim signalsActualGreen_0 As Boolean = False
        Dim signalsEffectiveGreen_0 As Boolean = False
        Dim signalStageID_0 As String
        Dim signalStageStarted_0 As Cpdm.Units.Duration
        Dim flowMeasured_0 As Cpdm.Units.FlowRate
        Dim flowResult_0 As Cpdm.Units.FlowRate
        Dim flowMax_0 As Cpdm.Units.FlowRate
        Dim flowLongTerm_0 As Cpdm.Units.FlowRate
        Dim drawingSettings_0 As SimulationSettings.DrawingStyleSettings
        Dim _initialised As Boolean = False
        Public ReadOnly Property Queue As System.Collections.Generic.Queue(Of QueueEntry)
            Get
                Return _queue
            End Get
        End Property
        Public ReadOnly Property QueuePendingArrivals As List(Of QueueEntry)
            Get
                Return pendingArrivals_0
            End Get
        End Property
        Public ReadOnly Property SignalStageID As String
            Get
                Return signalStageID_0
            End Get
        End Property
        Public ReadOnly Property SignalStageStarted As Cpdm.Units.Duration
            Get
                Return signalStageStarted_0
            End Get
        End Property
        Public ReadOnly Property FlowMeasured As Cpdm.Units.FlowRate
            Get
                Return flowMeasured_0
            End Get
        End Property
        Public ReadOnly Property FlowResult As Cpdm.Units.FlowRate
            Get
                Return flowResult_0
            End Get
        End Property
        Public ReadOnly Property FlowMax As Cpdm.Units.FlowRate
            Get
                Return flowMax_0
            End Get
        End Property
        Public ReadOnly Property FlowLongTerm As Cpdm.Units.FlowRate
            Get
                Return flowLongTerm_0
            End Get
        End Property
        ''' <summary>
        ''' False when no parent diagram data is set. Otherwise CType throws if the data file is not
        ''' a DataFileTransyt.
        ''' </summary>
        Public ReadOnly Property InQSIMMode As Boolean
            Get
                If parentNetconData_0 Is Nothing = False Then
                    Return CType(parentNetconData_0.DataFile, TRANSYT.DataFileNS.DataFileTransyt).UseEntryLaneSimulation()
                End If
                Return False
            End Get
        End Property
        Public ReadOnly Property SignalsActualGreen As Boolean
            Get
                Return signalsActualGreen_0
            End Get
        End Property
        Public ReadOnly Property SignalsEffectiveGreen As Boolean
            Get
                Return signalsEffectiveGreen_0
            End Get
        End Property
        ''' <summary>
        ''' Only stores references and IDs. The queue stays empty and _initialised stays False
        ''' until Initialise runs. Crossing and movement default to empty strings.
        ''' </summary>
        Public Sub New(ByVal xLane As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane, resultsSnapshotIn As App.Traffic.Analysis.SimulationResults, controllerIDIn As String, Optional crossingID As String = "", Optional movementStringIn As String = "")

            _lane = xLane
            resultsSnapshot_0 = resultsSnapshotIn

            crossingID_0 = crossingID
            controllerID_0 = controllerIDIn

            movementString_0 = movementStringIn
        End Sub
        ''' <summary>
        ''' The schedule is cleared and rewound before Update runs. ResetQueue runs last so
        ''' nextScheduledTime_0 is read from whatever schedule Update leaves.
        ''' </summary>
        Private Sub Initialise()
            scheduledTimes_0.Clear()
            scheduleIndex_0 = 0
            Update(New Cpdm.Units.Duration(9999, Cpdm.Units.Kind.Hours), Nothing, Nothing, True)
            _initialised = True
            ResetQueue()
        End Sub
        ''' <summary>
        ''' Empties the queue and pending arrivals and rewinds to the first schedule entry.
        ''' scheduledTimes_0 itself is kept, so after a reset the same times are replayed.
        ''' </summary>
        Private Sub ResetQueue()
            _queue.Clear()
            pendingArrivals_0.Clear()
            QueueTotal = 0
            nextScheduledTime_0 = 0
            scheduleIndex_0 = 0
            ' The guard stops an empty schedule from reading item 0, which would throw
            ' ArgumentOutOfRangeException.
            If scheduledTimes_0.Count > 0 Then nextScheduledTime_0 = scheduledTimes_0.Item(scheduleIndex_0)
        End Sub
    End Class
End Namespace
