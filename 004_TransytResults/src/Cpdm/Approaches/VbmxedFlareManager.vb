' Models flow through give-way and flared stoplines over a fixed number of timesteps, with every
' timestep index wrapped so the period repeats as a cycle. TimestepFlowState holds one timestep's
' flows and keeps pending values apart from live ones until a Commit method copies them across.
' GivewayController owns one such state per timestep. It builds arriving flow from upstream states
' by smoothing or dispersion, and it spreads flow from other controllers into pending fields that
' CommitTimestep and CommitEntryOutFlow then publish. ConflictCollection groups give-way conflicts
' by stopline and checks their offsets, and VbFlare ranks downstream flares by summed
' _linkCapacity values to answer offset and blocking queries.
Imports Cpdm.Units
Imports MeasureModel
Imports Cpdm.Control
Imports App.NetworkSimulation
Imports App.Links
Imports App.Stoplines
Imports Cpdm.Approaches
Imports Cpdm.Sources
Imports Cpdm.Timing
Imports FeatureToggles
Imports NetworkModel
Imports TransytModel.TrafficModel.TRANSYT

Namespace App.NetworkSimulation

    ''' <summary>
    ''' Flare whose root is a plain Cpdm.Stoplines.Approach given at construction, so the ranking
    ''' and query logic in VbFlare can run over it.
    ''' </summary>
    Friend Class StoplineFlare
        Inherits VbFlare

        Private _rootStopline As Cpdm.Stoplines.Approach

        Public Overrides ReadOnly Property RootStopline As Cpdm.Stoplines.Approach
            Get
                Return Me._rootStopline
            End Get
        End Property


        Public Sub New(ByVal rootStoplineIn As Cpdm.Stoplines.Approach)
            MyBase.New()
            Me._rootStopline = rootStoplineIn
        End Sub
    End Class

End Namespace


Namespace Cpdm.Approaches
    ''' <summary>
    ''' Flow record for one timestep of one give-way controller. Pending fields collect
    ''' contributions during a pass and reach the live values only through the Commit methods.
    ''' </summary>
    Public Class TimestepFlowState
        Inherits StoplineFlowBase

        ''' <summary>
        ''' Sized to TimeSteps by GivewayController.Initialize and copied forward from the previous
        ''' timestep's state by PrepareTimestep.
        ''' </summary>
        Public Values As Double()

        Public Inflow As Double

        ''' <summary>
        ''' Replaced wholesale by SetInflow. Initialize fills it with one zero entry per upstream
        ''' source, and UpdateLinkFlows relies on every source being a key.
        ''' </summary>
        Public LinkFlows As Dictionary(Of SignalizedLinkSource, Double)

        'Return queue at start of the next timestep.
        Public Backlog As Double

        ''' <summary>
        ''' Accumulated by AddUniformFlowAtTimestep, PropagateFlow and PropagateGivewayFlow, then
        ''' copied into Inflow by CommitInflow.
        ''' </summary>
        Public PendingInflow As Double

        Public PreviousLinkFlows As Dictionary(Of SignalizedLinkSource, Double)

        'Flow entering give way queue
        'Therefore, this entering flow will not be able to leave until the following timestep
        Public PendingUniformFlow As Double

        'Follow on variable
        'Flow entering 'slip queue', which is empty when the conflict is not a give way, and can be directly given a green.
        Public PendingEntryFlow As Double

        Public Sub New()
            Me.Inflow = 0R
            Me.Backlog = 0R
        End Sub

        ''' <summary>
        ''' Returns the base _inFlow. Downstream controllers read this through _stoplineStates as
        ''' the upstream out flow in their smoothing and dispersion.
        ''' </summary>
        Public Overrides ReadOnly Property getSomeKindOfUnifiedResultOutFlow As Double
            Get
                Return Me._inFlow
            End Get
        End Property

        Public Overloads Sub SetInflow(ByVal inflowIn As Double, ByVal linkFlowsIn As Dictionary(Of SignalizedLinkSource, Double))
            Me.Inflow = inflowIn
            Me.LinkFlows = linkFlowsIn
        End Sub

        ''' <summary>
        ''' Inflow is overwritten, not added to, so PendingInflow must already hold the full total
        ''' for this timestep.
        ''' </summary>
        Public Sub CommitInflow()
            Me.Inflow = Me.PendingInflow
        End Sub

        ''' <summary>
        ''' Publishes the give-way queue entry flow as the out flow that BuildResults reports.
        ''' </summary>
        Public Sub CommitOutflow()
            Me._outFlow = Me.PendingUniformFlow
        End Sub

        ''' <summary>
        ''' Publishes PendingEntryFlow as _inFlow, which GetQueue and the propagate methods of other
        ''' controllers read.
        ''' </summary>
        Public Sub CommitUnifiedOutFlow()
            Me._inFlow = Me.PendingEntryFlow
        End Sub

        Public Overrides Sub ResetState()
            MyBase.ResetState()
            Me.Inflow = 0.0R
            Me.Backlog = 0.0R
            If Me.LinkFlows IsNot Nothing Then
                ' Keys are copied into a list first, so the dictionary is not written while its
                ' own key collection is being enumerated.
                For Each source As SignalizedLinkSource In New List(Of SignalizedLinkSource)(Me.LinkFlows.Keys)
                    Me.LinkFlows(source) = 0.0R
                Next
            End If
            'Reset Vbmxed flows
            If Me.Values IsNot Nothing Then
                For index As Integer = 0 To Me.Values.Count - 1
                    Me.Values(index) = 0R
                Next
            End If
        End Sub

        ''' <summary>
        ''' Zeroes the pending and live flows but leaves Backlog, LinkFlows and Values as they are.
        ''' </summary>
        Public Sub ClearPending()
            Me.PendingInflow = 0.0R
            Me.PendingUniformFlow = 0.0R
            Me.PendingEntryFlow = 0.0R
            Me._outFlow = 0.0R
            Me._inFlow = 0.0R
            Me.Inflow = 0.0R
        End Sub
    End Class
End Namespace

Namespace App.Stoplines
    ''' <summary>
    ''' Holds all give-way conflicts plus, when requested, the same conflicts grouped by the
    ''' StoplineVbmixed of each conflict's controlling link.
    ''' </summary>
    Public Class ConflictCollection
        Private ReadOnly _conflicts As List(Of GivewayConflict)

        Private ReadOnly _conflictsByStopline As List(Of StoplineConflicts)

        Private ReadOnly _inputData As GivewayParameters

        Public ReadOnly Property InputData As GivewayParameters
            Get
                Return Me._inputData
            End Get
        End Property

        Public ReadOnly Property Conflicts As IList(Of GivewayConflict)
            Get
                Return Me._conflicts
            End Get
        End Property

        Public ReadOnly Property ConflictsByStopline As IList(Of StoplineConflicts)
            Get
                Return Me._conflictsByStopline
            End Get
        End Property

        ''' <summary>
        ''' The caller's list is stored by reference, so later changes to it show through Conflicts.
        ''' </summary>
        Public Sub New(ByVal inputDataIn As GivewayParameters, ByVal conflictsIn As List(Of GivewayConflict), ByVal rr67 As Boolean)
            Me._inputData = inputDataIn
            Me._conflicts = conflictsIn
            Dim byStopline As New Dictionary(Of Cpdm.Stoplines.Approach, List(Of GivewayConflict))()
            For Each conflict As GivewayConflict In Me._conflicts
                ' Groups conflicts under their stopline, creating each group on first sight.
                ' Within a group, conflicts keep the order they have in conflictsIn.
                If Not byStopline.ContainsKey(conflict.GivewayLink.StoplineVbmixed) Then
                    byStopline.Add(conflict.GivewayLink.StoplineVbmixed, New List(Of GivewayConflict)())
                End If
                byStopline(conflict.GivewayLink.StoplineVbmixed).Add(conflict)
            Next
            ' When rr67 is False the grouped list is never built, and ConflictsByStopline returns
            ' Nothing.
            If rr67 Then
                Me._conflictsByStopline = New List(Of StoplineConflicts)()
                For Each pair As KeyValuePair(Of Cpdm.Stoplines.Approach, List(Of GivewayConflict)) In byStopline
                    Me._conflictsByStopline.Add(New StoplineConflicts(pair.Key, pair.Value))
                    For Each conflict As GivewayConflict In pair.Value
                        'Giveway Conflict Offsets Must all be the same for the same stopline
                        If Duration.AreNotEqual(conflict.Offsets.GivewayOffset, byStopline(pair.Key)(0).Offsets.GivewayOffset) Then
                            Throw New System.Exception("Giveway Conflict Offsets Must all be the same for the same stopline")
                        End If

                        If Duration.AreNotEqual(conflict.Offsets.GivewayDuration, byStopline(pair.Key)(0).Offsets.GivewayDuration) Then
                            Throw New System.Exception("Giveway Conflict Offsets Must all be the same for the same stopline")
                        End If
                    Next
                Next
            End If
        End Sub
    End Class

    ''' <summary>
    ''' One stopline with its give-way conflicts. The list is the same instance that
    ''' ConflictCollection built for that group.
    ''' </summary>
    Public Class StoplineConflicts
        Private ReadOnly _stopline As Cpdm.Stoplines.Approach

        Private ReadOnly _conflicts As List(Of GivewayConflict)

        Public ReadOnly Property stopline As Cpdm.Stoplines.Approach
            Get
                Return Me._stopline
            End Get
        End Property

        Public ReadOnly Property conflicts As List(Of GivewayConflict)
            Get
                Return Me._conflicts
            End Get
        End Property

        Public Sub New(ByVal stoplineIn As Cpdm.Stoplines.Approach, ByVal conflictsIn As List(Of GivewayConflict))
            Me._stopline = stoplineIn
            Me._conflicts = conflictsIn
        End Sub
    End Class

    ''' <summary>
    ''' Pairs the give-way timing (GivewayInfo) with the stopline that controls the give-way and the
    ''' stoplines it merges into downstream.
    ''' </summary>
    Public Class GivewayConflict

        Public ReadOnly GivewayLink As StoplineBase

        Public ReadOnly DownstreamMergeStoplines As IList(Of Cpdm.Stoplines.Approach)

        Public ReadOnly Offsets As GivewayInfo

        Public Sub New(ByVal conflictIn As GivewayInfo, ByVal givewayControllingLinkIn As StoplineBase, ByVal downstreamMergeStoplinesIn As IList(Of Cpdm.Stoplines.Approach))
            Me.Offsets = conflictIn
            Me.GivewayLink = givewayControllingLinkIn
            Me.DownstreamMergeStoplines = downstreamMergeStoplinesIn
        End Sub
    End Class

End Namespace

Namespace Cpdm.Approaches
    ''' <summary>
    ''' Give-way stopline controller that keeps one TimestepFlowState per timestep. BeginTimestep
    ''' must run before PrepareTimestep, UpdateLinkFlows, GetQueue, UpdateFlows or ApplyCarryOver,
    ''' because those use PreviousState and CurrentState.
    ''' </summary>
    Public Class GivewayController
        Inherits StoplineBase

        Public States As TimestepFlowState()

        Public PreviousState As TimestepFlowState

        Public CurrentState As TimestepFlowState

        Public CarryOver As Double

        Public LinkFlows As Dictionary(Of SignalizedLinkSource, Double)

        ''' <summary>
        ''' Below this amount, leftover queued flow in PropagateFlow is flushed into one timestep,
        ''' and a give-way total in PropagateGivewayFlow is dropped to zero.
        ''' </summary>
        Private _flowTolerance As Double = 0.00005

        Public Sub New(ByVal networkIn As NetworkSimulator, ByVal inputDataIn As NetworkModel.Approach, ByVal stoplineIn As Cpdm.Stoplines.Approach)
            MyBase.New(networkIn, inputDataIn, stoplineIn)
            Me.CarryOver = 0R
            ' Both arrays hold the same objects, so base-class code that reads _stoplineStates
            ' sees exactly the states this class writes.
            Me.States = New TimestepFlowState(Me._network.InputData.TimeSteps - 1) {}
            Me._stoplineStates = New StoplineFlowBase(Me._network.InputData.TimeSteps - 1) {}
            For timestep As Integer = 0 To Me._network.InputData.TimeSteps - 1
                Me.States(timestep) = New TimestepFlowState()
                Me._stoplineStates(timestep) = Me.States(timestep)
            Next
        End Sub

        Public Overrides Sub Run()
            MyBase.Run()
            ' States and the current and previous states are set to Nothing after the base run.
            ' Anything that indexes States, such as BuildResults or the propagate methods, must
            ' run before this point.
            Me.States = Nothing
            Me.PreviousState = Nothing
            Me.CurrentState = Nothing
        End Sub

        Public Overrides Sub Dispose()
            MyBase.Dispose()
            If Me._stoplineStates IsNot Nothing Then

                ' Each state is released through _stoplineStates, which aliases the same objects
                ' as States.
                For Each state As StoplineFlowBase In Me._stoplineStates
                    If state IsNot Nothing Then
                        state.Release()
                    End If
                Next
            End If
            Me._stoplineStates = Nothing
        End Sub

        Public Overrides Sub Initialize()
            MyBase.Initialize()
            Me._accumulatedDemand = 0.0R
            Me.CarryOver = 0.0R
            ' Each timestep gets its own fresh dictionary with a zero flow per upstream source.
            ' States therefore never share one LinkFlows instance.
            For timestep As Integer = 0 To Me._network.InputData.TimeSteps - 1
                Dim flows As New Dictionary(Of SignalizedLinkSource, Double)()
                For Each listLaneCurrentAccel As SignalizedLinkSource In MyBase._upstreamSources
                    flows.Add(listLaneCurrentAccel, 0R)
                Next
                ' After the loop, the controller's LinkFlows refers to the dictionary of the last
                ' timestep.
                Me.LinkFlows = flows
                Me.States(timestep).SetOutFlow(0R)
                Me.States(timestep).SetInflow(0R, flows)
                Me.States(timestep).SetInFlow(0R)
                ' Values has one slot per timestep, so each state carries a full cycle of values.
                Me.States(timestep).Values = New Double(Me._network.InputData.TimeSteps - 1) {}
                For index As Integer = 0 To Me._network.InputData.TimeSteps - 1
                    Me.States(timestep).Values(index) = 0.0R
                Next
            Next
        End Sub

        Public Overrides Sub BeginTimestep()
            MyBase.BeginTimestep()
            ' Clock indices select the state objects. PreviousState is whatever the clock reports
            ' as the previous timestep, including wrap-around at the cycle start.
            Me.PreviousState = Me.States(Me._stopline.Clock.PreviousTimestep)
            Me.CurrentState = Me.States(Me._stopline.Clock.CurrentTimestep)
        End Sub

        Public Overrides Sub PrepareTimestep()
            ' CarryOver restarts at zero each timestep, and the previous state's Values array is
            ' copied whole into the current one, so Values carries forward from one timestep to
            ' the next.
            Me.CarryOver = 0R
            'Vbmxed flows
            Array.Copy(Me.PreviousState.Values, Me.CurrentState.Values, Me._network.InputData.TimeSteps)
        End Sub

        ''' <summary>
        ''' Reports the current state's _inFlow, which CommitEntryOutFlow last set or ApplyCarryOver
        ''' last overwrote.
        ''' </summary>
        Public Overrides Function GetQueue() As Double
            Return Me.CurrentState._inFlow
        End Function

        Public Overrides Sub UpdateFlows(ByVal baseFlow As Double, ByVal extraFlow As Double)
            Me.CurrentState.SetOutFlow(baseFlow + extraFlow)
        End Sub

        ''' <summary>
        ''' Total inflow is a base flow plus one arriving flow per upstream source. With no upstream
        ''' sources the base is the entry flow for the current timestep; otherwise it is the uniform
        ''' flow per second.
        ''' </summary>
        Public Sub UpdateLinkFlows()
            Dim total As Double = 0R
            Dim newFlows As New Dictionary(Of SignalizedLinkSource, Double)(Me.CurrentState.LinkFlows)

            If MyBase._upstreamSources.Count = 0 Then
                If FeatureFlags.EnableFeature1 Then
                    ' Under the feature flag, the hourly entry flow is rounded to a whole number
                    ' away from zero before conversion, so 0.5 becomes 1 and 2.5 becomes 3, where
                    ' default banker's rounding would give 0 and 2.
                    total += New FrameworkModelUnits.Flow.UnitFlowPCU(Math.Round(Me._inputData.CurrentEntryFlow.GetFlow(StoplineVbmixed.Clock.CurrentTimestep).hour, MidpointRounding.AwayFromZero), Kind.Hours).second
                Else
                    total += CType(Me._inputData.CurrentEntryFlow.GetFlow(StoplineVbmixed.Clock.CurrentTimestep), FrameworkModelUnits.Flow.UnitFlowPCU).second
                End If
            Else
                total += Me._inputData.UniformFlow.second
            End If

            For Each listLaneCurrentAccel As SignalizedLinkSource In MyBase._upstreamSources
                ' Indexing throws if the previous state's LinkFlows lacks this source. Initialize
                ' guarantees the key for every source.
                Dim previousFlow As Double = Me.PreviousState.LinkFlows(listLaneCurrentAccel)
                Dim flow As Double
                ' UseChileanPdm chooses dispersion over the window. Otherwise exponential smoothing is
                ' used.
                If Me._network.InputData.UseChileanPdm Then
                    flow = Me.ComputeDispersedFlow(listLaneCurrentAccel, previousFlow)
                Else
                    flow = Me.ComputeSmoothedFlow(listLaneCurrentAccel, previousFlow)
                End If
                newFlows(listLaneCurrentAccel) = flow
                total += flow
            Next
            Dim oldFlows As Dictionary(Of SignalizedLinkSource, Double) = Me.CurrentState.LinkFlows
            ' The copied dictionary becomes the current state's LinkFlows, so the previous state's
            ' dictionary is never modified.
            Me.CurrentState.SetInflow(total, newFlows)
            newFlows = oldFlows
        End Sub

        ''' <summary>
        ''' Exponential smoothing of the upstream out flow, looked back by the dispersion start in
        ''' whole timesteps. Example: TimeSteps 60, CurrentTime 5, offset 8 gives timestep 57. With
        ''' factor 0.4, upstream flow 0.5 and previous flow 0.2, the result is 0.2 + 0.12 = 0.32.
        ''' </summary>
        Private Function ComputeSmoothedFlow(ByVal source As SignalizedLinkSource, ByVal previousFlow As Double) As Double
            Dim timestepCount As Integer = Me._network.InputData.TimeSteps
            Dim currentTime As Integer = StoplineVbmixed.Clock.CurrentTime
            Dim offset As Integer = CInt(Duration.Divide(source.InputData._dispersionStart, Me._network.InputData.TimestepLength))
            ' VB Mod keeps the sign of the dividend. The second Mod adds TimeSteps once more to
            ' lift a negative remainder into range.
            Dim shifted As Integer = (currentTime + timestepCount - offset) Mod timestepCount
            Dim smoothing As Double = source.InputData._dispersionFactor
            Dim timestep As Integer = (timestepCount + shifted) Mod timestepCount
            Dim upstreamFlow As Double = source.UpstreamLink._stoplineStates(timestep).getSomeKindOfUnifiedResultOutFlow * source.InputData.FlowMultiplier
            Return smoothing * upstreamFlow + (1.0 - smoothing) * previousFlow
        End Function

        ''' <summary>
        ''' Triangular dispersion of upstream out flow centred at shifted - spread. The weights
        ''' total (spread + 1)², so a constant upstream flow comes back unchanged.
        ''' </summary>
        Private Function ComputeDispersedFlow(ByVal source As SignalizedLinkSource, ByVal previousFlow As Double) As Double
            Dim timestepCount As Integer = Me._network.InputData.TimeSteps


            Dim currentTime As Integer = StoplineVbmixed.Clock.CurrentTime

            Dim timeOffsetSeconds As Double = Duration.Divide(source.InputData._dispersionStart, Me._network.InputData.TimestepLength)

            Dim offset As Integer = CInt(timeOffsetSeconds)
            Dim shifted As Integer = ModuloWrapper.WrapIntoRange(currentTime + timestepCount - offset, timestepCount)
            Dim timestep As Integer = ModuloWrapper.WrapIntoRange(timestepCount + shifted, timestepCount)
            Dim upstreamFlow As Double = source.UpstreamLink._stoplineStates(timestep).getSomeKindOfUnifiedResultOutFlow * source.InputData.FlowMultiplier
            ' spread is the cruise time minus the start offset, in whole timesteps, and sets the
            ' kernel's half-width.
            Dim spread As Integer = CInt(Duration.Divide(source.InputData._cruiseTime, Me._network.InputData.TimestepLength)) - offset
            ' Normaliser matching the kernel weights: spread+1 at the centre, plus spread,
            ' spread-1 … 0 on each side. Together these sum to (spread+1)².
            Dim weight As Double = 1.0R / (1 + spread) ^ 2
            Dim laterSum As Double = 0.0R
            Dim earlierSum As Double = 0.0R
            Dim centreSum As Double = 0.0R
            ' Example with spread 1: weight 1/4, the later term uses shifted weighted 1 (shifted+1
            ' gets weight 0), and the earlier term uses shifted-2 weighted 1. The result is
            ' (f(s-2) + 2f(s-1) + f(s)) / 4. With spread 0, only the centre at shifted counts,
            ' with weight 1.
            For k As Integer = 1 To spread + 1
                timestep = ModuloWrapper.WrapIntoRange(timestepCount + (shifted + k - spread), timestepCount)
                upstreamFlow = source.UpstreamLink._stoplineStates(timestep).getSomeKindOfUnifiedResultOutFlow * source.InputData.FlowMultiplier
                laterSum = laterSum + (spread + 1 - k) * upstreamFlow
                timestep = ModuloWrapper.WrapIntoRange(timestepCount + (shifted - k - spread), timestepCount)
                upstreamFlow = source.UpstreamLink._stoplineStates(timestep).getSomeKindOfUnifiedResultOutFlow * source.InputData.FlowMultiplier
                earlierSum = earlierSum + (spread + 1 - k) * upstreamFlow
            Next
            timestep = ModuloWrapper.WrapIntoRange(timestepCount + (shifted - spread), timestepCount)
            upstreamFlow = source.UpstreamLink._stoplineStates(timestep).getSomeKindOfUnifiedResultOutFlow * source.InputData.FlowMultiplier
            centreSum = (spread + 1) * upstreamFlow
            Return weight * (laterSum + earlierSum + centreSum)
        End Function

        ''' <summary>
        ''' Writes CarryOver, which PrepareTimestep zeroes at the start of each timestep, into the
        ''' current state through its single-argument SetInFlow.
        ''' </summary>
        Public Sub ApplyCarryOver()
            Me.CurrentState.SetInFlow(Me.CarryOver)
        End Sub

        ''' <summary>
        ''' One LinkTimestep per timestep, all in per-second PCU: the out flow, the committed Inflow
        ''' and the _inFlow value, with occupancy always zero.
        ''' </summary>
        Public Overrides Sub BuildResults(ByVal keepResults As Boolean)
            Dim results As New ArrayList()
            For timestep As Integer = 0 To Me._network.InputData.TimeSteps - 1
                Dim outFlowPcu As New FrameworkModelUnits.Flow.UnitFlowPCU(Me._stoplineStates(timestep)._outFlow, Kind.Seconds)
                Dim inflowPcu As New FrameworkModelUnits.Flow.UnitFlowPCU(Me.States(timestep).Inflow, Kind.Seconds)
                Dim unifiedFlowPcu As New FrameworkModelUnits.Flow.UnitFlowPCU(Me.States(timestep)._inFlow, Kind.Seconds)
                Dim occupancyValue As Occupancy = Occupancy.Zero
                Dim item As New LinkTimestep(outFlowPcu, inflowPcu, unifiedFlowPcu, occupancyValue, keepResults)
                results.Add(item)
            Next
            Me._results = New LinkQueueResults(Me._network.InputData, Me, results, keepResults)
        End Sub

        ''' <summary>
        ''' Rebuilds both pending totals from zero: uniform flow per second, plus the unrounded
        ''' entry flow when there are no upstream sources. Unlike UpdateLinkFlows, this method adds
        ''' the uniform flow in both cases and applies no feature-flag rounding.
        ''' </summary>
        Public Sub AddUniformFlowAtTimestep(ByVal timestep As Integer)
            Dim state As TimestepFlowState = Me.States(timestep)
            state.PendingUniformFlow = 0.0R
            state.PendingInflow = 0.0R
            state.PendingInflow += Me._inputData.UniformFlow.second
            state.PendingUniformFlow += Me._inputData.UniformFlow.second
            If MyBase._upstreamSources.Count = 0 Then
                state.PendingInflow += CType(Me._inputData.CurrentEntryFlow.GetFlow(timestep), FrameworkModelUnits.Flow.UnitFlowPCU).second
                state.PendingUniformFlow += CType(Me._inputData.CurrentEntryFlow.GetFlow(timestep), FrameworkModelUnits.Flow.UnitFlowPCU).second
            End If
        End Sub

        ''' <summary>
        ''' Queues share of each upstream timestep's _inFlow and releases releaseRate of the queue
        ''' into the timestep offset steps later. Example: releaseRate 0.5, with 2 arriving at the
        ''' first step, releases 1, then 0.5, then 0.25 into successive targets.
        ''' </summary>
        Public Sub PropagateFlow(ByVal offset As Integer, ByVal upstream As GivewayController, ByVal share As Double, ByVal releaseRate As Double)
            Dim timestepCount As Integer = Me._network.InputData.TimeSteps
            Dim remaining As Double = 0R
            Dim target As Integer = 0
            For timestep As Integer = 0 To Me._network.InputData.TimeSteps - 1
                target = ModuloWrapper.WrapIntoRange(timestep + offset, timestepCount)
                Dim flow As Double = CType(upstream.States(timestep), TimestepFlowState)._inFlow * share
                ' The full arriving share goes into PendingUniformFlow at its own timestep. In
                ' total, PendingInflow receives the same amount, only later.
                Me.States(timestep).PendingUniformFlow = Me.States(timestep).PendingUniformFlow + flow
                remaining = remaining + flow
                Dim released As Double = remaining * releaseRate
                Me.States(target).PendingInflow += released
                remaining = remaining - released
            Next

            ' Queued flow keeps draining into following timesteps, wrapping round the cycle. The
            ' loop ends only because each pass removes releaseRate of the remainder, so
            ' releaseRate must be greater than zero.
            While remaining > Me._flowTolerance

                target = ModuloWrapper.WrapIntoRange(target + 1, timestepCount)
                Dim releasedLater As Double = remaining * releaseRate
                Me.States(target).PendingInflow = Me.States(target).PendingInflow + releasedLater
                remaining = remaining - releasedLater
            End While
            ' The residue below tolerance is added to the last target, so no propagated flow is
            ' lost.
            Me.States(target).PendingInflow = Me.States(target).PendingInflow + remaining
        End Sub

        ''' <summary>
        ''' Flow released at timestep after waiting for a gap. Upstream flow that arrived index
        ''' steps before the shifted time counts with probability gapProbability × (1 -
        ''' gapProbability)^index.
        ''' </summary>
        Public Sub PropagateGivewayFlow(ByVal timestep As Integer, ByVal upstream As GivewayController, ByVal offset As Integer, ByVal gapProbability As Double, ByVal share As Double)
            Dim timestepCount As Integer = Me._network.InputData.TimeSteps
            ' offset must not exceed timestep + TimeSteps, or Mod returns a negative index.
            Dim shifted As Integer = (timestep + timestepCount - offset) Mod timestepCount
            Dim notAccepted As Double = 1.0R
            Dim total As Double = 0.0R
            For index As Integer = 0 To Me._network.InputData.TimeSteps - 1

                Dim sourceTimestep As Integer = (timestepCount + shifted - index) Mod timestepCount
                ' Example with gapProbability 0.5: successive earlier arrivals are weighted 0.5,
                ' 0.25, 0.125 and so on. Only TimeSteps terms are summed.
                Dim flow As Double = CType(upstream.States(sourceTimestep), TimestepFlowState)._inFlow * share * notAccepted * gapProbability
                total += flow
                notAccepted *= 1.0 - gapProbability
            Next
            ' Totals at or below the tolerance are zeroed before they reach PendingInflow.
            If total <= Me._flowTolerance Then
                total = 0.0R
            End If
            Me.States((timestep + 0) Mod timestepCount).PendingInflow += total
            ' The undelayed upstream share for this timestep is added both to the live out flow
            ' and to PendingUniformFlow. CommitTimestep later overwrites _outFlow with
            ' PendingUniformFlow.
            Me.States(timestep Mod timestepCount)._outFlow += CType(upstream.States(timestep Mod timestepCount), TimestepFlowState)._inFlow * share
            Me.States(timestep Mod timestepCount).PendingUniformFlow += CType(upstream.States(timestep Mod timestepCount), TimestepFlowState)._inFlow * share
        End Sub

        ''' <summary>
        ''' Publishes the accumulated pending inflow and uniform flow for one timestep. Call it only
        ''' after all propagation into that timestep is done.
        ''' </summary>
        Public Sub CommitTimestep(ByVal timestep As Integer)
            Dim state As TimestepFlowState = Me.States(timestep)
            state.CommitInflow()
            state.CommitOutflow()
        End Sub

        ''' <summary>
        ''' Separate from CommitTimestep, so _inFlow, which other controllers read as upstream flow,
        ''' can be published at a different point in the sequence.
        ''' </summary>
        Public Sub CommitEntryOutFlow(ByVal timestep As Integer)
            Dim state As TimestepFlowState = Me.States(timestep)
            state.CommitUnifiedOutFlow()
        End Sub

        ''' <summary>
        ''' Zeroes pending and live flows in every timestep state. Backlog, LinkFlows and Values
        ''' keep their values.
        ''' </summary>
        Public Sub ClearAllPending()
            For timestep As Integer = 0 To Me._network.InputData.TimeSteps - 1
                Dim state As TimestepFlowState = Me.States(timestep)
                state.ClearPending()
            Next
        End Sub
    End Class
End Namespace

Namespace TransytModel.TrafficModel.TRANSYT

    ''' <summary>
    ''' Flare rooted at a StoplineModel. Its root is exposed both with that type, for ranking and
    ''' offsets, and as a Cpdm.Stoplines.Approach.
    ''' </summary>
    Public Class VbFlareInternal
        Inherits VbFlare

        Private _rootStopline As StoplineModel

        Public ReadOnly Property RootStoplinePdm As StoplineModel
            Get
                Return Me._rootStopline
            End Get
        End Property

        Public Overrides ReadOnly Property RootStopline As Cpdm.Stoplines.Approach
            Get
                Return Me._rootStopline
            End Get
        End Property

        Public Sub New(ByVal rootStoplineIn As StoplineModel)
            Me._rootStopline = rootStoplineIn
        End Sub
    End Class

    ''' <summary>
    ''' Flare with downstream flares. Once RankDownstreams has run, it exposes the downstream
    ''' stoplines with the smallest, second and largest summed _linkCapacity, and it answers
    ''' per-timestep flow and capacity queries about its root stopline.
    ''' </summary>
    Public MustInherit Class VbFlare
        Public Const Tolerance As Double = 0.000001

        Private _shortest As VbFlareInternal

        Private _middle As VbFlareInternal

        Private _largest As VbFlareInternal

        Private _downstreams As IList(Of VbFlareInternal)

        Public MustOverride ReadOnly Property RootStopline As Cpdm.Stoplines.Approach

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Must be called before ComputeOffset or the ranked properties, because they read
        ''' _downstreams and the ranked fields it sets.
        ''' </summary>
        Public Sub RankDownstreams(ByVal downstreamsIn As IList(Of VbFlareInternal))
            Me._downstreams = downstreamsIn
            Dim lengths As New Dictionary(Of VbFlareInternal, Double)()
            For Each flare As VbFlareInternal In Me.Downstreams
                ' A flare that has children is not ranked itself. Each child with _isSignalControlled set is
                ' ranked by its own _linkCapacity plus its parent's. Every downstream flare's
                ' Downstreams must already be set, or Count throws.
                If flare.Downstreams.Count > 0 Then
                    For Each child As VbFlareInternal In flare.Downstreams
                        If child.RootStoplinePdm.InputData._isSignalControlled Then
                            ' The indexer assignment means a child reached twice keeps the sum
                            ' from the last parent visited.
                            lengths(child) = child.RootStoplinePdm.InputData._linkCapacity.value + flare.RootStoplinePdm.InputData._linkCapacity.value
                        End If
                    Next
                    Continue For
                End If
                If flare.RootStoplinePdm.InputData._isSignalControlled Then
                    lengths(flare) = flare.RootStoplinePdm.InputData._linkCapacity.value
                End If
            Next
            ' Sorted ascending by summed value. Example: leaf A with 10 and parent P with 20 whose
            ' signal-controlled child C has 5 gives A=10 and C=25. Shortest is then A, while
            ' middle and largest are both C.
            Dim ranked As IEnumerable(Of VbFlareInternal) = lengths.OrderBy(Function(pair) pair.Value).Select(Function(pair) pair.Key)
            ' ElementAtOrDefault returns Nothing when too few are ranked. With one entry, shortest
            ' and largest are the same flare; with more than three, the ones between second and
            ' last are not kept.
            Me._shortest = ranked.ElementAtOrDefault(0)
            Me._middle = ranked.ElementAtOrDefault(1)
            Me._largest = ranked.LastOrDefault()
        End Sub

        Public ReadOnly Property Downstreams As IList(Of VbFlareInternal)
            Get
                Return Me._downstreams
            End Get
        End Property

        ''' <summary>
        ''' Nothing until RankDownstreams has found at least one signal-controlled flare.
        ''' </summary>
        Public ReadOnly Property ShortestStopline As StoplineModel
            Get
                If Me._shortest IsNot Nothing Then
                    Return Me._shortest.RootStoplinePdm
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property LargestStopline As StoplineModel
            Get
                If Me._largest IsNot Nothing Then
                    Return Me._largest.RootStoplinePdm
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property MiddleStopline As StoplineModel
            Get
                If Me._middle IsNot Nothing Then
                    Return Me._middle.RootStoplinePdm
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns a whole-number value derived from _linkCapacity for the given stopline, searched
        ''' among the downstream flares and their children.
        ''' </summary>
        Public Function ComputeOffset(ByVal stopline As Cpdm.Stoplines.Approach) As Integer
            Dim offset As Integer
            ' With exactly three downstreams, the stopline's own _linkCapacity is returned without
            ' checking that it belongs to them.
            If Me._downstreams.Count = 3 Then
                offset = CInt(stopline.InputData._linkCapacity.value)
            Else
                ' A matching signal-controlled top-level flare returns its own value and ends the
                ' search before its children are checked.
                For Each flare As VbFlareInternal In Me._downstreams
                    Dim root As Cpdm.Stoplines.Approach = flare.RootStoplinePdm
                    If root.InputData._isSignalControlled AndAlso root.Equals(stopline) Then
                        Return CInt(stopline.InputData._linkCapacity.value)
                    End If
                    If flare.Downstreams IsNot Nothing Then
                        For Each child As VbFlareInternal In flare.Downstreams
                            Dim childRoot As Cpdm.Stoplines.Approach = child.RootStoplinePdm
                            If childRoot.InputData._isSignalControlled AndAlso childRoot.Equals(stopline) Then
                                ' A child's value is its parent's value split evenly across the
                                ' parent's children plus its own. Example: parent 30 with 2
                                ' children and child 12 gives 15 + 12 = 27. CInt rounds the
                                ' floating result to the nearest integer.
                                Return CInt(root.InputData._linkCapacity.value / flare.Downstreams.Count + childRoot.InputData._linkCapacity.value)
                            End If
                        Next
                    End If
                Next
            End If
            ' Reached with 0 when no signal-controlled flare matches.
            Return offset
        End Function

        ''' <summary>
        ''' Reads the go flow at the root's clock current timestep and compares it with Tolerance
        ''' (1e-6).
        ''' </summary>
        Public Function HasNoGoFlow(ByVal timestep As Integer) As Boolean
            Return RootStopline.Timesteps(RootStopline.Clock.CurrentTimestep).ResultGoFlow < Tolerance
        End Function

        ''' <summary>
        ''' True only when the go flow at timestep is below Tolerance and the capacity entry at that
        ''' timestep is positive. Both sides are evaluated, because And does not short-circuit.
        ''' </summary>
        Public Function IsBlockedWithDemand(ByVal timestep As Integer) As Boolean
            Return RootStopline.Timesteps(timestep).ResultGoFlow < Tolerance And RootStopline.State._timestepCapacities(timestep) > 0R
        End Function

        ''' <summary>
        ''' Uses the clock's CurrentTime passed through WrapIntoRange with TimeSteps, and a stricter
        ''' threshold of 1e-8.
        ''' </summary>
        Public Function IsQueueEmptyNow(ByVal timestep As Integer) As Boolean
            Return RootStopline.State._timestepCapacities(ModuloWrapper.WrapIntoRange(RootStopline.Clock.CurrentTime, RootStopline.Network.InputData.TimeSteps)) < 0.00000001
        End Function

        ''' <summary>
        ''' Same check for a caller-given timestep, wrapped with WrapIntoRange, but against
        ''' Tolerance (1e-6).
        ''' </summary>
        Public Function IsQueueEmpty(ByVal timestep As Integer) As Boolean
            Return RootStopline.State._timestepCapacities(ModuloWrapper.WrapIntoRange(timestep, RootStopline.Network.InputData.TimeSteps)) < Tolerance
        End Function
    End Class

End Namespace
