' Models a give-way approach as a cell-transmission link whose lanes, each a CtmStoplineState,
' carry traffic as timed packets through a chain of cells, with one NodeSet of summed cell
' occupancies kept per timestep. Simulate caps outflow by the go flow and the last cell's queue
' and shares it over lanes through ComputeFlow. TransferCellFlow, ApplyCellFlowsForward and
' AllocateQueuedInflow move packet traffic, and UpdateOutFlow sums the lanes back into
' CurrentState. ComputeLinkFlow blends capacities reduced by opposing conflicts, CheckConvergence
' and ScaleCellFlows test and adjust warm-up, and SetRecording builds a CtmResult. Lane loops need
' InitializeRun first, and state reads need UpdateLinkTimesteps first.
Imports App.CellTransmission
Imports App.NetworkSimulation
Imports App.Stoplines
Imports Cpdm.Sources
Imports Cpdm.Stoplines
Imports Cpdm.Units
Imports FeatureToggles
Imports LaneOccupancy
Imports MeasureModel
Imports NetworkModel

Namespace GivewayCtm
Public Class GivewayCtmLink
    Inherits Cpdm.Stoplines.Approach
#Region "Fields"

    ''' <summary>
    ''' Holds the same lanes as the base links, cast to CtmStoplineState. It stays Nothing until
    ''' InitializeRun fills it, and every per-lane loop in this class reads it, including through
    ''' the LinksCtm view.
    ''' </summary>
    Protected CtmLinkList As List(Of CtmStoplineState)
#End Region ' Fields

#Region "Properties"

#Region "Public Properties"

    ''' <summary>
    ''' Holds one NodeSet per timestep, each with one CellOccupancy per travel segment. The
    ''' constructor stores each object in both this array and the base Timesteps array, so writes
    ''' through either name reach the same state.
    ''' </summary>
    Public TimestepStates() As NodeSet
    ''' <summary>
    ''' UpdateLinkTimesteps picks both of these from TimestepStates. Cell capacities and the queue
    ''' flow in Simulate read occupancy from PreviousState and maximum occupancy from CurrentState.
    ''' </summary>
    Public PreviousState As NodeSet
    Public CurrentState As NodeSet

#End Region ' Public Properties

#Region "Properties"

    ''' <summary>
    ''' Starts True and is cleared only by CheckOversaturation, on an entry link whose smallest
    ''' queue is too short for its excess flow. ScaleCellFlows reads it to pick its branch.
    ''' </summary>
    Public ReadOnly Property LinkIsOversaturated() As Boolean
        Get
            Return _linkIsOversaturated
        End Get
    End Property

    ''' <summary>
    ''' Returns the list itself, so callers see the lanes in the same order that the lane loops here
    ''' use.
    ''' </summary>
    Public ReadOnly Property LinksCtm() As ICollection(Of CtmStoplineState)
        Get
            Return CtmLinkList
        End Get
    End Property

#End Region ' Properties

#End Region ' Properties


#Region "Constructors"

    Public Sub New(ByVal networkIn As NetworkSimulator, ByVal inputDataIn As CtmLink)
        MyBase.New(networkIn, inputDataIn)

        ' Both arrays are sized to the run's step count, and the loop below fills them with the
        ' same objects.
        ReDim Timesteps(_network.InputData.TimeSteps - 1)
        ReDim TimestepStates(_network.InputData.TimeSteps - 1)
        Dim index As Integer

        For index = 0 To _network.InputData.TimeSteps - 1
            TimestepStates(index) = New NodeSet(InputData.Timesteps(index))
            Timesteps(index) = TimestepStates(index)
        Next

        ' The distributor gets ComputeEntryCapacity as its callback, so the entry capacity it sees
        ' is cell 0's demand, worked out from whatever PreviousState holds when it calls.
        Me.State = New FlowDistributor(networkIn, Me, AddressOf ComputeEntryCapacity)

        For Each link As StoplineBase In _approachLinks
            link.Initialize()
        Next


        ' Every cell but the last gets maximum _segmentStorage and the last gets _totalSegmentStorage; a one-cell
        ' link has only _totalSegmentStorage.
        For index = 0 To _network.InputData.TimeSteps - 1
            ' ReDim replaces whatever Nodes array the NodeSet constructor made with a fresh array
            ' of _travelSegments entries, all of which are filled below.
            ReDim TimestepStates(index).Nodes(InputData.CtmParameters._travelSegments - 1)
            For cell As Integer = 0 To InputData.CtmParameters._travelSegments - 1
                TimestepStates(index).Nodes(cell) = New CellOccupancy
                If cell < InputData.CtmParameters._travelSegments - 1 Then
                    TimestepStates(index).Nodes(cell).SetMaxOccupancy(InputData.CtmParameters._segmentStorage)
                Else
                    TimestepStates(index).Nodes(cell).SetMaxOccupancy(InputData.CtmParameters._totalSegmentStorage)
                End If
            Next
        Next
    End Sub

#End Region ' Constructors

#Region "Methods"

#Region "Public Methods"

    Public Overrides Sub InitializeRun()

        MyBase.InitializeRun()

        ' The base setup runs first, and the lane list is then rebuilt from links on every run.
        ' DirectCast throws InvalidCastException if a link is not a CtmStoplineState.
        CtmLinkList = New List(Of CtmStoplineState)

        For Each link As StoplineBase In links
            CtmLinkList.Add(DirectCast(link, CtmStoplineState))
        Next

    End Sub

    Public Overrides Sub UpdateLinkTimesteps()
        MyBase.UpdateLinkTimesteps()
        ' Both indices come from Clock, so the pair moves with simulation time. Because the
        ' NodeSets are shared with Timesteps, cell writes through CurrentState land in that step's
        ' slot.
        Me.PreviousState = TimestepStates(Clock.PreviousTimestep)
        Me.CurrentState = TimestepStates(Clock.CurrentTimestep)
    End Sub

    ''' <summary>
    ''' Upstream-fed links only; entry links always count as stable. Compares the summed per-lane
    ''' _outFlow average with the link's average FlowSum and fails when it is more than 1% higher:
    ''' 0.506 against 0.5 gives 1.012 and fails.
    ''' </summary>
    Public Function IsFlowStable() As Boolean

        If Not InputData.HasUpstreams Then
            Return True
        End If

        Dim timestepCount As Integer = _network.InputData.TimeSteps

        Dim averageFlow As Double = 0

        For index As Integer = 0 To timestepCount - 1
            averageFlow += Me.Timesteps(index).FlowSum
        Next
        averageFlow /= timestepCount
        ' The 1/3600 floor keeps the later division from being by zero. The lane average below is
        ' floored the same way.
        If averageFlow < 1 / 3600 Then averageFlow = 1 / 3600

        Dim averageStateFlow As Double = 0


        ' Lane flows are summed over every lane but divided only by the step count, which gives
        ' the lanes' total mean flow to set against the link's mean FlowSum.
        For Each lane As CtmStoplineState In CtmLinkList

            For timestep As Integer = 0 To timestepCount - 1


                averageStateFlow += lane._stoplineStates(timestep)._outFlow


            Next
        Next
        averageStateFlow /= timestepCount
        If averageStateFlow < 1 / 3600 Then averageStateFlow = 1 / 3600

        Dim ratio As Double = averageStateFlow / averageFlow

        If averageStateFlow = 0 Then ratio = 0
        If averageFlow = 0 Then ratio = 999999

        If ratio > 1.01 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Applies to entry links only; links with upstreams return True and keep their flag. The flag
    ''' is first reset to True. It is cleared only when the lanes' mean _outFlow exceeds the link's
    ''' mean FlowSum and the smallest summed queue over the cycle is below the queue that this
    ''' excess would build by that step.
    ''' </summary>
    Public Function CheckOversaturation() As Boolean
        If InputData.HasUpstreams Then Return True

        _linkIsOversaturated = True

        Dim timestepCount As Integer = _network.InputData.TimeSteps

        Dim averageFlow As Double = 0

        For index As Integer = 0 To timestepCount - 1
            averageFlow += Me.Timesteps(index).FlowSum
        Next
        averageFlow /= timestepCount
        If averageFlow < 1 / 3600 Then averageFlow = 1 / 3600

        Dim averageStateFlow As Double = 0

        For Each lane As CtmStoplineState In CtmLinkList

            For timestep As Integer = 0 To timestepCount - 1


                averageStateFlow += lane._stoplineStates(timestep)._outFlow

            Next

        Next
        averageStateFlow /= timestepCount
        If averageStateFlow < 1 / 3600 Then averageStateFlow = 1 / 3600

        Dim ratio As Double = averageStateFlow / averageFlow

        If averageStateFlow = 0 Then ratio = 0
        If averageFlow = 0 Then ratio = 999999

        If ratio > 1 Then

            ' 99999 is the starting value for the search. The strict comparison keeps the earliest
            ' step when several steps share the minimum.
            Dim minimumQueue As Double = 99999
            Dim firstTimestep As Integer = 0

            For timestep As Integer = 0 To timestepCount - 1

                Dim queue As Double = 0


                For Each lane As CtmStoplineState In CtmLinkList
                    queue = queue + lane._cellStates(timestep)._totalQueue + lane._cellStates(timestep)._cumulativeFlow
                Next
                If minimumQueue > queue Then
                    minimumQueue = queue
                    ' Stored as a one-based step count, so a minimum at index 4 means five steps
                    ' of growth.
                    firstTimestep = timestep + 1
                End If
            Next

            ' Example: a lane mean of 0.5, a link mean of 0.4, 2 s steps and a minimum at index 4
            ' give 5 × 0.1 × 2 = 1.0. A minimum queue of 0.8 is below that, so the link is marked
            ' not oversaturated.
            Dim requiredQueue As Double = firstTimestep * (averageStateFlow - averageFlow) * _network.InputData.TimestepLength.second

            If minimumQueue < requiredQueue Then
                _linkIsOversaturated = False
                Return False
            End If
        End If


        Return True

    End Function

    Private _linkIsOversaturated As Boolean = True


    ''' <summary>
    ''' Returns True only when every cell of every timestep differs by at most 1e-6 between
    ''' ResultPreviousCycleOccupancy and ResultOccupancy. The loop does not stop at the first
    ''' difference, but the result is the same.
    ''' </summary>
    Public Function IsOccupancyConverged() As Boolean

        Dim timestepCount As Integer = _network.InputData.TimeSteps
        Dim converged As Boolean = True

        For timestep As Integer = 0 To timestepCount - 1
            For cell As Integer = 0 To InputData.CtmParameters._travelSegments - 1
                If Math.Abs(TimestepStates(timestep).Nodes(cell).ResultPreviousCycleOccupancy - Me.TimestepStates(timestep).Nodes(cell).ResultOccupancy) > 0.000001 Then
                    converged = False
                End If
            Next
        Next

        Return converged

    End Function

    Public Overrides Sub CheckConvergence(ByVal convergenceGap As Double)

        ' The base check runs first and sets _warmedUp; the tests below can only clear it, never
        ' set it.
        MyBase.CheckConvergence(convergenceGap)

        ' With this feature on, occupancy convergence is required whatever the gap value.
        If FeatureFlags.EnableFeature5 = True Then
            If Me._warmedUp = True Then


                If Not Me.IsOccupancyConverged() Then
                    Me._warmedUp = False
                End If
            End If
        End If

        ' At a zero gap, the flow stability test stands in for the occupancy test when the feature
        ' is off. The oversaturation test runs in both cases.
        If convergenceGap = 0 Then


            If FeatureFlags.EnableFeature5 = False Then
                If Me._warmedUp = True Then
                    If Not Me.IsFlowStable() Then
                        Me._warmedUp = False
                    End If

                End If

            End If

            If Me._warmedUp = True Then


                ' CheckOversaturation is reached only while _warmedUp is still True, so
                ' LinkIsOversaturated is refreshed only then.
                If Not Me.CheckOversaturation() Then
                    Me._warmedUp = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entry links only. Splits each lane's total queue, _totalQueue plus _cumulativeFlow, between the two
    ''' fields so that the queue that steady excess demand would have built so far is kept in
    ''' _totalQueue where possible.
    ''' </summary>
    Public Sub ScaleCellFlows(ByVal cycleNumber As Integer)


        If Not InputData.HasUpstreams Then

            Dim timestepCount As Integer = _network.InputData.TimeSteps

            Dim averageFlow As Double = 0

            For timestep As Integer = 0 To timestepCount - 1
                averageFlow += Timesteps(timestep).FlowSum
            Next
            ' Unlike IsFlowStable, no floor is applied here, so either average can be zero.
            averageFlow /= timestepCount

            Dim averageStateFlow As Double = 0


            For Each lane As CtmStoplineState In CtmLinkList

                For timestep As Integer = 0 To timestepCount - 1


                    averageStateFlow += lane._stoplineStates(timestep)._outFlow


                Next
            Next
            averageStateFlow /= timestepCount

            Dim ratio As Double = averageStateFlow / averageFlow

            ' The order of these checks matters. Both averages zero gives 0, and a zero link flow
            ' with a nonzero lane flow gives 999999 in place of the infinite quotient.
            If averageStateFlow = 0 Then
                ratio = 0
            ElseIf averageFlow = 0 Then
                ratio = 999999
            End If



            Dim queue As Double = 0


            ' With a ratio of 999999 (demand but no link flow) this branch is taken only when
            ' LinkIsOversaturated is False. Here _cumulativeFlow is added into _totalQueue; _cumulativeFlow itself
            ' keeps its value.
            If ratio < 1 Or Not LinkIsOversaturated Then

                For Each lane As CtmStoplineState In CtmLinkList
                    For timestep As Integer = 0 To timestepCount - 1
                        queue = lane._cellStates(timestep)._totalQueue + lane._cellStates(timestep)._cumulativeFlow
                        lane._cellStates(timestep)._totalQueue = queue
                    Next
                Next

            Else

                Dim totals() As Double
                ReDim totals(timestepCount - 1)
                Dim excess() As Double
                ReDim excess(timestepCount - 1)

                Dim requiredQueue As Double = 0
                Dim minimumExcess As Double = 0
                Dim currentExcess As Double = 0

                For timestep As Integer = 0 To timestepCount - 1
                    ' Counts the steps elapsed since the start of the run, including earlier
                    ' cycles, and multiplies by the excess flow. Example: cycle 2 with 10 steps,
                    ' at index 3, is 14 steps; an excess of 0.05 with 2 s steps gives a required
                    ' queue of 1.4.
                    Dim growth As Double = ((cycleNumber - 1) * _network.InputData.TimeSteps + timestep + 1) * (averageStateFlow - averageFlow)
                    requiredQueue = growth * _network.InputData.TimestepLength.second

                    queue = 0
                    For Each lane As CtmStoplineState In CtmLinkList
                        queue += lane._cellStates(timestep)._totalQueue + lane._cellStates(timestep)._cumulativeFlow
                    Next

                    ' This is negative when the link holds less than the required queue at this
                    ' step.
                    currentExcess = queue - requiredQueue

                    totals(timestep) = queue
                    excess(timestep) = currentExcess
                    ' minimumExcess starts at 0, so it records only negative values.
                    If minimumExcess > currentExcess Then
                        minimumExcess = currentExcess
                    End If

                Next

                ' Shifts every excess up by the worst shortfall so that the smallest becomes zero.
                ' Example: excesses of 2, -1 and 0.5 become 3, 0 and 1.5.
                If minimumExcess < 0 Then
                    For timestep As Integer = 0 To timestepCount - 1
                        excess(timestep) -= minimumExcess
                    Next
                End If

                Dim queuedPart As Double = 0
                Dim remainder As Double = 0


                For Each lane As CtmStoplineState In CtmLinkList
                    For timestep As Integer = 0 To timestepCount - 1
                        queue = lane._cellStates(timestep)._totalQueue + lane._cellStates(timestep)._cumulativeFlow

                        If totals(timestep) > 0 Then
                            ' Each lane's part is its share of the link total. Example: lane
                            ' totals 3 and 1 with an excess of 2 give _totalQueue of 1.5 and 0.5 and
                            ' _cumulativeFlow of 1.5 and 0.5.
                            queuedPart = excess(timestep) * queue / totals(timestep)
                        Else
                            ' When the link total is zero, the lane's whole amount stays in
                            ' _cumulativeFlow.
                            queuedPart = 0
                        End If

                        ' Each lane's _totalQueue plus _cumulativeFlow keeps its old sum; only the
                        ' split between the two changes.
                        remainder = queue - queuedPart

                        lane._cellStates(timestep)._totalQueue = queuedPart
                        lane._cellStates(timestep)._cumulativeFlow = remainder

                    Next

                Next


            End If

        End If

    End Sub
    ''' <summary>
    ''' Works in rates per second. The last cell's previous occupancy divided by the step length is
    ''' what could leave, capped by the go flow. Example: an occupancy of 6 with 2 s steps gives 3,
    ''' and a go flow of 2.5 makes the outflow 2.5.
    ''' </summary>
    Public Overrides Sub Simulate()

        Dim goFlow As Double = Me.CurrentFlow.ResultGoFlow

        Dim queueFlow As Double = Me.PreviousState.Nodes(InputData.CtmParameters._travelSegments - 1).ResultOccupancy / _network.InputData.TimestepLength.second

        Dim outFlow As Double
        If queueFlow <= goFlow Then
            outFlow = queueFlow
        Else
            outFlow = goFlow
        End If

        If outFlow > 0 Then
            ' A single lane takes the whole outflow. With several lanes, ComputeFlow in mode 0
            ' shares it out by releasing each lane's oldest last-cell packets first.
            If Me.links.Count = 1 Then
                Me.links(0)._currentState.SetPotentialOutFlow(outFlow)
            Else

                Dim targets As OutflowTargets = ComputeFlow(outFlow, 0, Nothing)


                Dim targetFlows As Dictionary(Of StoplineBase, Double) = targets.TargetFlows

                ' targetFlows is keyed by the lanes in CtmLinkList, so each link here must be
                ' among them or the lookup throws KeyNotFoundException.
                For Each link As StoplineBase In _approachLinks
                    link._currentState.SetPotentialOutFlow(targetFlows(link))
                Next
            End If

        Else
            For Each link As StoplineBase In _approachLinks
                link._currentState.SetPotentialOutFlow(0)
            Next
        End If


        ' The link's own potential is the capped total, set after the lanes.
        Me.CurrentFlow.SetPotentialOutFlow(outFlow)


    End Sub


    ''' <summary>
    ''' Callback for the FlowDistributor built in the constructor. Entry links report 0; other links
    ''' report cell 0's demand, an amount per step taken from ComputeCellDemand.
    ''' </summary>
    Private Function ComputeEntryCapacity() As Double
        If Not InputData.HasUpstreams Then Return 0

        Return ComputeCellDemand(0)

    End Function
    ''' <summary>
    ''' Returns an amount per step, not per second. Above the _vehicleOccupancy occupancy it is the free
    ''' space in the cell times _delayFactor, never negative; otherwise it is the saturation flow times
    ''' the step length. Example: maximum 10, occupancy 7 and _delayFactor 0.5 give 1.5.
    ''' </summary>
    Public Function ComputeCellDemand(ByVal cell As Integer) As Double

        Dim capacity As Double

        ' The constructor sets the same maximum for a cell in every timestep, so taking the
        ' maximum from CurrentState and the occupancy from PreviousState refer to the same cell
        ' limit.
        Dim occupancy As Double = Me.PreviousState.Nodes(cell).ResultOccupancy

        If occupancy > InputData.CtmParameters._vehicleOccupancy.value Then
            capacity = CurrentState.Nodes(cell).MaxOccupancy - occupancy

            ' A single cell is also the last cell, so its own maximum is _totalSegmentStorage; with flares
            ' the _segmentStorage maximum is used instead.
            If cell = 0 And InputData.CtmParameters._travelSegments = 1 And _inputData._flares.Count > 0 Then
                capacity = InputData.CtmParameters._segmentStorage.value - occupancy
            End If

            If capacity < 0 Then capacity = 0

            capacity *= InputData.CtmParameters._delayFactor

        Else

            ' Example: a saturation flow of 0.5 per second with 2 s steps allows 1.0 per step.
            capacity = Me.InputData._cellSaturationFlow.second * _network.InputData.TimestepLength.second

        End If

        Return capacity

    End Function
    ''' <summary>
    ''' Shares an available rate among lanes according to the age of the packets waiting in their
    ''' last cells. The packet lists are only read: _reservedCount marks how many packets each lane
    ''' has used and _reservedValue4 collects its share, and both are reset at the start. A mode
    ''' other than 0 needs a downstream approach, because then only the part of each release that
    ''' feeds that approach, times FlowMultiplier, counts against the available rate.
    ''' </summary>
    Public Overrides Function ComputeFlow(ByVal available As Double, ByVal mode As Integer, ByVal downstream As Cpdm.Stoplines.Approach) As OutflowTargets

        Dim stepSeconds As Double
        Dim time As Integer
        Dim remaining As Double

        Dim continueLoop As Boolean
        Dim released As Double
        Dim targetFlows As Dictionary(Of StoplineBase, Double)

        Dim stepLength As Duration = _network.InputData.TimestepLength
        stepSeconds = stepLength.second
        remaining = available
        ' 9999999 is a sentinel. When no lane holds a packet it stays unchanged, and the loop
        ' below does not start while Clock.CurrentTime is lower.
        time = 9999999

        For Each lane As CtmStoplineState In Me.CtmLinkList
            lane._reservedValue4 = 0
            lane._reservedCount = 0
            If lane._currentState2._lastCell._carriedInflowPackets.Count > 0 Then

                Dim packet As TimedTraffic = lane._currentState2._lastCell._carriedInflowPackets(0)
                If packet._time < time Then
                    time = packet._time
                End If
            End If
        Next
        continueLoop = remaining > 0 And time <= Clock.CurrentTime

        ' Walks one time unit at a time, from the earliest head packet up to the current time, and
        ' stops once the available rate is used up.
        While continueLoop
            released = 0

            For Each lane As CtmStoplineState In Me.CtmLinkList
                lane._reservedValue2 = 0
                If lane._reservedCount + 1 <= lane._currentState2._lastCell._carriedInflowPackets.Count Then

                    Dim packet As TimedTraffic = lane._currentState2._lastCell._carriedInflowPackets(lane._reservedCount)
                    If packet._time = time Then
                        ' Packets hold amounts, so dividing by the step length turns each one into
                        ' a rate that can be compared with available.
                        released = released + packet._traffic / stepSeconds
                        lane._reservedValue2 = packet._traffic / stepSeconds
                        lane._reservedCount += 1
                    End If
                End If
            Next
            If released > 0 Then
                Dim sendable As Double = 0
                If mode = 0 Then
                    sendable = released
                Else
                    For Each link As StoplineBase In downstream.links
                        For Each source As LinkSourceBase In link.UpstreamSources
                            If source.UpstreamLink.StoplineVbmixed.InputData._id = Me.InputData._id Then
                                sendable = sendable + DirectCast(source.UpstreamLink, CtmStoplineState)._reservedValue2 * source.InputData.FlowMultiplier
                            End If
                        Next
                    Next
                End If
                ' share is at most 1, so a release is never over-allocated. Example: 3 available
                ' with releases of 2 and 2 gives a share of 0.75, so each lane gets 1.5 and
                ' nothing is left. A sendable of 0 gives an infinite quotient, which is clipped to
                ' 1 and reduces nothing.
                Dim share As Double = remaining / sendable
                If share > 1 Then share = 1
                For Each lane As CtmStoplineState In Me.CtmLinkList
                    If lane._reservedValue2 > 0 Then
                        lane._reservedValue4 += lane._reservedValue2 * share
                    End If
                Next
                remaining -= sendable * share
            End If
            time = time + 1
            continueLoop = remaining > 0 And time <= Clock.CurrentTime
        End While

        Dim total As Double = 0
        targetFlows = New Dictionary(Of StoplineBase, Double)

        For Each lane As CtmStoplineState In Me.CtmLinkList
            targetFlows.Add(lane, lane._reservedValue4)
            total += lane._reservedValue4
        Next
        ' The total is the sum of the lane shares, and it can be less than available when the
        ' packets run out.
        ComputeFlow = New OutflowTargets(targetFlows, total)

    End Function

    ''' <summary>
    ''' Turns BaseOutFlow, a rate, into an amount for one step and takes it from the last cell.
    ''' TransferCellFlow passes nothing on from the last cell.
    ''' </summary>
    Public Overrides Sub UpdateFlows(ByVal timeValue As Double)

        Dim flow As Double = Me.BaseOutFlow * _network.InputData.TimestepLength.second

        TransferCellFlow(InputData.CtmParameters._travelSegments - 1, flow)


    End Sub

	''' <summary>
	''' Moves traffic between neighbouring cells, upstream first, and leaves the last cell to
	''' UpdateFlows. Each move is the smaller of what the cell can send (its previous occupancy
	''' capped at saturation flow times step length) and what the next cell can take. Example: an
	''' occupancy of 5 with 0.5 per second and 4 s steps sends at most 2, and a next cell able to
	''' take 1.5 makes the move 1.5. A one-cell link moves nothing here.
	''' </summary>
	Public Sub ApplyCellFlowsForward()
		Dim stepSeconds As Double
		Dim occupancy As Double
		Dim cellCapacity As Double
		Dim receiving As Double
		Dim transfer As Double
		transfer = 0
		stepSeconds = _network.InputData.TimestepLength.second

		Dim flag As Boolean

		For cell As Integer = 0 To InputData.CtmParameters._travelSegments - 2
			occupancy = PreviousState.Nodes(cell).ResultOccupancy

			cellCapacity = InputData._cellSaturationFlow.second * stepSeconds
			flag = occupancy > cellCapacity
			If flag Then

				occupancy = cellCapacity
			End If
			' Moved traffic lands in the next cell's _inflowPackets, while TransferCellFlow draws
			' only from _carriedInflowPackets. So nothing moved in this pass is moved again on the
			' next cell's turn.
			receiving = ComputeCellSendingCapacity(cell + 1, flag)
			transfer = Math.Min(receiving, occupancy)
			TransferCellFlow(cell, transfer)
		Next
	End Sub


    ''' <summary>
    ''' Removes an amount from a cell's carried packets across all lanes, oldest time first. Unless
    ''' the cell is the last, it hands each lane's removed amount to the next cell as one packet
    ''' stamped with the current time. Lanes whose head packets share the oldest time give up the
    ''' same fraction. Example: an amount of 3 with heads of 2 and 4 gives a share of 0.5, moving 1
    ''' and 2 and leaving 1 and 2.
    ''' </summary>
    Public Sub TransferCellFlow(ByVal cell As Integer, ByVal amount As Double)
        If amount = 0 Then Return

        Dim stepSeconds As Double
        Dim currentTime As Integer
        Dim remaining As Double

        Dim continueLoop As Boolean

        Dim stepLength As Duration = _network.InputData.TimestepLength
        stepSeconds = stepLength.second
        remaining = amount
        currentTime = Clock.CurrentTime

        ' Sentinel start value for the earliest packet time. With no packets, the loop below does
        ' not run while the current time is lower.
        Dim earliest As Integer = 9999999
        For Each lane As CtmStoplineState In Me.CtmLinkList
            lane._reservedValue1 = 0
            If lane._currentState2._cells(cell)._carriedInflowPackets.Count > 0 Then

                Dim packet As TimedTraffic = lane._currentState2._cells(cell)._carriedInflowPackets(0)
                If packet._time < earliest Then
                    earliest = packet._time
                End If
            End If
        Next
        continueLoop = remaining > 0 And earliest <= currentTime

        While continueLoop
            Dim waiting As Double = 0
            For Each lane As CtmStoplineState In Me.CtmLinkList
                If lane._currentState2._cells(cell)._carriedInflowPackets.Count > 0 Then

                    Dim packet As TimedTraffic = lane._currentState2._cells(cell)._carriedInflowPackets(0)
                    If packet._time = earliest Then
                        waiting += packet._traffic
                    End If
                End If
            Next
            If waiting > 0 Then
                Dim share As Double = remaining / waiting
                If share > 1 Then share = 1
                For Each lane As CtmStoplineState In Me.CtmLinkList
                    Dim cellResults As CellResults = lane._currentState2._cells(cell)
                    If cellResults._carriedInflowPackets.Count > 0 Then

                        Dim packet As TimedTraffic = cellResults._carriedInflowPackets(0)
                        If packet._time = earliest Then
                            If packet._traffic > 0 Then
                                Dim moved As Double = packet._traffic * share
                                lane._reservedValue1 += moved
                                ' _demandOutFlow is kept as a rate, so each moved amount is
                                ' divided by the step length.
                                cellResults._demandOutFlow += moved / stepSeconds

                                cellResults._carriedInflowPackets(0) = New TimedTraffic(packet._time, packet._traffic - moved)

                                packet = cellResults._carriedInflowPackets(0)
                                ' A head packet that is fully moved or emptied is removed, so the
                                ' lane's next packet becomes its head.
                                If share = 1 Or packet._traffic = 0 Then
                                    cellResults._carriedInflowPackets.RemoveAt(0)
                                End If
                            End If
                        End If
                    End If
                Next
                remaining -= waiting * share
            End If
            earliest += 1
            continueLoop = remaining > 0 And earliest <= currentTime
        End While
        ' Traffic moved out of the last cell leaves the link and is not passed on.
        If cell < InputData.CtmParameters._travelSegments - 1 Then
            For Each lane As CtmStoplineState In Me.CtmLinkList
                Dim moved As Double = lane._reservedValue1
                If moved > 0 Then
                    Dim nextCell As CellResults = lane._currentState2._cells(cell + 1)

					' Each call gives the next cell one packet per lane, timed at the current
					' time.
					nextCell._inflowPackets.Add(New TimedTraffic(currentTime, moved))

					nextCell._demandInFlow += moved / stepSeconds

                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns the amount the given cell can take in one step, by the same rule as
    ''' ComputeCellDemand but without the single-cell flare case.
    ''' </summary>
    Protected Function ComputeCellSendingCapacity(ByVal cell As Integer, queued As Boolean) As Double

        Dim capacity As Double

        Dim occupancy As Double = Me.PreviousState.Nodes(cell).ResultOccupancy


        If occupancy > InputData.CtmParameters._vehicleOccupancy.value Then
            ' Negative free space, meaning occupancy above the maximum, is clipped to zero before
            ' the delay factor is applied.
            Dim space As Double = CurrentState.Nodes(cell).MaxOccupancy - occupancy
            If space < 0 Then
                capacity = 0
            Else
                capacity = space * InputData.CtmParameters._delayFactor
            End If
        Else

            capacity = Me.InputData._cellSaturationFlow.second * _network.InputData.TimestepLength.second

        End If

        Return capacity

    End Function

#End Region ' Public Methods

#Region "Private Methods"

    ''' <summary>
    ''' Releases the queues held in _cumulativeFlow into the first cell, limited by cell 0's demand less
    ''' the inflow already arriving this step. If everything fits each queue is emptied; otherwise
    ''' each lane gets its share of the space. Example: space 4 with queues 6 and 2 moves 3 and 1,
    ''' leaving 3 and 1.
    ''' </summary>
    Public Sub AllocateQueuedInflow()

        Dim stepSeconds As Double
        Dim totalQueued As Double
        Dim totalInflow As Double

        Dim available As Double
        Dim packetCount As Integer


        Dim stepLength As Duration = _network.InputData.TimestepLength
        stepSeconds = stepLength.second
        totalQueued = 0
        totalInflow = 0

        For Each lane As CtmStoplineState In Me.CtmLinkList
            lane._reservedValue3 = 0
            totalQueued += lane._currentState2._cumulativeFlow
            ' Inflow already heading into cell 0 this step, turned from a rate into an amount.
            totalInflow += lane._currentState2._firstCell._demandInFlow * stepSeconds
        Next


        ' The room left in cell 0 after that inflow; cell 0's demand is an amount per step.
        available = ComputeCellDemand(0) - totalInflow
        If available < 0 Then available = 0


        ' available is never negative, so the product is positive exactly when the queued total
        ' and the room are both positive.
        If totalQueued * available > 0 Then

            If totalQueued <= available Then

                For Each lane As CtmStoplineState In Me.CtmLinkList
                    lane._reservedValue3 = lane._currentState2._cumulativeFlow
                    lane._currentState2._cumulativeFlow = 0
                Next
            Else

                For Each lane As CtmStoplineState In Me.CtmLinkList
                    lane._reservedValue3 = available * (lane._currentState2._cumulativeFlow / totalQueued)
                    lane._currentState2._cumulativeFlow -= lane._reservedValue3
                Next
            End If


            For Each lane As CtmStoplineState In Me.CtmLinkList


                If lane._reservedValue3 > 0 Then
                    Dim sameTime As Boolean = False
                    packetCount = lane._currentState2._firstCell._inflowPackets.Count

                    If packetCount > 0 Then
                        ' A packet already stamped with this step is topped up instead of a new
                        ' one being added, so this method gives each lane's first cell at most one
                        ' packet per step.
                        If lane._currentState2._firstCell._inflowPackets(packetCount - 1)._time = Clock.CurrentTime Then
                            sameTime = True

                        End If
                    End If

                    If sameTime Then


                        Dim packet As TimedTraffic = lane._currentState2._firstCell._inflowPackets(packetCount - 1)
                        lane._currentState2._firstCell._inflowPackets(packetCount - 1) = New TimedTraffic(packet._time, packet._traffic + lane._reservedValue3)

                        ' _demandInFlow is a rate, hence the division by the step length.
                        lane._currentState2._firstCell._demandInFlow += lane._reservedValue3 / stepSeconds


                    Else

                        Dim newPacket As New TimedTraffic(Clock.CurrentTime, lane._reservedValue3)

                        lane._currentState2._firstCell._inflowPackets.Add(newPacket)
                        lane._currentState2._firstCell._demandInFlow += lane._reservedValue3 / stepSeconds


                    End If

                End If

            Next
        End If

    End Sub


#End Region ' Private Methods

#End Region ' Methods

#Region "Public Methods"

    ''' <summary>
    ''' Lanes prepare their state first. Then any pending TimeShift is added to the time of every
    ''' carried and inflow packet in every timestep and cell. TimeShift is reset to 0 afterwards, so
    ''' each shift is applied once, and zero or negative values change no packet and are discarded.
    ''' </summary>
    Public Overrides Sub Prepare()

        For Each lane As CtmStoplineState In CtmLinkList
            lane.PrepareTimestep()
        Next
        If TimeShift > 0 Then
            Dim packet As TimedTraffic
            For Each lane As CtmStoplineState In CtmLinkList
                For timestep As Integer = 0 To _network.InputData.TimeSteps - 1
                    For cell As Integer = 0 To InputData.CtmParameters._travelSegments - 1

                        For index As Integer = 0 To lane._cellStates(timestep)._cells(cell)._carriedInflowPackets.Count - 1
                            packet = lane._cellStates(timestep)._cells(cell)._carriedInflowPackets(index)
                            lane._cellStates(timestep)._cells(cell)._carriedInflowPackets(index) = New TimedTraffic(packet._time + TimeShift, packet._traffic)

                        Next

                        For index As Integer = 0 To lane._cellStates(timestep)._cells(cell)._inflowPackets.Count - 1
                            packet = lane._cellStates(timestep)._cells(cell)._inflowPackets(index)
                            lane._cellStates(timestep)._cells(cell)._inflowPackets(index) = New TimedTraffic(packet._time + TimeShift, packet._traffic)
                        Next
                    Next
                Next
            Next


        End If
        TimeShift = 0

    End Sub

    ''' <summary>
    ''' After the base update, each lane computes its cell flows. The lanes' cell occupancies are
    ''' summed into CurrentState, which ComputeCellDemand and Simulate read through PreviousState
    ''' once UpdateLinkTimesteps selects that timestep as the previous one. The link's outflow
    ''' result is the sum of the links' _inFlow.
    ''' </summary>
    Public Overrides Sub UpdateOutFlow()
        MyBase.UpdateOutFlow()
        For Each lane As CtmStoplineState In Me.CtmLinkList
            lane.ComputeCellFlows()
        Next

        Dim total As Double
        For cell As Integer = 0 To Me.InputData.CtmParameters._travelSegments - 1
            total = 0
            For Each lane As CtmStoplineState In Me.CtmLinkList
                total += lane._currentState2._cells(cell).ResultOccupancy
            Next
            CurrentState.Nodes(cell).SetOccupancy(total)
        Next
        total = 0
        For Each link As StoplineBase In links
            total += link._currentState._inFlow
        Next
        Me.CurrentFlow.SetResultOutFlow(total)
    End Sub

    ''' <summary>
    ''' Pending shift that Prepare adds to packet times; Prepare then resets it to 0.
    ''' </summary>
    Public TimeShift As Integer = 0

#End Region ' Public Methods

#Region "Structures"
    ''' <summary>
    ''' Pair of capacities returned by ComputeGivewayCapacities: one against all conflicts, and the
    ''' value reached after the first conflict. The NaN checks run only while a debugger is
    ''' attached.
    ''' </summary>
    Private Class GivewayCapacities


        Public ReadOnly OpposedByAllCapacity As FrameworkModelUnits.Flow.UnitFlowPCU
        Public ReadOnly OpposedByConflict1Capacity As FrameworkModelUnits.Flow.UnitFlowPCU


        Public Sub New(ByVal opposedByAllCapacityIn As FrameworkModelUnits.Flow.UnitFlowPCU,
                       ByVal opposedByConflict1OnlyCapacityIn As FrameworkModelUnits.Flow.UnitFlowPCU)
            OpposedByAllCapacity = opposedByAllCapacityIn
            OpposedByConflict1Capacity = opposedByConflict1OnlyCapacityIn
            If (System.Diagnostics.Debugger.IsAttached) Then
                If (Double.IsNaN(opposedByAllCapacityIn.hour)) Then 'NEVER SHOULD BE IS NAN< EVER
                    Throw New ArgumentException("Invalid Giveway capacity!")
                End If
                If (Double.IsNaN(OpposedByConflict1Capacity.hour)) Then
                    Throw New ArgumentException("Invalid Giveway capacity!")
                End If
            End If

        End Sub

    End Class
#End Region ' Structures

#Region "Protected Methods"

    ''' <summary>
    ''' Computes the give-way capacity for one stopline. First, opposing flow counts as remaining
    ''' when any conflict's opposing approach had potential outflow left over from the previous
    ''' step. Two capacity blends follow, each a harmonic mean weighted by an opposed fraction.
    ''' </summary>
    Protected Overrides Function ComputeLinkFlow(ByVal giveWay As StoplineBase) As FrameworkModelUnits.Flow.UnitFlowPCU
        Dim blnOppingFlowRemaining = False
        For Each intSourcePhaseConflict As GivewayConflict In giveWay.GivewayData.Conflicts


            Dim opposingStopline As Cpdm.Stoplines.Approach = intSourcePhaseConflict.GivewayLink.StoplineVbmixed
            Dim remainingFlow As Double = opposingStopline.PreviousFlow.PotentialOutFlow - opposingStopline.PreviousFlow.ResultOutFlow
            ' The tolerance is the square root of 2.22044604925031E-16, about 1.49e-8, and it is
            ' compared with the leftover flow scaled by 3600.
            Dim tolerance As Double = Math.Sqrt(2.22044604925031E-16)

            If remainingFlow * 3600 > tolerance Then
                blnOppingFlowRemaining = True
            End If
        Next


        Dim capacities As GivewayCapacities = Me.ComputeGivewayCapacities(giveWay, blnOppingFlowRemaining)

        Dim flow_opposedByAll = capacities.OpposedByAllCapacity
        Dim flow_opposedByConflict1 = capacities.OpposedByConflict1Capacity


        Dim flow_remainingFlow = flow_opposedByAll
        ' Without conflicts, the all-conflict capacity is used unchanged, and
        ' ComputeGivewayCapacities then returns MaxFlowOpposed for it.
        If giveWay.GivewayData.Conflicts.Count > 0 Then

            Dim oppedRatio As Double = giveWay.GivewayData.InputData.OpposedByConflict1Only
            Dim unoppRatio As Double = 1 - oppedRatio
            ' Harmonic blend 1 / (p / c1 + (1 − p) / c2), with p the OpposedByConflict1Only
            ' fraction. Example: p 0.25 with c1 200 and c2 600 per hour gives 1 / (0.00125 +
            ' 0.00125) = 400 per hour.
            flow_remainingFlow = New FrameworkModelUnits.Flow.UnitFlowPCU(1 / (oppedRatio / flow_opposedByConflict1.hour + unoppRatio / flow_opposedByAll.hour), Kind.Hours)
            ' A zero capacity with a nonzero weight gives zero outright rather than through a
            ' division by zero.
            If flow_opposedByConflict1.hour = 0 And (oppedRatio <> 0) Then
                flow_remainingFlow = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
            End If

            If flow_opposedByAll.hour = 0 And (unoppRatio <> 0) Then
                flow_remainingFlow = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
            End If


            ' Exact weights of 1 or 0 take one capacity directly, so a zero capacity with zero
            ' weight cannot turn the blend into NaN through 0/0.
            If (oppedRatio = 1) Then
                flow_remainingFlow = flow_opposedByConflict1
            ElseIf (unoppRatio = 1) Then
                flow_remainingFlow = flow_opposedByAll
            End If

        End If

        Dim unopposedRatio As Double
        Dim opposedRatio As Double

        opposedRatio = giveWay.GivewayData.InputData.PercentOpposed
        unopposedRatio = 1 - opposedRatio
        Dim unopposedCapacity As FrameworkModelUnits.Flow.UnitFlowPCU = giveWay.GivewayData.InputData.MaxFlowUnopposed


        ' The same blend again, this time between the result above and the unopposed capacity
        ' unopposedCapacity, weighted by PercentOpposed.
        Dim finalCapa_unoppposed = New FrameworkModelUnits.Flow.UnitFlowPCU(1 / (opposedRatio / flow_remainingFlow.hour + unopposedRatio / unopposedCapacity.hour), Kind.Hours)
        If flow_remainingFlow.hour = 0 And (opposedRatio <> 0) Then
            finalCapa_unoppposed = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
        End If

        If unopposedCapacity.hour = 0 And (unopposedRatio <> 0) Then
            finalCapa_unoppposed = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
        End If

        If (opposedRatio = 1) Then
            finalCapa_unoppposed = flow_remainingFlow
        ElseIf (unopposedRatio = 1) Then
            finalCapa_unoppposed = unopposedCapacity
        End If

        ' Unlike the debugger-only checks, a NaN here always throws.
        If Double.IsNaN(finalCapa_unoppposed.hour) Then Throw New Exception("Invalid Giveway capacity!")
        Return finalCapa_unoppposed

    End Function

    ''' <summary>
    ''' Both running capacities start from the intercept MaxFlowOpposed. A conflict counts as blocked
    ''' only when flow remains on its opposing stopline and a downstream merge stopline reports a
    ''' State above zero for it. Blocked conflicts update opposed through ComputeBlockedCapacity;
    ''' the others update oppposed1 from the conflict flow and Offsets.Slope. The value reached
    ''' after the first conflict in the list becomes the second result.
    ''' </summary>
    Private Function ComputeGivewayCapacities(ByVal giveWay As StoplineBase, ByRef opposingFlowRemaining As Boolean) As GivewayCapacities

        Dim opposed As FrameworkModelUnits.Flow.UnitFlowPCU = giveWay.GivewayData.InputData.MaxFlowOpposed
        Dim oppposed1 As FrameworkModelUnits.Flow.UnitFlowPCU = opposed
        Dim unOpposedByFastest As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
        Dim blocked As Boolean

        For Each oppCon As GivewayConflict In giveWay.GivewayData.Conflicts

            ' Computed for every conflict, but used only when the conflict is not treated as
            ' blocked.
            Dim OppingLaneCapa As FrameworkModelUnits.Flow.UnitFlowPCU = Me.ComputeConflictFlow(oppCon)

            If opposingFlowRemaining Then

                Dim opposingStopline As Cpdm.Stoplines.Approach = oppCon.GivewayLink.StoplineVbmixed

                Dim remainingFlow As Double = opposingStopline.PreviousFlow.PotentialOutFlow - opposingStopline.PreviousFlow.ResultOutFlow
                Dim tolerance As Double = Math.Sqrt(2.22044604925031E-16)

                If remainingFlow * 3600 > tolerance Then

					If oppCon.DownstreamMergeStoplines.Count > 0 Then

						For Each mergeStopline As Cpdm.Stoplines.Approach In oppCon.DownstreamMergeStoplines

                            ' blocked is reassigned for each merge stopline, so the last one in
                            ' the list decides.
                            blocked = mergeStopline.State(opposingStopline) > 0

                        Next
                     Else

                        blocked = False
                    End If
                Else

                    blocked = False
                End If


                If blocked Then


                    Dim flowRemainingInOppingLanes = ComputeBlockedCapacity(giveWay, oppCon)
                    ' opposed only ever falls: it ends as the minimum of the intercept and every
                    ' blocked conflict's capacity.
                    opposed = FrameworkModelUnits.Flow.UnitFlowPCU.Min(opposed, flowRemainingInOppingLanes)

                    ' IndexOf gives the conflict's position, so only the first conflict sets
                    ' unOpposedByFastest, in whichever branch it takes.
                    If giveWay.GivewayData.Conflicts.IndexOf(oppCon) = 0 Then
                        unOpposedByFastest = opposed
                    End If

                Else
                    ' Linear reduction, floored at zero. Example: an intercept of 800 per hour, a
                    ' conflict flow of 500 and a slope of 0.4 give 600.
                    oppposed1 = FrameworkModelUnits.Flow.UnitFlowPCU.Subtract(oppposed1, FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(OppingLaneCapa, oppCon.Offsets.Slope))
                    oppposed1 = FrameworkModelUnits.Flow.UnitFlowPCU.Max(FrameworkModelUnits.Flow.UnitFlowPCU.Zero, oppposed1)

                    If giveWay.GivewayData.Conflicts.IndexOf(oppCon) = 0 Then
                        unOpposedByFastest = oppposed1
                    End If

                End If

            Else

                oppposed1 = FrameworkModelUnits.Flow.UnitFlowPCU.Subtract(oppposed1, FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(OppingLaneCapa, oppCon.Offsets.Slope))
                oppposed1 = FrameworkModelUnits.Flow.UnitFlowPCU.Max(FrameworkModelUnits.Flow.UnitFlowPCU.Zero, oppposed1)

                If giveWay.GivewayData.Conflicts.IndexOf(oppCon) = 0 Then
                    unOpposedByFastest = oppposed1
                End If
            End If


        Next

        ' Without leftover opposing flow no conflict is treated as blocked, so opposed stays at
        ' the intercept and only oppposed1 is returned.
        If Not opposingFlowRemaining Then
            Return New GivewayCapacities(oppposed1, unOpposedByFastest)
        Else
            Return New GivewayCapacities(FrameworkModelUnits.Flow.UnitFlowPCU.Min(oppposed1, opposed), unOpposedByFastest)
        End If

    End Function


    ''' <summary>
    ''' Capacity against one opposing approach while it is blocked. The slope is the flow-weighted
    ''' mean of Offsets.Slope over this give-way's conflicts with that approach: flows of 300 and
    ''' 100 per hour with 0.6 and 0.2 give (180 + 20) / 400 = 0.5.
    ''' </summary>
    Private Function ComputeBlockedCapacity(ByVal giveWay As StoplineBase, ByVal oppCon As GivewayConflict) As FrameworkModelUnits.Flow.UnitFlowPCU

        Dim giveWayLink = giveWay
        Dim opposingStopline As Cpdm.Stoplines.Approach = oppCon.GivewayLink.StoplineVbmixed


        Dim totalFlow As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
        Dim conflictFlow As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
        Dim weightedSlope As Double = 0


        For Each comNoConflict As GivewayConflict In giveWayLink.GivewayData.Conflicts


            Dim onConCons As StoplineBase = comNoConflict.GivewayLink


            If onConCons.StoplineVbmixed.InputData._id = opposingStopline.InputData._id Then

                ' The conflicting lane's per-second unified outflow, times its PercentOpposing.
                conflictFlow = New FrameworkModelUnits.Flow.UnitFlowPCU(onConCons._currentState.getSomeKindOfUnifiedResultOutFlow * comNoConflict.Offsets.PercentOpposing, Kind.Seconds)


                weightedSlope += conflictFlow.hour * comNoConflict.Offsets.Slope

                totalFlow = FrameworkModelUnits.Flow.UnitFlowPCU.Add(totalFlow, conflictFlow)
            End If
        Next
        ' A total at or below 0.001 per hour gives a slope of 0, and with it the intercept
        ' capacity.
        If totalFlow.hour > 0.001 Then
            weightedSlope /= totalFlow.hour

        Else
            weightedSlope = 0
        End If


        Dim slope As Double = weightedSlope


        Dim interceptCapacity As FrameworkModelUnits.Flow.UnitFlowPCU = giveWayLink.GivewayData.InputData.MaxFlowOpposed
        Dim maxCapacity As FrameworkModelUnits.Flow.UnitFlowPCU = giveWayLink.GivewayData.InputData.CtmMaxFlowCongested


        Dim opposingGoFlow As FrameworkModelUnits.Flow.UnitFlowPCU = New FrameworkModelUnits.Flow.UnitFlowPCU(oppCon.GivewayLink.StoplineVbmixed.PreviousFlow.ResultGoFlow, Kind.Seconds)
        Dim crossingRatio As Double = oppCon.Offsets.PercentOpposing

        Dim opposingOutFlow As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(New FrameworkModelUnits.Flow.UnitFlowPCU(oppCon.GivewayLink.StoplineVbmixed.PreviousFlow.ResultOutFlow, Kind.Seconds), crossingRatio)


        Dim result As FrameworkModelUnits.Flow.UnitFlowPCU


        If slope > 0 Then


            ' This is the opposing flow at which the line intercept − slope × q falls to
            ' CtmMaxFlowCongested. Example: an intercept of 900, a congested maximum of 300 and a
            ' slope of 0.5 per hour give 1200.
            Dim saturatingFlow = FrameworkModelUnits.Flow.UnitFlowPCU.Divide(FrameworkModelUnits.Flow.UnitFlowPCU.Subtract(interceptCapacity, maxCapacity), slope)
            ' If that flow exceeds the opposing go flow, the break point moves to the go flow and
            ' the maximum is read off the line there: a go flow of 1000 gives 900 − 500 = 400.
            If FrameworkModelUnits.Flow.UnitFlowPCU.IsGreaterThan(saturatingFlow, opposingGoFlow) Then
                saturatingFlow = opposingGoFlow
                maxCapacity = FrameworkModelUnits.Flow.UnitFlowPCU.Subtract(interceptCapacity, FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(slope, saturatingFlow))
            End If

            ' A dimensionless ratio of two flows; below the break point, capacity grows in
            ' proportion to the opposing outflow.
            Dim ratio As Double = FrameworkModelUnits.Flow.UnitFlowPCU.Divide(maxCapacity, saturatingFlow)

            ' Both branches give maxCapacity at the break point, so the curve rises as ratio × q
            ' up to it and falls along the line beyond it, never below 1e-10 per second. With the
            ' capped values above, a ratio of 0.4 and q of 600 give 240 per hour, and q of 1100
            ' gives 900 − 550 = 350.
            If FrameworkModelUnits.Flow.UnitFlowPCU.IsGreaterThan(opposingOutFlow, saturatingFlow) Then

                result = FrameworkModelUnits.Flow.UnitFlowPCU.Max(New FrameworkModelUnits.Flow.UnitFlowPCU(0.0000000001, Kind.Seconds), FrameworkModelUnits.Flow.UnitFlowPCU.Subtract(interceptCapacity, FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(slope, opposingOutFlow)))

            Else


                result = FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(ratio, opposingOutFlow)
            End If

        Else
            result = interceptCapacity
        End If


        result = FrameworkModelUnits.Flow.UnitFlowPCU.Max(FrameworkModelUnits.Flow.UnitFlowPCU.Zero, result)

        If Diagnostics.Debugger.IsAttached Then
            If Double.IsNaN(result.hour) Then
                Throw New Exception("Invalid Giveway capacity!")
            End If
        End If
        Return result

    End Function

    ''' <summary>
    ''' Builds the CtmResult for this link from the stored per-timestep lane states. It records
    ''' per-step flows, occupancy and a queue estimate, plus cycle figures for start and end queues,
    ''' queue clearances and flow imbalance.
    ''' </summary>
    Public Overrides Sub SetRecording(ByVal record As Boolean)
        Dim averageInflow As FrameworkModelUnits.Flow.UnitFlowPCU = ComputeAverageInflow()
        Dim isEntryLink As Boolean = True
        ' The link counts as an entry link only when no approach link has upstream sources.
        For Each link As StoplineBase In _approachLinks
            If link.UpstreamSources.Count > 0 Then
                isEntryLink = False
            End If
        Next

        Dim isOversaturated As Boolean = False
        Dim averageFlow As Double = 0
        Dim maxStartQueue As Occupancy
        Dim maxEndQueue As Occupancy
        Dim timestepResults As ArrayList
        Dim minimumQueue As Occupancy
        Dim storage As Occupancy
        Dim queueStarts As Integer
        Dim averageImbalance As Double
        Dim ratio As Double

        If isEntryLink Then
            For timestep As Integer = 0 To _network.InputData.TimeSteps - 1
                averageFlow += Timesteps(timestep).FlowSum
            Next
            averageFlow /= _network.InputData.TimeSteps
            ' The order of the checks matters: a zero link flow is checked last, so with both
            ' averages zero the ratio is 999999 and the link counts as oversaturated.
            ratio = averageInflow.second / averageFlow
            If averageInflow.second = 0 Then
                ratio = 0
            End If
            If averageFlow = 0 Then
                ratio = 999999
            End If
            If ratio > 1 Then
                isOversaturated = True
            End If
        End If

        maxStartQueue = Occupancy.Zero
        maxEndQueue = Occupancy.Zero
        timestepResults = New ArrayList()
        minimumQueue = New Occupancy(0.00000001)

        For timestep As Integer = 0 To _network.InputData.TimeSteps - 1
            ' Gathers this step's lane results, summed over lanes: inflow at each first cell,
            ' outflow at each last cell, and occupancy over every cell.
            Dim goFlow As New FrameworkModelUnits.Flow.UnitFlowPCU(Timesteps(timestep).ResultGoFlow, Kind.Seconds)
            Dim flowSum As New FrameworkModelUnits.Flow.UnitFlowPCU(Timesteps(timestep).FlowSum, Kind.Seconds)
            Dim inFlow As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
            Dim outFlow As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
            Dim totalOccupancy As Occupancy = Occupancy.Zero

            For Each lane As CtmStoplineState In LinksCtm
                inFlow = FrameworkModelUnits.Flow.UnitFlowPCU.Add(inFlow, New FrameworkModelUnits.Flow.UnitFlowPCU(lane._cellStates(timestep)._firstCell.ResultInFlow, Kind.Seconds))
                outFlow = FrameworkModelUnits.Flow.UnitFlowPCU.Add(outFlow, New FrameworkModelUnits.Flow.UnitFlowPCU(lane._cellStates(timestep)._lastCell.ResultOutFlow, Kind.Seconds))
                For cell As Integer = 0 To InputData.CtmParameters._travelSegments - 1
                    totalOccupancy = Occupancy.Add(totalOccupancy, New Occupancy(lane._cellStates(timestep)._cells(cell).ResultOccupancy))
                Next
            Next

            Dim queue As Occupancy = Occupancy.Zero
            Dim cumulative As Occupancy = Occupancy.Zero
            Dim thresholdHours As Double = 0.1
            Dim stepLength As Duration = _network.InputData.TimestepLength
            ' Queues below this threshold, 0.1 times the step length in hours, count as empty.
            ' Example: 2 s steps give about 0.0000556.
            Dim threshold As New Occupancy(thresholdHours * stepLength.hour)

            ' Scans from the last cell upstream; cumulative holds the maximum occupancy of the
            ' cells already passed, which lie downstream of the current one.
            For cell As Integer = InputData.CtmParameters._travelSegments - 1 To 0 Step -1
                Dim cellQueue As Occupancy = Occupancy.Zero
                For Each lane As CtmStoplineState In LinksCtm
                    cellQueue = Occupancy.Add(cellQueue, lane.GetCellQueue(timestep, cell))
                Next
                If Occupancy.IsAtLeast(cellQueue, threshold) Then
                    Dim nextCellClear As Boolean = False
                    If cell < InputData.CtmParameters._travelSegments - 1 Then
                        Dim nextQueue As Occupancy = Occupancy.Zero
                        For Each lane As CtmStoplineState In LinksCtm
                            nextQueue = Occupancy.Add(nextQueue, lane.GetCellQueue(timestep, cell + 1))
                        Next
                        If Occupancy.IsAtLeast(nextQueue, threshold) Then
                            nextCellClear = False
                        Else
                            nextCellClear = True
                        End If
                    End If
                    ' The last cell's queue starts the estimate. A queued upstream cell extends it
                    ' to the downstream storage plus its own queue, but only while that storage
                    ' exceeds the estimate so far. It extends to the storage through this whole
                    ' cell when the next cell downstream is below the threshold.
                    If cell = InputData.CtmParameters._travelSegments - 1 Then
                        queue = Occupancy.Add(cumulative, cellQueue)
                    ElseIf cumulative.value > queue.value Then
                        queue = Occupancy.Add(cumulative, cellQueue)
                        If nextCellClear Then
                            queue = Occupancy.Add(cumulative, New Occupancy(CurrentState.Nodes(cell).MaxOccupancy))
                        End If
                    End If
                End If
                cumulative = New Occupancy(cumulative.value + CurrentState.Nodes(cell).MaxOccupancy)
            Next

            ' A short but real queue, in a step that has outflow, is rounded up to the whole last
            ' cell.
            If Occupancy.IsLessThan(queue, New Occupancy(CurrentState.Nodes(InputData.CtmParameters._travelSegments - 1).MaxOccupancy)) And Occupancy.IsGreaterThan(queue, threshold) AndAlso Timesteps(timestep).ResultOutFlow > 0 Then
                queue = New Occupancy(CurrentState.Nodes(InputData.CtmParameters._travelSegments - 1).MaxOccupancy)
            End If

            Dim partialQueue As Occupancy = Occupancy.Zero
            ' cumulative stays at the last cell's maximum throughout this scan, and every cell is
            ' measured against that same maximum.
            cumulative = New Occupancy(CurrentState.Nodes(InputData.CtmParameters._travelSegments - 1).MaxOccupancy)
            For cell As Integer = InputData.CtmParameters._travelSegments - 1 To 0 Step -1
                Dim cellQueue As Occupancy = Occupancy.Zero
                For Each lane As CtmStoplineState In LinksCtm
                    cellQueue = Occupancy.Add(cellQueue, lane.GetCellQueue(timestep, cell))
                Next
                ' While the estimate exceeds one last cell, empty cells add a whole cell, and the
                ' first queued cell adds its unused space, if that is above 1e-8, before the scan
                ' stops. Otherwise, the first queued cell sets partialQueue to its unused space
                ' when the step has outflow.
                If Occupancy.IsGreaterThan(queue, cumulative) Then
                    If Occupancy.IsLessThan(cellQueue, threshold) Then
                        partialQueue = Occupancy.Add(partialQueue, New Occupancy(CurrentState.Nodes(InputData.CtmParameters._travelSegments - 1).MaxOccupancy))
                    Else
                        Dim remainder As Occupancy = Occupancy.Subtract(New Occupancy(CurrentState.Nodes(InputData.CtmParameters._travelSegments - 1).MaxOccupancy), cellQueue)
                        If remainder.value > minimumQueue.value Then
                            partialQueue = Occupancy.Subtract(Occupancy.Add(partialQueue, New Occupancy(CurrentState.Nodes(InputData.CtmParameters._travelSegments - 1).MaxOccupancy)), cellQueue)
                        End If
                        Exit For
                    End If
                ElseIf Occupancy.IsAtLeast(cellQueue, threshold) Then
                    If Timesteps(timestep).ResultOutFlow > 0 Then
                        partialQueue = Occupancy.Subtract(New Occupancy(CurrentState.Nodes(InputData.CtmParameters._travelSegments - 1).MaxOccupancy), cellQueue)
                    End If
                    Exit For
                End If
            Next

            ' Summed _totalQueue, used for the start and end queues and, on oversaturated entry
            ' links, as the base of the queue.
            Dim queuedDemand As Occupancy = Occupancy.Zero
            For Each lane As CtmStoplineState In LinksCtm
                queuedDemand = Occupancy.Add(queuedDemand, New Occupancy(lane._cellStates(timestep)._totalQueue))
            Next
            ' For an oversaturated entry link, the queue from the cell scan is replaced by the
            ' summed _totalQueue plus partialQueue.
            If isEntryLink And isOversaturated Then
                queue = Occupancy.Add(queuedDemand, partialQueue)
            End If

            ' The _isEnabled values of this step and the next, wrapping to step 0 after the last,
            ' mark the step before a change. Enabled to disabled gives an end queue, and disabled
            ' to enabled gives a start queue; each keeps the largest summed _totalQueue seen
            ' there.
            Dim greenNow As Boolean = Timesteps(timestep).Input._isEnabled
            Dim greenNext As Boolean = Timesteps((timestep + 1) Mod _network.InputData.TimeSteps).Input._isEnabled
            If greenNow And Not greenNext AndAlso queuedDemand.value > maxEndQueue.value Then
                maxEndQueue = queuedDemand
            End If
            If Not greenNow And greenNext AndAlso queuedDemand.value > maxStartQueue.value Then
                maxStartQueue = queuedDemand
            End If

            Dim resultIndex As Integer = timestep Mod _network.InputData.TimeSteps
            Dim signalActual As Boolean = Timesteps(resultIndex).Input._isLocked
            Dim signalEffective As Boolean = Timesteps(resultIndex).Input._isEnabled
            timestepResults.Add(New StoplineTimestepWithQueue(signalActual, signalEffective, goFlow, flowSum, totalOccupancy, inFlow, outFlow, queue, record))
        Next

        Dim storagePerKilometre As Occupancy = InputData.CtmParameters._minimumQueueLength
        ' _minimumQueueLength value times the link length in kilometres.
        storage = New Occupancy(storagePerKilometre.value * InputData._length.kilometre)
        queueStarts = 0
        For timestep As Integer = 0 To _network.InputData.TimeSteps - 1
            ' The previous step wraps, so step 0 is compared with the last step.
            Dim previous As Integer = (timestep - 1 + _network.InputData.TimeSteps) Mod _network.InputData.TimeSteps
            Dim previousQueue As Occupancy = Occupancy.Zero
            Dim currentQueue As Occupancy = Occupancy.Zero
            For Each lane As CtmStoplineState In LinksCtm
                previousQueue = Occupancy.Add(previousQueue, New Occupancy(lane._cellStates(previous)._totalQueue))
                currentQueue = Occupancy.Add(currentQueue, New Occupancy(lane._cellStates(timestep)._totalQueue))
            Next
            ' Counts the steps where the summed _totalQueue falls from above 1e-8 to below it.
            If Occupancy.IsGreaterThan(previousQueue, minimumQueue) And Occupancy.IsLessThan(currentQueue, minimumQueue) Then
                queueStarts += 1
            End If
        Next

        averageImbalance = 0
        For timestep As Integer = 0 To _network.InputData.TimeSteps - 1
            Dim previous As Integer = (timestep - 1 + _network.InputData.TimeSteps) Mod _network.InputData.TimeSteps
            For cell As Integer = 0 To InputData.CtmParameters._travelSegments - 1
                Dim cellInFlow As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                Dim cellOutFlow As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                Dim imbalance As Double
                For Each lane As CtmStoplineState In LinksCtm
                    cellInFlow = FrameworkModelUnits.Flow.UnitFlowPCU.Add(cellInFlow, New FrameworkModelUnits.Flow.UnitFlowPCU(lane._cellStates(previous)._cells(cell).ResultInFlow, Kind.Seconds))
                    cellOutFlow = FrameworkModelUnits.Flow.UnitFlowPCU.Add(cellOutFlow, New FrameworkModelUnits.Flow.UnitFlowPCU(lane._cellStates(timestep)._cells(cell).ResultOutFlow, Kind.Seconds))
                Next
                ' Half the absolute gap between a cell's outflow this step and its inflow the step
                ' before, summed over lanes. The total over cells and steps is divided by the step
                ' count only.
                imbalance = 0.5 * Math.Abs(cellOutFlow.second - cellInFlow.second)
                averageImbalance += imbalance
            Next
        Next
        averageImbalance /= _network.InputData.TimeSteps

        ' Divides the count by the number of cycles in the step array, which is TimeSteps over the
        ' cycle length in steps; CInt rounds half to even. Example: 60 one-second steps with a 30
        ' s cycle make 2 cycles, so 5 counts give 2.5, stored as 2.
        queueStarts = CInt(queueStarts / (_network.InputData.TimeSteps / Duration.Divide(_network.InputData.CycleLength, _network.InputData.TimestepLength)))
        ' The result records WarmedUp as it stands at the time of this call.
        _results = New CtmResult(Me, averageInflow, maxStartQueue, maxEndQueue, queueStarts, averageImbalance, storage, WarmedUp, 0, timestepResults, False)
    End Sub

    ''' <summary>
    ''' Entry lanes use their mean _outFlow and other lanes their mean _firstCell inflow; the lane
    ''' means are summed as a per-second flow.
    ''' </summary>
    Private Function ComputeAverageInflow() As FrameworkModelUnits.Flow.UnitFlowPCU
        Dim total As Double = 0
        For Each lane As CtmStoplineState In LinksCtm
            If lane.UpstreamSources.Count = 0 Then
                Dim sum As Double = 0
                For timestep As Integer = 0 To _network.InputData.TimeSteps - 1
                    sum += lane._cellStates(timestep)._outFlow
                Next
                total += sum / _network.InputData.TimeSteps
            Else
                Dim inflow As Double = 0
                For timestep As Integer = 0 To _network.InputData.TimeSteps - 1
                    inflow += lane._cellStates(timestep)._firstCell.ResultInFlow
                Next
                total += inflow / _network.InputData.TimeSteps
            End If
        Next
        Return New FrameworkModelUnits.Flow.UnitFlowPCU(total, Kind.Seconds)
    End Function
#End Region ' Protected Methods

End Class
End Namespace
