' Tracks the vehicle queue of one lane. It holds a first-in-first-out queue of QueueEntry records,
' a list of arrivals not yet queued, a running QueueTotal, signal green states and several flow
' rates, all exposed through read-only properties. Construction only stores the lane, the results
' snapshot and the IDs. Initialise then builds a schedule of event indexes through one long Update
' pass and calls ResetQueue, which empties the queue and rewinds to the first scheduled index so
' the run can be replayed from the start.
Namespace LaneQueueModel
    Partial Public Class LaneQueueTracker
        Dim _netconData As DiagramRendering.NetconDataBase
        Dim _resultsSnapshot As App.Traffic.Analysis.SimulationResults
        Dim _trafficStreamView As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectTrafficStream
        Dim _trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream
        Dim _lane As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane
        Public DisplayName As String
        Dim _crossingID As String
        Dim _controllerID As String
        Public QueueTotal As Double
        Dim _movementString As String
        ''' <summary>
        ''' Holds the schedule entry at _scheduleIndex. It stays 0 while _scheduledEventIndexes is empty.
        ''' </summary>
        Dim _nextEventIndex As Integer = 0
        ''' <summary>
        ''' Event indexes in schedule order. _scheduleIndex is the position in this list, and
        ''' _nextEventIndex mirrors the entry at that position. ResetQueue keeps the list; only
        ''' Initialise clears it.
        ''' </summary>
        Dim _scheduledEventIndexes As New List(Of Integer)
        Dim _scheduleIndex As Integer = 0
        Dim _queue As New System.Collections.Generic.Queue(Of QueueEntry)
        Dim _pendingArrivals As New List(Of QueueEntry)
        Dim _currentTime As Cpdm.Units.Duration = Cpdm.Units.Duration.Zero
        Dim _signalsActualGreen As Boolean = False
        Dim _signalsEffectiveGreen As Boolean = False
        Dim _signalStageID As String
        Dim _signalStageStarted As Cpdm.Units.Duration
        Dim _flowMeasured As Cpdm.Units.FlowRate
        Dim _flowResult As Cpdm.Units.FlowRate
        Dim _flowMax As Cpdm.Units.FlowRate
        Dim _flowLongTerm As Cpdm.Units.FlowRate
        Dim _drawingSettings As SimulationSettings.DrawingStyleSettings
        Dim _initialised As Boolean = False
        ''' <summary>
        ''' Returns the field itself, so enqueuing or clearing through this property changes the
        ''' tracker's own state, and a later ResetQueue empties what every caller holds.
        ''' </summary>
        Public ReadOnly Property Queue As System.Collections.Generic.Queue(Of QueueEntry)
            Get
                Return _queue
            End Get
        End Property
        Public ReadOnly Property QueuePendingArrivals As List(Of QueueEntry)
            Get
                Return _pendingArrivals
            End Get
        End Property
        Public ReadOnly Property SignalStageID As String
            Get
                Return _signalStageID
            End Get
        End Property
        Public ReadOnly Property SignalStageStarted As Cpdm.Units.Duration
            Get
                Return _signalStageStarted
            End Get
        End Property
        Public ReadOnly Property FlowMeasured As Cpdm.Units.FlowRate
            Get
                Return _flowMeasured
            End Get
        End Property
        Public ReadOnly Property FlowResult As Cpdm.Units.FlowRate
            Get
                Return _flowResult
            End Get
        End Property
        Public ReadOnly Property FlowMax As Cpdm.Units.FlowRate
            Get
                Return _flowMax
            End Get
        End Property
        Public ReadOnly Property FlowLongTerm As Cpdm.Units.FlowRate
            Get
                Return _flowLongTerm
            End Get
        End Property
        ''' <summary>
        ''' False while _netconData is Nothing. Otherwise CType needs DataFile to be a
        ''' DataFileTransyt and throws InvalidCastException if it is not.
        ''' </summary>
        Public ReadOnly Property InQSIMMode As Boolean
            Get
                If _netconData Is Nothing = False Then
                    Return CType(_netconData.DataFile, TRANSYT.DataFileNS.DataFileTransyt).UseEntryLaneSimulation()
                End If
                Return False
            End Get
        End Property
        Public ReadOnly Property SignalsActualGreen As Boolean
            Get
                Return _signalsActualGreen
            End Get
        End Property
        Public ReadOnly Property SignalsEffectiveGreen As Boolean
            Get
                Return _signalsEffectiveGreen
            End Get
        End Property
        ''' <summary>
        ''' Only stores references and IDs. The queue stays empty and _initialised stays False
        ''' until Initialise runs. Crossing and movement default to empty strings.
        ''' </summary>
        Public Sub New(ByVal xLane As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane, resultsSnapshotIn As App.Traffic.Analysis.SimulationResults, controllerIDIn As String, Optional crossingID As String = "", Optional movementStringIn As String = "")

            _lane = xLane
            _resultsSnapshot = resultsSnapshotIn

            _crossingID = crossingID
            _controllerID = controllerIDIn

            _movementString = movementStringIn
        End Sub
        ''' <summary>
        ''' The schedule is cleared and rewound before Update runs. ResetQueue runs last so
        ''' _nextEventIndex is read from whatever schedule Update leaves.
        ''' </summary>
        Private Sub Initialise()
            _scheduledEventIndexes.Clear()
            _scheduleIndex = 0
            ' Passes a target duration of 9999 hours, two Nothing arguments and True. Whatever
            ' this pass adds to _scheduledEventIndexes becomes the schedule that ResetQueue
            ' rewinds to.
            Update(New Cpdm.Units.Duration(9999, Cpdm.Units.Kind.Hours), Nothing, Nothing, True)
            ' Set only after Update returns, so _initialised is still False throughout that pass.
            _initialised = True
            ResetQueue()
        End Sub
        ''' <summary>
        ''' Empties the queue and pending arrivals and rewinds to the first schedule entry.
        ''' _scheduledEventIndexes itself is kept, so after a reset the same times are replayed.
        ''' </summary>
        Private Sub ResetQueue()
            _queue.Clear()
            _pendingArrivals.Clear()
            QueueTotal = 0
            _nextEventIndex = 0
            _scheduleIndex = 0
            ' Example: with a schedule of {12, 40}, a reset leaves _scheduleIndex at 0 and
            ' _nextEventIndex at 12. With an empty schedule, _nextEventIndex stays 0 and Item is
            ' never read, so no out-of-range index is used.
            If _scheduledEventIndexes.Count > 0 Then _nextEventIndex = _scheduledEventIndexes.Item(_scheduleIndex)
        End Sub
    End Class
End Namespace
