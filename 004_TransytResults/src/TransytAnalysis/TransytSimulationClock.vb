' Drives the TRANSYT animation from a simulation time. It maps that time onto timesteps within a
' signal cycle and onto snapshots within the modelled period. The timestep methods divide each
' cycle into resolution × cycle-time steps and wrap indices around the cycle. The snapshot methods
' apply an adjustable offset, fold the time into the modelled period, and split that period by the
' capture interval. Change notifications are throttled by NotifyStepSize, but setting Active or
' the offset always notifies.
Imports Framework.Interfaces
Imports Framework.DataFileNS
Imports Cpdm.Units
Imports Framework.DataFileNS.DataSets
Imports Core
Imports Animation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports MethodExtensions = Framework.MethodExtensions

Namespace TransytAnalysis
Public Class TransytSimulationClock
    Inherits SimulationClock

    ''' <summary>
    ''' This holds the time of the last notification and is the baseline for the NotifyStepSize
    ''' throttle.
    ''' </summary>
    Private _lastUpdateTime As Duration = Duration.Zero
    Private _active As Boolean

    Public ReadOnly Property DataFileTransyt As DataFileTransyt
        Get
            ' Relies on an implicit narrowing conversion, so the clock must wrap a
            ' DataFileTransyt.
            Return DataFile
        End Get
    End Property

    Public Property Active As Boolean
        Get
            Return _active
        End Get
        Set(value As Boolean)
            _active = value
            OnDisplayedParameterChanged()
        End Set
    End Property


    Public Sub New(dataFileIn As DataFile)
        MyBase.New(dataFileIn)
    End Sub


    Public Overrides Property CurrentTime As Duration
        Get
            Return MyBase.CurrentTime
        End Get
        Set(value As Duration)
            MyBase.CurrentTime = value
            ' Abs makes the throttle work in both directions. For example, with a 1 s step and a
            ' last update at 10 s, setting 10.4 s does not notify, but setting 11 s or 9 s does.
            If Math.Abs(CurrentTime.second - _lastUpdateTime.second) >= NotifyStepSize.second Then
                _lastUpdateTime = CurrentTime
                OnDisplayedParameterChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' For example, with resolution 2 and a 60 s cycle there are 120 steps. At 95 s, 95 Mod 60 = 35
    ''' and 35/60 × 120 = 70. An offset of −1 gives 69, and at 0 s it gives −1, which wraps to 119.
    ''' </summary>
    Private Function GetTimestepIndex(ByVal cycleTime As Int32, ByVal offset As Int32) As Int32
        Dim steps As Int32 = NumberOfTimesteps(cycleTime)
        Dim position As Double = (CurrentTime.second Mod cycleTime) / cycleTime
        position *= steps
        position = Math.Floor(position)
        position += offset
        Do While position < 0
            position += steps
        Loop
        Do While position >= steps
            position -= steps
        Loop
        Return CInt(Math.Floor(position))
    End Function

    Default Public ReadOnly Property CurrentTimeStepPercentage(ByVal cycleTime As Int32) As Double
        Get
            Dim Resolution As Int32 = NumberOfTimesteps(cycleTime)
            ' This equals CurrentTime × resolution, so whole cycles do not change the fraction and
            ' no Mod is needed. For example, resolution 2 at 95.3 s gives 190.6, which returns
            ' 0.6.
            Dim position As Double = CurrentTime.second / cycleTime * Resolution
            Return position - Math.Floor(position)
        End Get
    End Property

    Public ReadOnly Property NumberOfTimesteps(ByVal cycleTime As Int32) As Int32
        Get
            Return DataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.Resolution.Value * cycleTime
        End Get
    End Property

    Public ReadOnly Property CurrentTimestep(ByVal cycleTime As Int32) As Int32
        Get
            ' This is one step behind NextTimestep, which is the step the time is now in.
            Return GetTimestepIndex(cycleTime, -1)
        End Get
    End Property

    Public ReadOnly Property NextTimestep(ByVal cycleTime As Int32) As Int32
        Get
            Return GetTimestepIndex(cycleTime, 0)
        End Get
    End Property


#Region " Snapshot Managment "
    Public ReadOnly Property NumberOfSnapshots As Int32
        Get
            Dim captureInterval As Int32 = DataFileTransyt.TransytData.Options.LaneSimulationOptions.AverageAnimationCaptureInterval.Value
            ' Math.Round uses banker's rounding, so 2.5 rounds to 2. For example, 3600 s / 5 s
            ' gives 720 snapshots.
            Return CInt(Math.Round(Me.ModelledPeriod.second / captureInterval, 0))
        End Get
    End Property

    Public ReadOnly Property CurrentSnapshotPercentage As Double
        Get
            Dim NoOfTimesteps As Int32 = Me.NumberOfSnapshots
            Dim position As Double = Me.CurrentTimeInModelledPeriod.minute / Me.ModelledPeriod.minute * NoOfTimesteps
            Return position - Math.Floor(position)
        End Get
    End Property

    Public ReadOnly Property CurrentTimeInModelledPeriod As Duration
        Get
            ' The loop adds whole periods while the sum is before zero, so a negative offset still
            ' yields a time of zero or more.
            Dim td As Duration = Duration.Add(CurrentTime, _CurrentTimeInModelledPeriodOffset).Recycle(Me.ModelledPeriod)
            Do While Duration.IsBefore(td, Duration.Zero)
                td = Duration.Add(td, ModelledPeriod)
            Loop
            Return td
        End Get
    End Property

    Private _CurrentTimeInModelledPeriodOffset As Duration = New Duration(0, Kind.Seconds)

    Public Property CurrentTimeInModelledPeriodOffset() As Duration
        Get
            Return _CurrentTimeInModelledPeriodOffset
        End Get
        Set(ByVal value As Duration)
            _CurrentTimeInModelledPeriodOffset = value
            ' Notifies on every set, since the shown time in the modelled period moves with the offset.
            _lastUpdateTime = CurrentTime
            OnDisplayedParameterChanged()
        End Set
    End Property

    Private Function GetSnapshotIndex(ByVal offset As Int32) As Int32
        Dim position As Double = Me.CurrentTimeInModelledPeriod.minute / Me.ModelledPeriod.minute * Me.NumberOfSnapshots
        position = Math.Floor(position)
        position += offset
        Do While position < 0
            position += Me.NumberOfSnapshots
        Loop
        ' A single subtraction is enough because the offset used is only 0 or +1. For example,
        ' with 720 snapshots, index 719 plus 1 wraps to 0.
        If position >= Me.NumberOfSnapshots Then
            position -= Me.NumberOfSnapshots
        End If
        Return CInt(Math.Floor(position))
    End Function

    Public ReadOnly Property SnapshotIndexCurrent As Int32
        Get
            Return Me.GetSnapshotIndex(0)
        End Get
    End Property

    Public ReadOnly Property SnapshotIndexNext As Int32
        Get
            Return Me.GetSnapshotIndex(1)
        End Get
    End Property

#End Region

    Public ReadOnly Property ModelledPeriod As Duration
        Get
            ' For example, four 15-minute segments give a 60-minute modelled period.
            Return Duration.Multiply(DataFileTransyt.TimeSegmentManager.TimeSegmentLength, DataFileTransyt.TimeSegmentManager.NumberOfTimeSegments)
        End Get
    End Property

End Class
End Namespace
