' Models one traffic stream as a set of lanes. The per-step departure, arrival, flow, occupancy
' and delay work is passed to each lane, and queue delay is summed per time segment. The stream
' also holds its movements, looked up by destination name, its OD paths, and cruise times per
' source stream. BuildPathsByMovement matches paths to movements. ComputeControlledFlows then uses
' those matches and cached downstream lane counts to spread this stream's departing flow onto
' downstream lanes by path, so movements, lanes and paths must be complete before its first call.
' PrepareTimeSegments must run with createSegments True before AccumulateDelays.
Option Explicit On
Option Strict On
Imports Control
Imports LaneSimulationModel.Vehicles
Imports LaneSimulation.Context
Imports LaneSimulation.Statistics
Imports DelayMetrics
Imports DelayCalculation
Imports Cpdm.Units

Namespace LaneSimulationModel.Layout
Public Class TrafficStream
    Public Name As String

    Public Lanes As List(Of Lane) = New List(Of Lane)

    ''' <summary>
    ''' the movements controlled by this stream
    ''' </summary>
    Public Movements As List(Of TrafficStreamPair) = New List(Of TrafficStreamPair)

    Public LaneGroup As List(Of Lane)

    Public Flow As FrameworkModelUnits.Flow.UnitFlowPCU

    Public PathType As PathKind

    Public Profiles As List(Of StreamConflict)

    Public OwningNetwork As Network


    ''' <summary>
    ''' Cruise time returned for any source without its own entry; it is set through the indexer
    ''' using this stream's own Name.
    ''' </summary>
    Private _cruiseTimeSecondsBase As Double

    Private _cruiseTimeSecondsBySource As New Dictionary(Of String, Double)

    ''' <summary>
    ''' Keyed by destination stream name; AddMovement keeps the first movement for each destination.
    ''' </summary>
    Private _cruiseTimeBySource As New Dictionary(Of String, TrafficStreamPair)

    ''' <summary>
    ''' Handed out by ControlledStreams and filled by callers; nothing here adds to it.
    ''' </summary>
    Private _arrivingStreams As New List(Of TrafficStream)

    Private _paths As New HashSet(Of OdMatrixPath)

    Private _pathsByMovement As Dictionary(Of TrafficStreamPair, List(Of OdMatrixPath))

    ''' <summary>
    ''' Summed maximum flow per movement, zeroed and refilled on each ComputeControlledFlows call.
    ''' </summary>
    Private _unitFlowPCUByMovement As Dictionary(Of TrafficStreamPair, FrameworkModelUnits.Flow.UnitFlowPCU)

    Private _downstreamLanes As HashSet(Of Lane)

    ''' <summary>
    ''' For each path through this stream, how many of the collected downstream lanes belong to each
    ''' stream that also carries that path.
    ''' </summary>
    Private _laneCountsByPath As Dictionary(Of OdMatrixPath, Dictionary(Of TrafficStream, Integer))

    Public IsSignalised As Boolean

    Public IsMonitored As Boolean

    Public IsLocked As Boolean

    Public Parameters As OdMatrixLocation

    Private _timesegments() As DelayQueueMetrics

    ''' <summary>
    ''' Running delay total for the current step, restarted from VehiclePcuDelay.Unit() after each
    ''' AccumulateDelays.
    ''' </summary>
    Private _timesegmentDelayUpToDate As VehiclePcuDelay

    Public Sub New()


    End Sub

    Default Public Property CruiseTimeSecondsBySource(sourceName As String) As Double
        Get
            ' Unknown sources fall back to the base value. A set using this stream's own Name
            ' writes the base value, never a dictionary entry.
            If Not _cruiseTimeSecondsBySource.ContainsKey(sourceName) Then
                Return _cruiseTimeSecondsBase
            Else
                Return _cruiseTimeSecondsBySource(sourceName)
            End If
        End Get
        Set(value As Double)
            If sourceName = Name Then
                _cruiseTimeSecondsBase = value
            Else
                _cruiseTimeSecondsBySource(sourceName) = value
            End If
        End Set
    End Property

    Public ReadOnly Property ControlledStreams As List(Of TrafficStream)
        Get
            Return _arrivingStreams
        End Get
    End Property
    Public ReadOnly Property Paths() As HashSet(Of OdMatrixPath)
        Get
            Return _paths
        End Get
    End Property

    Public ReadOnly Property PathsByMovement() As Dictionary(Of TrafficStreamPair, List(Of OdMatrixPath))
        Get
            Return _pathsByMovement
        End Get
    End Property

    Public ReadOnly Property Timesegments() As DelayQueueMetrics()
        Get
            Return _timesegments
        End Get
    End Property

    Public Property TimesegmentDelay As VehiclePcuDelay
        Get
            Return _timesegmentDelayUpToDate
        End Get

        Set(value As VehiclePcuDelay)
            _timesegmentDelayUpToDate = value
        End Set
    End Property

    Public Sub PrepareTimeSegments(modelData As SimulationContext, createSegments As Boolean)
        For Each lnk As Lane In Lanes
            ' Each lane is initialised first, with the same createSegments flag.
            lnk.Initialize(modelData, createSegments)
        Next

        _timesegmentDelayUpToDate = VehiclePcuDelay.Unit()
        If createSegments Then
            ' ReDim(n) gives n+1 slots, so indices run 0 to TimesegmentCount. AccumulateDelays
            ' needs this, so createSegments must have been True.
            ReDim _timesegments(modelData.Options.TimesegmentCount)

            For segmentIndex As Integer = 0 To modelData.Options.TimesegmentCount
                _timesegments(segmentIndex) = New DelayQueueMetrics(modelData.Options)
            Next
        End If
    End Sub

    Public Sub ProcessDepartures(modelData As SimulationContext, timeData As SimulationStep)
        For Each lnk In Lanes
            lnk.StartQueueUpdate(modelData, timeData)
        Next
    End Sub


    Public Sub ProcessArrivals(modelData As SimulationContext, time_int As SimulationStep)
        For Each lnk In Lanes
            lnk.EndQueueUpdate(modelData, time_int)
        Next
    End Sub

    Public Sub AccumulateDelays(modelData As SimulationContext, time_int As SimulationStep)
        For Each lnk In Lanes
            ' Lane statistics are recorded before the queued vehicles' delay adjustments are added
            ' to the running total.
            lnk.RecordTimestepStats(modelData, time_int)
        Next

        Dim timesegment = Timesegments(time_int.TimeSegment)

        For Each lnk In Lanes
            For Each activeItem As Vehicle In lnk.Queue
                _timesegmentDelayUpToDate = _timesegmentDelayUpToDate + DelayUpdater.GetStreamDelayAdjustment(modelData, time_int, activeItem)
            Next

        Next
        ' The step's total goes into the segment for this trial, then the total restarts for the
        ' next step.
        timesegment.AddIntegratedQueue(_timesegmentDelayUpToDate.veh, _timesegmentDelayUpToDate.pcu, time_int.Trial)
        _timesegmentDelayUpToDate = VehiclePcuDelay.Unit()
    End Sub

    Public Sub UpdateFlows(modelData As SimulationContext, time_int As SimulationStep, tick As Integer)
        'Timestep every simulation tick

        For Each lnk In Lanes
            lnk.UpdateTimesegment(modelData, time_int, tick)
        Next

    End Sub

    Public Sub UpdateOccupancy(modelData As SimulationContext, timeData As SimulationStep)
        For Each lnk In Lanes
            lnk.UpdateQueuedVehicles(modelData, timeData)
        Next
    End Sub

    Public Function GetDepartingFlow(Optional controlledStream As TrafficStream = Nothing) As FlowRate
        Dim movementLookup As TrafficStreamPair = Nothing

        ' A controlled stream selects the movement whose destination has its name. If there is no
        ' stream or no such movement, the flows of all movements are summed over every lane.
        If controlledStream IsNot Nothing Then movementLookup = Me.MovementLookup(controlledStream.Name)

        Dim smw As FlowRate = FlowRate.Zero

        For Each lnk In Lanes
            If movementLookup IsNot Nothing Then
                smw = FlowRate.Add(smw, lnk.DepartingVehsWindowForControllingFlow.Flow(movementLookup, Nothing))
            Else
                For Each movement As TrafficStreamPair In Movements
                    smw = FlowRate.Add(smw, lnk.DepartingVehsWindowForControllingFlow.Flow(movement, Nothing))
                Next
            End If
        Next

        Return smw
    End Function


    ''' <summary>
    ''' Add a movement to the stream
    ''' </summary>
    Public Sub AddMovement(class_ As TrafficStreamPair)
        Movements.Add(class_)
        ' Movements with no destination are listed but cannot be found through MovementLookup.
        If class_.Destination IsNot Nothing Then
            If Not _cruiseTimeBySource.ContainsKey(class_.Destination.Name) Then _cruiseTimeBySource.Add(class_.Destination.Name, class_)
        End If
    End Sub

    Public ReadOnly Property MovementLookup(destinationName As String) As TrafficStreamPair
        Get
            ' Unknown destination names give Nothing, which GetDepartingFlow treats as all
            ' movements.
            If _cruiseTimeBySource.ContainsKey(destinationName) Then
                Return _cruiseTimeBySource(destinationName)
            End If
            Return Nothing
        End Get
    End Property

    Public Sub ComputeControlledFlows(timeData As SimulationStep)

        'create lists storing all movements with the same path and the same source stream
        If _unitFlowPCUByMovement Is Nothing Then
            _unitFlowPCUByMovement = New Dictionary(Of TrafficStreamPair, FrameworkModelUnits.Flow.UnitFlowPCU)
            _downstreamLanes = New HashSet(Of Lane)
            _laneCountsByPath = New Dictionary(Of OdMatrixPath, Dictionary(Of TrafficStream, Integer))

            'for each movement create a dictionary entry
            For Each movement As TrafficStreamPair In Movements
                _unitFlowPCUByMovement.Add(movement, FrameworkModelUnits.Flow.UnitFlowPCU.Zero)
            Next

            'collect the downstream lanes of all lanes
            For Each l In Lanes
                For Each nextLane In l.DownstreamLanes
                    ' A lane fed by several of this stream's lanes is kept once, so it is counted
                    ' once per path below.
                    If Not _downstreamLanes.Contains(nextLane) Then _downstreamLanes.Add(nextLane)
                Next
            Next

            For Each p In _paths
                _laneCountsByPath.Add(p, New Dictionary(Of TrafficStream, Integer))
            Next

            'count for each path how many downstream lanes each stream has
            For Each lnk In _downstreamLanes
                ' Only paths this stream carries are counted, each under the downstream lane's own
                ' stream.
                For Each p In lnk.ParentStream.Paths
                    If _paths.Contains(p) Then
                        If Not _laneCountsByPath(p).ContainsKey(lnk.ParentStream) Then _laneCountsByPath(p).Add(lnk.ParentStream, 0)
                        _laneCountsByPath(p)(lnk.ParentStream) += 1
                    End If
                Next
            Next
        End If

        'reset all unit flows to zero
        For Each m As TrafficStreamPair In Movements
            _unitFlowPCUByMovement(m) = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
        Next

        'add up the unit flow departing lanes of each movement
        Dim blnNoIndividualFlows As Boolean = True
        For Each l As Lane In Lanes
            ' Lanes with no window or a paused window add nothing. If every lane is like that, the
            ' downstream path flows keep whatever an earlier call set.
            If l.DepartingVehsWindowForControllingFlow IsNot Nothing AndAlso Not l.DepartingVehsWindowForControllingFlow.Paused Then
                For Each m As TrafficStreamPair In l.MaxFlowByMovement.Keys
                    ' Every movement key in a lane's MaxFlowByMovement must be one of this
                    ' stream's movements from the first call, or the read fails.
                    _unitFlowPCUByMovement(m) = FrameworkModelUnits.Flow.UnitFlowPCU.Add(_unitFlowPCUByMovement(m), l.MaxFlowByMovement(m))

                Next
                blnNoIndividualFlows = False
            End If
        Next

        'give the downstream lanes the flow for each path/stream combination
        If Not blnNoIndividualFlows Then
            For Each lnk In _downstreamLanes
                'for each movement
                For Each m As TrafficStreamPair In Movements
                    ' Needs BuildPathsByMovement to have run. The lane count lookup always finds
                    ' an entry, because each downstream lane whose stream carries p was counted
                    ' for p.
                    For Each p In PathsByMovement(m)
                        ' The movement's flow is shared over that stream's lane count: 0.4 with 2
                        ' lanes of B sets 0.2 on each of B's downstream lanes.
                        If lnk.ParentStream.Paths.Contains(p) Then CType(lnk.DepartingVehsWindowForControllingFlow, VehicleWindow).SetPathFlow(FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(_unitFlowPCUByMovement(m), 1.0 / _laneCountsByPath(p)(lnk.ParentStream)), p)
                    Next
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each movement store all paths that pass through this stream and then, if the movement has a destination, through that stream
    ''' </summary>
    Public Sub BuildPathsByMovement()
        ' Rebuilt from scratch on every call, so it reflects the current Movements and paths.
        _pathsByMovement = New Dictionary(Of TrafficStreamPair, List(Of OdMatrixPath))
        For Each m As TrafficStreamPair In Movements
            _pathsByMovement.Add(m, New List(Of OdMatrixPath))
            For Each p In _paths
                For pStrmLane As Integer = 0 To p.Streams.Count - 1
                    ' Every position is scanned: with path A→B→C, this stream B and destination C,
                    ' the path matches; destination D does not, nor does B as the path's last
                    ' stream.
                    If p.Streams(pStrmLane).Equals(Me) Then
                        If m.Destination Is Nothing Then
                            _pathsByMovement(m).Add(p)
                        Else
                            If pStrmLane < p.Streams.Count - 1 AndAlso m.Destination.Equals(p.Streams(pStrmLane + 1)) Then
                                _pathsByMovement(m).Add(p)
                            End If
                        End If
                    End If
                Next
            Next
        Next
    End Sub

End Class
End Namespace
