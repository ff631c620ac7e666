' Immutable result containers that carry a finished simulation run from the lane model to the
' analysis layer. SimulationResults holds one TrafficStreamResult per stream. Each of those pairs
' a per-timesegment stream aggregate (TimesegmentResult) with per-lane LaneResult entries keyed by
' string. Each lane holds one LaneQueueSeries per timesegment, whose AnimationSnapshot array
' carries queue state. ResultOptions freezes the SimulationOptions values that describe the run,
' together with the trial count and run time. Values are read once in the constructors into
' ReadOnly fields, and the queue-count dictionaries are copied so that later updates to the source
' statistics do not reach them.
Imports Control
Imports Cpdm.Units
Imports DelayMetrics
Imports FrameworkModelUnits.Flow
Imports LaneSimulation.Statistics
Imports LaneSimulationModel.Layout
Imports MeasureModel

Namespace App.Traffic.Analysis
    ''' <summary>
    ''' Top-level holder for one run; the constructor only stores its arguments, so the list stays
    ''' shared with the caller, who can still change it after construction.
    ''' </summary>
    Public Class SimulationResults
        Public ReadOnly Options As ResultOptions, Animation As EventLogView, TrafficStreamResults As List(Of TrafficStreamResult), SimulationMessage As String

        Public Sub New(ByVal trafficStreamResultsIn As List(Of TrafficStreamResult), ByVal optionsIn As ResultOptions, ByVal animationIn As EventLogView, ByVal simulationMessageIn As String)
            Options = optionsIn
            Animation = animationIn
            TrafficStreamResults = trafficStreamResultsIn
            SimulationMessage = simulationMessageIn
        End Sub
    End Class

    ''' <summary>
    ''' Results for one traffic stream: Timesegments holds the stream-wide aggregate per
    ''' timesegment, and LaneResults holds the per-lane series looked up by a string key.
    ''' </summary>
    Public Class TrafficStreamResult
        Public ReadOnly Name As String, LaneResults As IDictionary(Of String, LaneResult), Timesegments As TimesegmentResult()

        ''' <summary>
        ''' Takes a concrete Dictionary but exposes it only through IDictionary; the array and the
        ''' dictionary are stored as given, not copied.
        ''' </summary>
        Public Sub New(ByVal trafficStreamIn As String, ByVal timesegmentsIn As TimesegmentResult(), ByVal laneResultsIn As Dictionary(Of String, LaneResult))
            Name = trafficStreamIn
            Timesegments = timesegmentsIn
            LaneResults = laneResultsIn
        End Sub
    End Class

    Public Class LaneResult
        Public ReadOnly LaneId As String, Timesegments As LaneQueueSeries()
        Public Sub New(ByVal laneIdIn As String, ByVal timesegmentsIn As LaneQueueSeries())
            LaneId = laneIdIn
            Timesegments = timesegmentsIn
        End Sub
    End Class

    ''' <summary>
    ''' Snapshot of the run settings for reporting. Some fields are renamed on the way:
    ''' animationLength is filled from timesegmentLength and maxConvergeTime from stopCriteriaTime.
    ''' The criteriaType and the sampling and arrival flags of SimulationOptions are not carried
    ''' over.
    ''' </summary>
    Public Class ResultOptions
        Public ReadOnly refreshSpeed As Duration = New Duration(), animationLength As Duration = New Duration(), captureInterval As Duration = New Duration(), TimesegmentCount As Integer = 1, ModelRunTime As TimeSpan = New TimeSpan(), StopCriteriaValue As Double = 1, maxConvergeTime As Duration = New Duration(), StopCriteriaTrials As Integer = 1, Seed As Integer, TrialCount As Integer = -1
        ''' <summary>
        ''' TrialCount and ModelRunTime come from the caller rather than from the options; every
        ''' field is assigned here, so the initialiser values above are replaced on construction.
        ''' </summary>
        Public Sub New(ByVal options As SimulationOptions, ByVal trialCountIn As Integer, ByVal modelRunTimeIn As TimeSpan)
            refreshSpeed = options.refreshSpeed
            animationLength = options.timesegmentLength
            captureInterval = options.captureInterval
            TimesegmentCount = options.TimesegmentCount
            ModelRunTime = modelRunTimeIn
            StopCriteriaValue = options.StopCriteriaValue
            maxConvergeTime = options.stopCriteriaTime
            StopCriteriaTrials = options.StopCriteriaTrials
            Seed = options.Seed
            TrialCount = trialCountIn
        End Sub

    End Class

    ''' <summary>
    ''' Per-lane, per-timesegment queue data: two integer-to-integer endpoint dictionaries (PCU and
    ''' vehicles) plus an endpoint count, readable only through IPointCounts because the
    ''' implementing properties are Private.
    ''' </summary>
    Public Class LaneQueueSeries
        Implements IPointCounts
        Private ReadOnly laneQueueValuesEndpointPcu As Dictionary(Of Integer, Integer), laneQueueValuesEndpointVeh As Dictionary(Of Integer, Integer), laneQueueValuesCountsEndpoint As Integer
        Public ReadOnly Snapshots As AnimationSnapshot()

        Private ReadOnly Property PointsPcu As Dictionary(Of Integer, Integer) Implements IPointCounts.PointsPcu
            Get
                Return laneQueueValuesEndpointPcu
            End Get
        End Property

        Private ReadOnly Property PointsVeh As Dictionary(Of Integer, Integer) Implements IPointCounts.PointsVeh
            Get
                Return laneQueueValuesEndpointVeh
            End Get
        End Property

        Private ReadOnly Property PointCount As Integer Implements IPointCounts.PointCount
            Get
                Return laneQueueValuesCountsEndpoint
            End Get
        End Property

        Public Sub New(ByVal results As RollingLaneStatistics, ByVal animationSnapshotsIn As AnimationSnapshot(), ByVal options As SimulationOptions)
            ' New Dictionary(...)(source) copies the entries, so updates made to the rolling
            ' statistics after this series is built do not alter it.
            laneQueueValuesEndpointPcu = New Dictionary(Of Integer, Integer)(results.LaneQueueValuesEndpointPcu)
            laneQueueValuesEndpointVeh = New Dictionary(Of Integer, Integer)(results.LaneQueueValuesEndpointVeh)
            laneQueueValuesCountsEndpoint = results.LaneQueueValuesCountsEndpoint
            ' The snapshot array is stored as passed, not copied.
            Snapshots = animationSnapshotsIn
        End Sub
    End Class

    ''' <summary>
    ''' Carries the same IPointCounts data as LaneQueueSeries, but taken from a LaneQueueTracker,
    ''' with lqAnimation holding the tracker's RollingQueueAnimation value.
    ''' </summary>
    Public Class AnimationSnapshot
        Implements IPointCounts
        Public ReadOnly lqAnimation As QueueState
        Private ReadOnly laneQueueValuesEndpointPcu As Dictionary(Of Integer, Integer), laneQueueValuesEndpointVeh As Dictionary(Of Integer, Integer), laneQueueValuesCountsEndpoint As Integer

        Private ReadOnly Property PointsPcu As Dictionary(Of Integer, Integer) Implements IPointCounts.PointsPcu
            Get
                Return laneQueueValuesEndpointPcu
            End Get
        End Property

        Private ReadOnly Property PointsVeh As Dictionary(Of Integer, Integer) Implements IPointCounts.PointsVeh
            Get
                Return laneQueueValuesEndpointVeh
            End Get
        End Property

        Private ReadOnly Property PointCount As Integer Implements IPointCounts.PointCount
            Get
                Return laneQueueValuesCountsEndpoint
            End Get
        End Property

        Public Sub New(ByVal results As LaneQueueTracker)
            lqAnimation = results.RollingQueueAnimation
            ' Copied for the same reason as in LaneQueueSeries: each snapshot keeps the counts as
            ' they were when it was built, even if the tracker's dictionaries change later.
            laneQueueValuesEndpointPcu = New Dictionary(Of Integer, Integer)(results.LaneQueueValuesEndpointPcu)
            laneQueueValuesEndpointVeh = New Dictionary(Of Integer, Integer)(results.LaneQueueValuesEndpointVeh)
            laneQueueValuesCountsEndpoint = results.LaneQueueValuesCountsEndpoint
        End Sub
    End Class

    ''' <summary>
    ''' Queue, delay, flow and convergence figures for one timesegment, built either from one lane's
    ''' RollingLaneStatistics or by aggregating all lanes of a TrafficStream.
    ''' </summary>
    Public Class TimesegmentResult
        Public ReadOnly rollingQueue, rollingQueueEndOfRed, rollingQueueEndOfGreen, rollingQueueMax, rollingQueueMeanMax, rollingQueueMeanMaxEoTS As QueueState, maxStorage As Occupancy, rollingMeanDelayPerArrival As AverageDelayPerVeh, rollingMeanIntegratedQueueVeh As VehicleTotalDelay, RollingMeanIntegratedQueuePcu As PcuTotalDelay, RollingCapacity As UnitFlowPCU, rollingThroughput, rollingThroughputWithPause, rollingDemandFlow As FlowRate, rollingDepartures As Occupancy, RollingStops As Double, MaxConvergence As Double = 99999, Converged As Boolean
        ''' <summary>
        ''' Per-lane form, which copies the rolling values directly. It does not assign
        ''' rollingQueueMeanMax, rollingQueueMeanMaxEoTS or maxStorage, and MaxConvergence and
        ''' Converged keep their initial 99999 and False.
        ''' </summary>
        Public Sub New(ByVal results As RollingLaneStatistics, ByVal options As SimulationOptions)
            rollingQueue = results.RollingQueue
            rollingQueueEndOfRed = results.RollingQueueEndOfRed
            rollingQueueEndOfGreen = results.RollingQueueEndOfGreen
            rollingQueueMax = results.RollingQueueMax
            rollingMeanDelayPerArrival = results.RollingMeanDelayPerArr
            rollingMeanIntegratedQueueVeh = results.RollingMeanIntegratedQueueVeh
            RollingMeanIntegratedQueuePcu = results.RollingMeanIntegratedQueuePcu
            RollingCapacity = results.RollingCapacity
            rollingThroughput = results.RollingThroughput
            rollingThroughputWithPause = results.RollingThroughputWithPausing
            rollingDemandFlow = results.RollingDemandFlow
            rollingDepartures = results.RollingDepartures
            RollingStops = results.RollingStops
        End Sub

        ''' <summary>
        ''' Stream form: every accumulated field is first set to its zero so that the += steps below
        ''' start from nothing.
        ''' </summary>
        Public Sub New(ByVal ts As TrafficStream, ByVal timesegment As Integer, ByVal options As SimulationOptions)
            rollingQueue = QueueState.Zero
            rollingQueueEndOfRed = QueueState.Zero
            rollingQueueEndOfGreen = QueueState.Zero
            rollingQueueMax = QueueState.Zero
            rollingQueueMeanMax = QueueState.Zero
            maxStorage = Occupancy.Zero
            rollingQueueMeanMaxEoTS = QueueState.Zero
            rollingMeanDelayPerArrival = AverageDelayPerVeh.Zero
            rollingMeanIntegratedQueueVeh = VehicleTotalDelay.Zero
            RollingMeanIntegratedQueuePcu = New PcuTotalDelay(0, Kind.Seconds)
            RollingCapacity = UnitFlowPCU.Zero
            rollingThroughput = FlowRate.Zero
            rollingThroughputWithPause = FlowRate.Zero
            rollingDemandFlow = FlowRate.Zero
            rollingDepartures = Occupancy.Zero
            RollingStops = 0

            ' Convergence starts at 0 and the flag at True, so the loop can keep the largest
            ' absolute lane value and clear the flag if any lane has not converged; for example,
            ' lanes at -0.3 and 0.2 give MaxConvergence 0.3.
            Dim currentConvergence As Double = 0
            Dim hasConverged As Boolean = True
            ' Each lane's Timesegments must contain the index timesegment.
            For Each tsLane As Lane In ts.Lanes
                Dim tiinfo As RollingLaneStatistics = tsLane.Timesegments(timesegment)
                rollingQueue += tiinfo.RollingQueue
                rollingQueueEndOfRed += tiinfo.RollingQueueEndOfRed
                rollingQueueEndOfGreen += tiinfo.RollingQueueEndOfGreen
                rollingQueueMax += tiinfo.RollingQueueMax
                rollingQueueMeanMax += tiinfo.RollingQueueMeanMax
                maxStorage += tiinfo.MaxQueueStorage
                rollingQueueMeanMaxEoTS += tiinfo.RollingQueueMeanMaxEoTS
                RollingCapacity += tiinfo.RollingCapacity
                rollingThroughput += tiinfo.RollingThroughput
                rollingThroughputWithPause += tiinfo.RollingThroughputWithPausing
                rollingDemandFlow += tiinfo.RollingDemandFlow
                rollingDepartures += tiinfo.RollingDepartures
                RollingStops += tiinfo.RollingStops

                If Math.Abs(tiinfo.CurrentConvergence) > currentConvergence Then currentConvergence = Math.Abs(tiinfo.CurrentConvergence)
                If Not tiinfo.Converged Then hasConverged = False
            Next

            ' The two mean-max values are averaged over lanes rather than summed: two lanes with 4
            ' and 6 give 10 / 2 = 5. Every other total stays a sum across lanes.
            rollingQueueMeanMax /= ts.Lanes.Count
            rollingQueueMeanMaxEoTS /= ts.Lanes.Count

            ' Delay values are not summed from lanes but taken from the stream's own statistics
            ' for the same timesegment, replacing the zeros set above.
            rollingMeanDelayPerArrival = ts.Timesegments(timesegment).RollingMeanDelayPerArr
            rollingMeanIntegratedQueueVeh = ts.Timesegments(timesegment).RollingMeanIntegratedQueueVeh
            RollingMeanIntegratedQueuePcu = ts.Timesegments(timesegment).RollingMeanIntegratedQueuePcu

            Me.MaxConvergence = currentConvergence
            Me.Converged = hasConverged
        End Sub
    End Class
End Namespace
