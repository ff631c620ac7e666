' Holds the settings of a simulation run as ReadOnly fields set once in a constructor. These cover
' timing (refresh speed, capture interval, timesegment length and count), the random seed, the
' stop criteria and trial count, and flags that switch arrival and controlling-window behaviour.
' The delay and give-way code reads them through the simulation context's Options, and
' ResultOptions copies part of them for reporting.
Imports Cpdm.Units

Namespace Control
    Public Class SimulationOptions
        Public ReadOnly refreshSpeed, captureInterval, defaultDuration As Duration
        Public ReadOnly Seed As Integer
        Public ReadOnly criteriaType As SimulationOptions.StopCriteriaType
        Public ReadOnly StopCriteriaValue As Double
        Public ReadOnly stopCriteriaTime, timesegmentLength As Duration
        Public ReadOnly StopCriteriaTrials, TimesegmentCount As Integer
        Public ReadOnly UseQuickResponse As Boolean
        Public ReadOnly UseQuickResponseV2 As Boolean
        Public ReadOnly DoSampling As Boolean
        Public ReadOnly UniformArrivals As Boolean
        Public ReadOnly FlowSamplingMovements As HashSet(Of String)

        ''' <summary>
        ''' Default settings: defaultDuration 300 s, stop value 1, one trial, one timesegment and
        ''' all flags off. Seed, captureInterval and criteriaType stay at their type defaults (Queue
        ''' for criteriaType). FlowSamplingMovements is Nothing, so readers must check it before
        ''' use.
        ''' </summary>
        Public Sub New()
            refreshSpeed = New Duration()
            defaultDuration = New Duration(300, Kind.Seconds)
            StopCriteriaValue = 1
            stopCriteriaTime = New Duration()
            StopCriteriaTrials = 1
            timesegmentLength = New Duration()
            TimesegmentCount = 1
            UseQuickResponse = False
            UseQuickResponseV2 = False
            DoSampling = False
            UniformArrivals = False
            FlowSamplingMovements = Nothing
        End Sub

        Public Enum StopCriteriaType
            Queue = 0
            Delay = 1
            Throughput = 2
        End Enum

        Public Sub New(ByVal refreshSpeedIn As Duration, ByVal seedIn As Integer, ByVal criteriaTypeIn As SimulationOptions.StopCriteriaType, ByVal stopCriteriaIn As Double, ByVal stopCriteriaTimeIn As Duration, ByVal StopCriteriaNumberOfTrialsIn As Integer, ByVal timesegmentLengthIn As Duration, ByVal timesegmentCountIn As Integer, ByVal UseQuickResponseIn As Boolean, ByVal UseQuickResponseV2In As Boolean, ByVal averageAnimationCaptureIntervalIn As Integer, ByVal doSamplingIn As Boolean, ByVal uniformArrivalsIn As Boolean, ByVal flowSamplingMovementsIn As List(Of String))
            ' The same defaults are written first and then overwritten by the arguments; only
            ' defaultDuration keeps its default, so it is 300 s under either constructor.
            refreshSpeed = New Duration()
            defaultDuration = New Duration(300, Kind.Seconds)
            StopCriteriaValue = 1
            stopCriteriaTime = New Duration()
            StopCriteriaTrials = 1
            timesegmentLength = New Duration()
            TimesegmentCount = 1
            UseQuickResponse = False
            UseQuickResponseV2 = False
            DoSampling = False
            UniformArrivals = False
            FlowSamplingMovements = Nothing
            Me.refreshSpeed = refreshSpeedIn
            Me.Seed = seedIn
            Me.criteriaType = criteriaTypeIn
            Me.StopCriteriaValue = stopCriteriaIn
            Me.stopCriteriaTime = stopCriteriaTimeIn
            Me.StopCriteriaTrials = StopCriteriaNumberOfTrialsIn
            Me.timesegmentLength = timesegmentLengthIn
            Me.TimesegmentCount = timesegmentCountIn
            Me.UseQuickResponse = UseQuickResponseIn
            Me.UseQuickResponseV2 = UseQuickResponseV2In
            Me.DoSampling = doSamplingIn
            ' The capture interval arrives as whole seconds; for example, 5 becomes a 5 s
            ' Duration.
            Me.captureInterval = New Duration(CDbl(averageAnimationCaptureIntervalIn), Kind.Seconds)
            Me.UniformArrivals = uniformArrivalsIn
            ' The list is copied into a HashSet, so duplicate names collapse into one entry and
            ' membership tests are fast; a Nothing list makes the HashSet constructor throw.
            Me.FlowSamplingMovements = New HashSet(Of String)(flowSamplingMovementsIn)
        End Sub
    End Class
End Namespace
