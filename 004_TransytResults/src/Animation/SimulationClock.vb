' Keeps the animation's simulated time and a separate heartbeat time, both advanced by a timer
' that ticks only while the data file is active. Each tick measures real elapsed time with
' Stopwatch and adds it to CurrentTime scaled by CurrentTimeSpeed (unless paused), and to
' HeartbeatTime scaled by a fixed multiplier of 2. Per-cycle offsets, keyed by cycle length in
' seconds, combine with CurrentTime in the default property to give a position within each signal
' cycle. Listeners hear of changes through HeartbeatTimeChanged and DisplayedParameterChanged, the
' latter throttled to NotifyStepSize for time and offsets.
Imports Framework.DataFileNS
Imports Cpdm.Units

Namespace Animation
Public Class SimulationClock
    ''' <summary>
    ''' Offset for each cycle length in seconds, created as zero on first read or write.
    ''' </summary>
    Protected CycleOffsets As New Dictionary(Of Integer, Duration)
    ''' <summary>
    ''' Offset value at the last notification for each cycle length, used to throttle offset
    ''' notifications.
    ''' </summary>
    Protected LastNotifiedOffsets As New Dictionary(Of Integer, Duration)

    Public Delegate Sub HeartbeatTimeChangedHandler()
    Public Delegate Sub DisplayedParameterChangedHandler()

    Public Event HeartbeatTimeChanged As HeartbeatTimeChangedHandler
    Public Event DisplayedParameterChanged As DisplayedParameterChangedHandler

    Private WithEvents _dataFile As DataFile
    Public ReadOnly Property DataFile() As DataFile
        Get
            Return Me._dataFile
        End Get
    End Property

    Public Enum TimeState
        Halted
        Suspended
        Flowing
    End Enum

    Dim _currentTime As Duration = New Duration(0, Kind.Hours)
    Public Overridable Property CurrentTime() As Duration
        Get
            Return _currentTime
        End Get
        Set(ByVal value As Duration)
            Dim oldValue = CurrentTime
            _currentTime = value
            ' Notifies only when a single assignment moves time forward by at least
            ' NotifyStepSize; backward jumps and smaller steps do not notify. Example: at speed 50
            ' a 30 ms tick adds 1.5 s and notifies, while at speed 1 it adds 0.03 s and does not.
            If CurrentTime.second - oldValue.second >= Me.NotifyStepSize.second Then
                OnDisplayedParameterChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Overridable so a derived clock can change the notification granularity for both time and
    ''' offsets.
    ''' </summary>
    Protected Overridable ReadOnly Property NotifyStepSize() As Duration
        Get
            Return New Duration(1, Kind.Seconds)
        End Get
    End Property

    Dim _heartbeatTime As Duration = New Duration(0, Kind.Seconds)
    Public Property HeartbeatTime() As Duration
        Get
            Return _heartbeatTime
        End Get
        Set(ByVal value As Duration)
            ' HeartbeatTimeChanged is raised before the new value and delta are stored, so a
            ' handler reading HeartbeatTime during the event still sees the previous value.
            If value <> _heartbeatTime Then
                OnHeartbeatTimeChanged()
            End If
            ' The delta is in seconds and is recorded on every set, including a set with an
            ' unchanged value, which gives zero.
            _heartbeatTimeDelta = value.second - _heartbeatTime.second
            _heartbeatTime = value
        End Set
    End Property

    Private _currentTimeSpeed As Double = 0
    Public Property CurrentTimeSpeed() As Double
        Get
            Return _currentTimeSpeed
        End Get
        Set(ByVal value As Double)
            Dim oldValue = _currentTimeSpeed
            _currentTimeSpeed = value
            If value <> oldValue Then
                OnDisplayedParameterChanged()
            End If
        End Set
    End Property

    Public Property CurrentTimePaused() As Boolean
        Get
            Return _currentTimePaused
        End Get
        Set(ByVal value As Boolean)
            Dim oldValue = _currentTimePaused
            _currentTimePaused = value
            If value <> oldValue Then
                OnDisplayedParameterChanged()
            End If
        End Set
    End Property
    Dim _currentTimePaused As Boolean

    Public ReadOnly Property HeartbeatTimeDelta() As Double
        Get
            Return _heartbeatTimeDelta
        End Get
    End Property
    Private _heartbeatTimeDelta As Double

    Public ReadOnly Property CurrentTimeState() As TimeState
        Get
            ' Paused with a positive speed is Suspended, and paused with zero or negative speed is
            ' Halted; unpaused is Flowing whatever the speed.
            If Me.CurrentTimePaused Then
                If Me.CurrentTimeSpeed > 0 Then
                    Return TimeState.Suspended
                End If
                Return TimeState.Halted
            End If
            Return TimeState.Flowing
        End Get
    End Property

    ''' <summary>
    ''' The index is a cycle length in seconds.
    ''' </summary>
    Public Property CurrentTimeCycleOffset(ByVal _value As Integer) As Duration
        Get
            If Not CycleOffsets.ContainsKey(_value) Then
                CycleOffsets.Add(_value, New Duration(0, Kind.Seconds))
            End If
            Return CycleOffsets(_value)
        End Get
        Set(ByVal value As Duration)
            If Not CycleOffsets.ContainsKey(_value) Then
                CycleOffsets.Add(_value, New Duration(0, Kind.Seconds))
            End If
            If Not LastNotifiedOffsets.ContainsKey(_value) Then
                LastNotifiedOffsets.Add(_value, New Duration(0, Kind.Seconds))
            End If
            CycleOffsets(_value) = value
            ' Compares the absolute difference against the last notified offset, so drift in
            ' either direction notifies once it reaches a step; for example, three changes of 0.4
            ' s notify on the third (1.2 s), which becomes the new reference.
            If Math.Abs(CycleOffsets(_value).second - LastNotifiedOffsets(_value).second) >= Me.NotifyStepSize.second Then
                LastNotifiedOffsets(_value) = CycleOffsets(_value)
                OnDisplayedParameterChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Default property whose index is a cycle length in seconds; it adds that cycle's offset to
    ''' the current time and recycles the sum over the cycle length.
    ''' </summary>
    Default Public ReadOnly Property CurrentTimeSignals(ByVal _value As Integer) As Duration
        Get
            ' Time sync cycle to current time
            Dim modifiedCurrentTime As Duration = Me.CurrentTime + Me.CurrentTimeCycleOffset(_value)
            Dim anyStageStartTime As Duration = modifiedCurrentTime.Recycle(New Duration(_value, Kind.Seconds))

            ' Shifts a negative result up by whole cycles until it is non-negative; for example,
            ' -10 s with a 90 s cycle becomes 80 s.
            While (anyStageStartTime < Duration.Zero)
                anyStageStartTime += New Duration(_value, Kind.Seconds)
            End While

            Return anyStageStartTime
        End Get
    End Property

    Public Sub New(ByVal dataFileIn As DataFile)
        Me._dataFile = dataFileIn

        ' The timer ticks every 30 ms but is started only when the data file becomes active; the
        ' clock begins paused.
        Me._timer.Interval = 30
        _currentTimePaused = True
    End Sub

    Public Sub Dispose()
        ' Stops the timer before disposing it so no further ticks update a clock whose data file
        ' is being released.
        If Me._timer IsNot Nothing Then
            Me._timer.Stop()
            Me._timer.Dispose()
        End If
        Me._timer = Nothing
        Me._dataFile = Nothing
    End Sub

    Private WithEvents _timer As New Timer
    ''' <summary>
    ''' Heartbeat time runs at twice real time, independent of pause and of CurrentTimeSpeed.
    ''' </summary>
    Private _heartbeatTimeSpeedMultiplier As Double = 2

    ''' <summary>
    ''' Stopwatch timestamp of the previous tick or activation, which marks the start of the next
    ''' elapsed interval.
    ''' </summary>
    Private _lastTime As Long = Stopwatch.GetTimestamp()

    ' might need revisiting if we use multiple data files open at once... 
    Private Sub _dataFile_ActivateChanged(ByVal active As Boolean) Handles _dataFile.ActivateChanged
        Me._timer.Stop()
        ' Resetting the reference on activation keeps time spent inactive out of the next tick;
        ' without it, reactivating after 10 s would add 10 s times the speed at once.
        If active Then Me._lastTime = Stopwatch.GetTimestamp()
        If active Then Me._timer.Start()
    End Sub

    Private Sub _timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
            ' The timer is stopped while the tick is processed, so a slow handler cannot let ticks
            ' queue up, and it is restarted at the end.
            Me._timer.Stop()

            Dim curTime As Long = Stopwatch.GetTimestamp()
            Dim diff As Long = curTime - Me._lastTime

            ' Elapsed timestamp ticks divided by Stopwatch.Frequency give real seconds, so the
            ' advance does not depend on the 30 ms interval being exact; for example, a 45 ms tick
            ' at speed 2 adds 0.09 s to CurrentTime and 0.09 s to HeartbeatTime.
            Dim sequentialTimeChange = New Duration(CDbl(diff) / CDbl(Stopwatch.Frequency), Kind.Seconds)

            If Not Me.CurrentTimePaused Then Me.CurrentTime += sequentialTimeChange * Me._currentTimeSpeed

            Me.HeartbeatTime += sequentialTimeChange * Me._heartbeatTimeSpeedMultiplier

            Me._lastTime = curTime

            Me._timer.Start()
    End Sub

    Protected Sub OnHeartbeatTimeChanged()
        RaiseEvent HeartbeatTimeChanged()
    End Sub

    Protected Sub OnDisplayedParameterChanged()
        RaiseEvent DisplayedParameterChanged()
    End Sub

End Class
End Namespace
