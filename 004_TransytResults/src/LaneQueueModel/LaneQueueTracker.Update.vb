' Replays one lane's share of a simulation animation log, a step at a time. A first call with
' buildSchedule runs each event through ConcernsThisLane and records the indexes of the matches.
' Later calls walk that schedule from _scheduleIndex, passing each due event to ApplyEvent.
' ApplyEvent keeps pending arrivals and the queue, whose entries NewEntry builds, and also the
' signal, stage and flow state. _scheduleIndex, _nextEventIndex and _currentTime carry the
' position between calls, so the schedule must be built first: with an empty schedule, replay
' calls apply nothing.
Imports Animation
Imports Cpdm.Units

Namespace LaneQueueModel
    Partial Public Class LaneQueueTracker

        ''' <summary>
        ''' Replays the lane simulation's animation log up to timeIn: vehicles heading for this
        ''' lane, joining and leaving its queue, its signals (or its crossing's), its controller's
        ''' stage and the flows of its movement. Going back in time replays from the start. With
        ''' buildSchedule the log is only scanned for the events that concern this lane.
        ''' </summary>
        Public Sub Update(ByVal timeIn As Duration, ByVal drawingSettingsIn As SimulationSettings.DrawingStyleSettings, ByVal netconDataIn As DiagramRendering.NetconDataBase, ByVal buildSchedule As Boolean)

            ' Nothing leaves the stored value as it is, so callers can pass only what has changed.
            If netconDataIn IsNot Nothing Then _netconData = netconDataIn
            If drawingSettingsIn IsNot Nothing Then _drawingSettings = drawingSettingsIn

            If _resultsSnapshot Is Nothing OrElse _resultsSnapshot.Animation Is Nothing Then Exit Sub
            Dim events As IList(Of TimedEvent) = _resultsSnapshot.Animation.Events

            If buildSchedule Then
                ' The stream is found two levels above the lane; StreamId and LaneId depend on it
                ' being set.
                If _trafficStream Is Nothing AndAlso _lane IsNot Nothing Then _trafficStream = _lane.Parent.Parent
                For eventIndex As Integer = 0 To events.Count - 1
                    ' Only indexes are kept, so replay reads the shared log directly rather than a
                    ' copy of it.
                    If ConcernsThisLane(events(eventIndex)) Then _scheduledEventIndexes.Add(eventIndex)
                Next
                Exit Sub
            End If

            If Not _initialised Then Initialise()

            ' Time running backwards (a rewind or a new loop of the animation) replays from the
            ' first event.
            If timeIn < _currentTime Then ResetQueue()
            _currentTime = timeIn

            ' Each pass applies at most one event. The loop stops at the first scheduled event
            ' later than timeIn and leaves it for a later call.
            While _scheduleIndex < _scheduledEventIndexes.Count
                ' _nextEventIndex has to point at the log index for the current _scheduleIndex; it
                ' moves forward with _scheduleIndex below.
                Dim timedEvent As TimedEvent = events(_nextEventIndex)
                If timedEvent.Time > timeIn Then Exit While
                ApplyEvent(timedEvent)
                _scheduleIndex += 1
                If _scheduleIndex < _scheduledEventIndexes.Count Then _nextEventIndex = _scheduledEventIndexes.Item(_scheduleIndex)
            End While

        End Sub

        Private ReadOnly Property StreamId As String
            Get
                Return _trafficStream.DisplayID.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Lanes are numbered from 1 in their stream's order, as the simulation numbers them.
        ''' </summary>
        Private ReadOnly Property LaneId As String
            Get
                Return (_trafficStream.Lanes.Lanes.IndexOf(_lane) + 1).ToString()
            End Get
        End Property

        Private Function ConcernsThisLane(ByVal timedEvent As TimedEvent) As Boolean
            ' Stage events match on the controller alone, and never when the lane has no
            ' controller id.
            If TypeOf timedEvent Is StageEvent Then
                Return _controllerID <> "" AndAlso DirectCast(timedEvent, StageEvent).ControllerId = _controllerID
            End If
            ' When the lane has a crossing, green events match on the crossing. Without one they
            ' fall through to the stream and lane checks.
            If TypeOf timedEvent Is GreenEvent AndAlso _crossingID <> "" Then
                Return timedEvent.CrossingId = _crossingID
            End If
            ' OrElse skips StreamId when there is no stream, so StreamId is never read from
            ' Nothing.
            If _trafficStream Is Nothing OrElse timedEvent.TrafficStreamId <> StreamId Then Return False
            If TypeOf timedEvent Is FlowEvent Then
                Return _movementString <> "" AndAlso DirectCast(timedEvent, FlowEvent).MovementShortString = _movementString
            End If
            ' Queue events, and green events on a lane without a crossing, must match the lane
            ' number, for example "1" for the stream's first lane.
            Return timedEvent.LaneId = LaneId
        End Function

        Private Sub ApplyEvent(ByVal timedEvent As TimedEvent)

            If TypeOf timedEvent Is QueueEvent Then
                Dim queueEvent As QueueEvent = DirectCast(timedEvent, QueueEvent)
                Select Case queueEvent.EventType
                    Case QueueEvent.QueueEventType.Hold
                        ' The vehicle has left its upstream stream and is on its way here.
                        _pendingArrivals.Add(NewEntry(queueEvent))
                    Case QueueEvent.QueueEventType.Release
                        ' Every entry for the vehicle is removed, so a repeated Hold followed by
                        ' one Release leaves no trace.
                        _pendingArrivals.RemoveAll(Function(entry) entry.VehicleId = queueEvent.VehicleId)
                    Case QueueEvent.QueueEventType.Join
                        Dim pending As QueueEntry = _pendingArrivals.FirstOrDefault(Function(entry) entry.VehicleId = queueEvent.VehicleId)
                        If pending IsNot Nothing Then _pendingArrivals.Remove(pending)
                        ' A pending entry keeps the arrival and start times of its Hold; only a
                        ' vehicle that joins without a Hold gets a new entry here.
                        Dim joined As QueueEntry = If(pending, NewEntry(queueEvent))
                        joined.EndTime = queueEvent.Time
                        _queue.Enqueue(joined)
                    Case QueueEvent.QueueEventType.Leave
                        ' Queue(Of T) cannot remove from the middle, so the queue is rebuilt
                        ' without the vehicle and keeps the order of the others.
                        Dim remaining = _queue.Where(Function(entry) entry.VehicleId <> queueEvent.VehicleId).ToList()
                        _queue.Clear()
                        For Each entry In remaining
                            _queue.Enqueue(entry)
                        Next
                End Select
                ' The reported back of queue is never shown below the number of entries held. For
                ' example, a report of 2 with 3 entries gives 3.
                QueueTotal = Math.Max(queueEvent.BackOfQueuePcu, _queue.Count)

            ElseIf TypeOf timedEvent Is GreenEvent Then
                Dim greenEvent As GreenEvent = DirectCast(timedEvent, GreenEvent)
                _signalsActualGreen = greenEvent.ActualGreen
                _signalsEffectiveGreen = greenEvent.EffectiveGreen
                ' A crossing's green events say nothing about this lane's queue, so they change
                ' the signal times only.
                If _crossingID = "" Then QueueTotal = Math.Max(greenEvent.BackOfQueuePcu, _queue.Count)

            ElseIf TypeOf timedEvent Is StageEvent Then
                Dim stageEvent As StageEvent = DirectCast(timedEvent, StageEvent)
                _signalStageID = stageEvent.StageId
                _signalStageStarted = stageEvent.Time

            ElseIf TypeOf timedEvent Is FlowEvent Then
                Dim flowEvent As FlowEvent = DirectCast(timedEvent, FlowEvent)
                _flowMeasured = flowEvent.FlowMeasured
                _flowResult = flowEvent.FlowResult
                _flowMax = flowEvent.FlowMax
                _flowLongTerm = flowEvent.FlowLongTerm
            End If

        End Sub

        Private Function NewEntry(ByVal queueEvent As QueueEvent) As QueueEntry
            Dim entry As New QueueEntry()
            entry.VehicleId = queueEvent.VehicleId
            entry.Stream = _trafficStream
            entry.ArrivalTime = queueEvent.Time.second
            entry.StartTime = queueEvent.Time
            entry.EndTime = queueEvent.Time
            entry.OriginLink = queueEvent.StartLinkId
            entry.DestinationLink = queueEvent.EndLinkId
            entry.RouteName = queueEvent.PathName
            entry.MovementType = queueEvent.SourceTrafficStream
            entry.DistanceToStop = 1.0

            Dim settings As AppGlobals.ReportSettings = Nothing
            ' The report settings come from the data file when there is one. Without them, entries
            ' are prioritised and shown in yellow.
            If _netconData IsNot Nothing Then settings = TryCast(_netconData.DataFile, TRANSYT.DataFileNS.DataFileTransyt)._reportConfiguration

            ' With "every 10th vehicle" only the travel time markers are picked out.
            entry.IsPriority = settings Is Nothing OrElse Not settings.ShowArrows OrElse queueEvent.IsMarker

            Select Case If(settings Is Nothing, AppGlobals.ReportSettings.AnimationStyle.None, settings.Animation)
                Case AppGlobals.ReportSettings.AnimationStyle.Arrows
                    entry.DisplayColor = LocationColour(queueEvent.StartLinkId)
                Case AppGlobals.ReportSettings.AnimationStyle.Pulse
                    entry.DisplayColor = LocationColour(queueEvent.EndLinkId)
                Case Else
                    entry.DisplayColor = Color.Yellow
            End Select

            Return entry
        End Function

        Private Shared ReadOnly LocationColours As Color() = {Color.Red, Color.Blue, Color.Green, Color.Orange, Color.Purple, Color.Cyan, Color.Magenta, Color.Brown, Color.Olive, Color.Teal}

        ''' <summary>
        ''' The same location always gets the same colour.
        ''' </summary>
        Private Shared Function LocationColour(ByVal locationName As String) As Color
            Dim total As Integer = 0
            ' A null name counts as empty, which gives a total of 0 and so Red. For example, "AB"
            ' gives 65 + 66 = 131, and 131 Mod 10 = 1 picks Blue.
            For Each character As Char In If(locationName, "")
                total += AscW(character)
            Next
            Return LocationColours(total Mod LocationColours.Length)
        End Function

    End Class
End Namespace
