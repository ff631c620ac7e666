Namespace LaneQueueModel
    Partial Public Class LaneQueueTracker
        Dim parentNetconData_0 As DiagramRendering.NetconDataBase
        Dim resultsSnapshot_0 As App.Traffic.Analysis.SimulationResults
        Dim controller_0 As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectTrafficStream
        Dim trafficStream_0 As TRANSYTDataModel.TRANSYTData.TrafficStream
        Dim lane_0 As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane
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
        Dim queue_0 As New System.Collections.Generic.Queue(Of QueueEntry)
        Dim pendingArrivals_0 As New List(Of QueueEntry)
        Dim currentTime_0 As Cpdm.Units.Duration = Cpdm.Units.Duration.Zero
        Dim signalsActualGreen_0 As Boolean = False
        Dim signalsEffectiveGreen_0 As Boolean = False
        Dim signalStageID_0 As String
        Dim signalStageStarted_0 As Cpdm.Units.Duration
        Dim flowMeasured_0 As ns179.FlowRate
        Dim flowResult_0 As ns179.FlowRate
        Dim flowMax_0 As ns179.FlowRate
        Dim flowLongTerm_0 As ns179.FlowRate
        Dim drawingSettings_0 As SimulationSettings.DrawingStyleSettings
        Dim initialised_0 As Boolean = False
        Public ReadOnly Property Queue As System.Collections.Generic.Queue(Of QueueEntry)
            Get
                Return queue_0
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
        Public ReadOnly Property FlowMeasured As ns179.FlowRate
            Get
                Return flowMeasured_0
            End Get
        End Property
        Public ReadOnly Property FlowResult As ns179.FlowRate
            Get
                Return flowResult_0
            End Get
        End Property
        Public ReadOnly Property FlowMax As ns179.FlowRate
            Get
                Return flowMax_0
            End Get
        End Property
        Public ReadOnly Property FlowLongTerm As ns179.FlowRate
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
        ''' Only stores references and IDs. The queue stays empty and initialised_0 stays False
        ''' until Initialise runs. Crossing and movement default to empty strings.
        ''' </summary>
        Public Sub New(ByVal xLane As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane, resultsSnapshotIn As App.Traffic.Analysis.SimulationResults, controllerIDIn As String, Optional crossingID As String = "", Optional movementStringIn As String = "")

            lane_0 = xLane
            resultsSnapshot_0 = resultsSnapshotIn

            crossingID_0 = crossingID
            controllerID_0 = controllerIDIn

            movementString_0 = movementStringIn
        End Sub
        ''' <summary>
        ''' The schedule is cleared and rewound before Update collects it. ResetQueue runs last so
        ''' nextScheduledTime_0 is read from whatever schedule Update leaves.
        ''' </summary>
        Private Sub Initialise()
            scheduledTimes_0.Clear()
            scheduleIndex_0 = 0
            Update(New Cpdm.Units.Duration(9999, Cpdm.Units.Kind.Hours), Nothing, Nothing, True)
            initialised_0 = True
            ResetQueue()
        End Sub
        ''' <summary>
        ''' Empties the queue and pending arrivals and rewinds to the first schedule entry.
        ''' scheduledTimes_0 itself is kept, so after a reset the same times are replayed.
        ''' </summary>
        Private Sub ResetQueue()
            queue_0.Clear()
            pendingArrivals_0.Clear()
            QueueTotal = 0
            nextScheduledTime_0 = 0
            scheduleIndex_0 = 0
            ' The guard stops an empty schedule from reading item 0, which would throw
            ' ArgumentOutOfRangeException.
            If scheduledTimes_0.Count > 0 Then nextScheduledTime_0 = scheduledTimes_0.Item(scheduleIndex_0)
        End Sub

        ''' <summary>
        ''' Replays this lane's animation events up to the given time: vehicles on their way to the
        ''' lane, the queue, the lane's (or crossing's) green state, the controller's stage and the
        ''' movement's flows. A time earlier than the last one replays from the start. With
        ''' collectSchedule the indices of the lane's events up to the time are collected instead.
        ''' </summary>
        Public Sub Update(ByVal time As Cpdm.Units.Duration, ByVal drawingSettings As SimulationSettings.DrawingStyleSettings, ByVal netconData As DiagramRendering.NetconDataBase, ByVal collectSchedule As Boolean)
            If drawingSettings IsNot Nothing Then drawingSettings_0 = drawingSettings
            If netconData IsNot Nothing Then parentNetconData_0 = netconData
            If resultsSnapshot_0 Is Nothing OrElse resultsSnapshot_0.Animation Is Nothing Then Exit Sub
            Dim events As IList(Of Animation.TimedEvent) = resultsSnapshot_0.Animation.Events

            If collectSchedule Then
                If lane_0 IsNot Nothing Then trafficStream_0 = lane_0.Parent.Parent
                For index As Integer = 0 To events.Count - 1
                    If Not events(index).Time > time AndAlso IsLaneEvent(events(index)) Then scheduledTimes_0.Add(index)
                Next
                Exit Sub
            End If

            If Not initialised_0 Then Initialise()
            If time < currentTime_0 Then ResetQueue()
            currentTime_0 = time
            While scheduleIndex_0 < scheduledTimes_0.Count AndAlso Not events(nextScheduledTime_0).Time > time
                ApplyEvent(events(nextScheduledTime_0))
                scheduleIndex_0 += 1
                If scheduleIndex_0 < scheduledTimes_0.Count Then nextScheduledTime_0 = scheduledTimes_0.Item(scheduleIndex_0)
            End While
        End Sub

        ''' <summary>
        ''' The lane simulation names a stream by its display id and a lane by its position in the
        ''' stream, counted from 1. A tracker made without a lane follows only its controller or
        ''' crossing.
        ''' </summary>
        Private Function IsLaneEvent(ByVal timedEvent As Animation.TimedEvent) As Boolean
            If TypeOf timedEvent Is Animation.StageEvent Then
                Return controllerID_0 <> "" AndAlso DirectCast(timedEvent, Animation.StageEvent).ControllerId = controllerID_0
            End If
            If TypeOf timedEvent Is Animation.GreenEvent AndAlso crossingID_0 <> "" Then
                Return timedEvent.CrossingId = crossingID_0
            End If
            If trafficStream_0 Is Nothing Then Return False
            Dim streamId As String = trafficStream_0.DisplayID.ToString()
            If TypeOf timedEvent Is Animation.FlowEvent Then
                Return movementString_0 <> "" AndAlso timedEvent.TrafficStreamId = streamId AndAlso DirectCast(timedEvent, Animation.FlowEvent).MovementShortString = movementString_0
            End If
            Dim laneId As String = (trafficStream_0.Lanes.Lanes.IndexOf(lane_0) + 1).ToString()
            Return timedEvent.TrafficStreamId = streamId AndAlso timedEvent.LaneId = laneId
        End Function

        Private Sub ApplyEvent(ByVal timedEvent As Animation.TimedEvent)
            If TypeOf timedEvent Is Animation.StageEvent Then
                signalStageID_0 = DirectCast(timedEvent, Animation.StageEvent).StageId
                signalStageStarted_0 = timedEvent.Time
            ElseIf TypeOf timedEvent Is Animation.FlowEvent Then
                Dim flowEvent As Animation.FlowEvent = DirectCast(timedEvent, Animation.FlowEvent)
                flowMeasured_0 = flowEvent.FlowMeasured
                flowResult_0 = flowEvent.FlowResult
                flowMax_0 = flowEvent.FlowMax
                flowLongTerm_0 = flowEvent.FlowLongTerm
            ElseIf TypeOf timedEvent Is Animation.GreenEvent Then
                Dim greenEvent As Animation.GreenEvent = DirectCast(timedEvent, Animation.GreenEvent)
                signalsActualGreen_0 = greenEvent.ActualGreen
                signalsEffectiveGreen_0 = greenEvent.EffectiveGreen
                If crossingID_0 = "" Then QueueTotal = greenEvent.BackOfQueuePcu
            ElseIf TypeOf timedEvent Is Animation.QueueEvent Then
                ApplyQueueEvent(DirectCast(timedEvent, Animation.QueueEvent))
            End If
        End Sub

        ''' <summary>
        ''' Hold: a vehicle sets off towards the lane. Release: it reaches the lane. Join: it joins
        ''' the back of the queue. Leave: it departs from the queue.
        ''' </summary>
        Private Sub ApplyQueueEvent(ByVal queueEvent As Animation.QueueEvent)
            Dim pending As QueueEntry = pendingArrivals_0.FirstOrDefault(Function(e) e.VehicleId = queueEvent.VehicleId)
            Select Case queueEvent.EventType
                Case Animation.QueueEvent.QueueEventType.Hold
                    If pending Is Nothing Then pendingArrivals_0.Add(NewEntry(queueEvent))
                Case Animation.QueueEvent.QueueEventType.Release
                    If pending IsNot Nothing Then pendingArrivals_0.Remove(pending)
                Case Animation.QueueEvent.QueueEventType.Join
                    Dim entry As QueueEntry = NewEntry(queueEvent)
                    If pending IsNot Nothing Then
                        entry.StartTime = pending.StartTime
                        pendingArrivals_0.Remove(pending)
                    End If
                    entry.EndTime = queueEvent.Time
                    queue_0.Enqueue(entry)
                    QueueTotal = queueEvent.BackOfQueuePcu
                Case Animation.QueueEvent.QueueEventType.Leave
                    If queue_0.Count > 0 AndAlso queue_0.Peek().VehicleId = queueEvent.VehicleId Then
                        queue_0.Dequeue()
                    Else
                        Dim remaining As New List(Of QueueEntry)(queue_0.Where(Function(e) e.VehicleId <> queueEvent.VehicleId))
                        queue_0 = New System.Collections.Generic.Queue(Of QueueEntry)(remaining)
                    End If
                    QueueTotal = queueEvent.BackOfQueuePcu
            End Select
        End Sub

        ''' <summary>
        ''' Marked vehicles are drawn red, every other vehicle yellow.
        ''' </summary>
        Private Function NewEntry(ByVal queueEvent As Animation.QueueEvent) As QueueEntry
            Dim entry As New QueueEntry
            entry.Stream = trafficStream_0
            entry.VehicleId = queueEvent.VehicleId
            entry.StartTime = queueEvent.Time
            entry.EndTime = queueEvent.Time
            entry.ArrivalTime = queueEvent.Time.second
            entry.IsPriority = queueEvent.IsMarker
            entry.DisplayColor = If(queueEvent.IsMarker, Color.Red, Color.Yellow)
            entry.OriginLink = queueEvent.StartLinkId
            entry.DestinationLink = queueEvent.EndLinkId
            entry.RouteName = queueEvent.PathName
            entry.MovementType = queueEvent.SourceTrafficStream
            Return entry
        End Function
    End Class
End Namespace
