' Abstract base for one simulated stopline approach in a time-stepped flow model. It keeps a
' cyclic array of per-timestep flow states addressed through Clock, the links that feed the
' stopline, and accumulators that decide when warm-up has converged. A step runs in this order:
' UpdateLinkTimesteps points PreviousFlow and CurrentFlow at the clock's slots,
' ComputeUpstreamFlows feeds each link, and ApplyFlowToLastTimestep writes the computed go flow
' into CurrentFlow. Subclasses supply Prepare, Simulate, UpdateFlows, ComputeFlow and
' ComputeLinkFlow. SetStopline must be called before any give-way capacity is computed, because
' that path reads _stopline without a null check.
Imports App.NetworkSimulation
Imports App.Stoplines
Imports Model.Pedestrians

Namespace Cpdm.Stoplines
Public MustInherit Class Approach
    Implements IStopline

    'Stores Timestep Information (Previous, Current, Next)
    Public ReadOnly Clock As New SimulationClock

    'Time Variables
    '**************
    Public State As FlowDistributor
    '**************
    'Flows Independent Links Dependent
    '*********************************
    Public ConflictingApproaches As New List(Of Approach)
    '*********************************
    Protected _inputData As NetworkModel.CtmLink
    '* Inputted Network Data
    '**********************
    Protected _network As NetworkSimulator

    'Network Variables 
    '*****************
    Protected _approachLinks As New List(Of StoplineBase)
    '*****************
    'An Array (With Dim Timesteps) Of FlowStateBase's (A Set And Timestep) To Hold Data. 
    '********************************************************************************
    Protected _stopline As StoplineVisibility = Nothing
    ''' <summary>
    ''' One state per model timestep, indexed 0 to the network's TimeSteps minus 1; it must be
    ''' assigned before InitializeRun or UpdateLinkTimesteps run, and Run and Dispose set it back to
    ''' Nothing.
    ''' </summary>
    Public Timesteps() As FlowStateBase

    Public PreviousFlow As FlowStateBase
    Public CurrentFlow As FlowStateBase
    '********************************************************************************

    'Results and Warm-up Variables
    '*****************************
    Protected _results As App.Stopline.Timesteps.IStoplineDetailedResults
    '*****************************
    'These Termed Recording Use To Determine End Of Warm-up
    Protected _demandErrorSq As Double
    Protected _supplyErrorSq As Double
    ''' <summary>
    ''' Both resets set this to True and CheckConvergence can only clear it, so it stays True only
    ''' if every check since the last reset converged.
    ''' </summary>
    Protected _warmedUp As Boolean
    Protected _demandChange As Double
    Protected _supplyChange As Double
    Protected _demandTotal As Double
    Protected _supplyTotal As Double
    '***************************************************


    Public BaseOutFlow As Double = 0

    Public MustOverride Sub Prepare()
    Public MustOverride Sub Simulate()
    Public MustOverride Sub UpdateFlows(ByVal time As Double)
    Public MustOverride Function ComputeFlow(ByVal time As Double, ByVal timestep As Int32, ByVal source As Approach) As GivewayCtm.OutflowTargets
    Protected MustOverride Function ComputeLinkFlow(ByVal link As StoplineBase) As FrameworkModelUnits.Flow.UnitFlowPCU
    Public MustOverride Sub SetRecording(ByVal recording As Boolean)

    Public ReadOnly Property WarmedUp() As Boolean
        Get
            Return _warmedUp
        End Get
    End Property
    Public ReadOnly Property InputData() As NetworkModel.CtmLink Implements IStopline.InputData
        Get
            Return _inputData
        End Get
    End Property
    ReadOnly Property results() As App.Stopline.Timesteps.IStoplineDetailedResults Implements IStopline.results
        Get
            Return _results
        End Get
    End Property
    Public ReadOnly Property links() As ICollection(Of StoplineBase)
        Get
            Return _approachLinks
        End Get
    End Property
    Public ReadOnly Property Network() As NetworkSimulator
        Get
            Return _network
        End Get
    End Property

    Private ReadOnly Property IStopline_Network() As INetwork Implements IStopline.Network
        Get
            Return _network
        End Get
    End Property

    Sub New(ByVal networkIn As NetworkSimulator, ByVal inputDataIn As NetworkModel.CtmLink)
        _inputData = inputDataIn
        _network = networkIn
    End Sub
    ''' <summary>
    ''' Must run before ApplyFlowToLastTimestep or UpdateOutFlow in a step, since those read
    ''' CurrentFlow, which is only assigned here.
    ''' </summary>
    Overridable Sub UpdateLinkTimesteps()

        PreviousFlow = Timesteps(Clock.PreviousTimestep)
        CurrentFlow = Timesteps(Clock.CurrentTimestep)

        '4 Link Data
        '***********
        For Each link As StoplineBase In links
            link.BeginTimestep()
        Next
    End Sub
    Sub SetStopline(ByVal stopline As StoplineVisibility)
        _stopline = stopline
    End Sub
    ''' <summary>
    ''' Same zeroing as the end of InitializeRun, but link and timestep states are left untouched,
    ''' so a new convergence pass can start without losing simulated flows.
    ''' </summary>
    Sub ResetAccumulators()
        'Record
        _supplyErrorSq = 0 : _demandErrorSq = 0
        _demandTotal = 0 : _supplyTotal = 0
        _demandChange = 0 : _supplyChange = 0
        'Set Warmed Up To True
        _warmedUp = True
    End Sub

    ''' <summary>
    ''' Clears every timestep state and every link's states before the accumulators, so a new run
    ''' starts from empty queues and flows.
    ''' </summary>
    Overridable Sub InitializeRun()
        'Previous, Current, Next Increment
        For timestep As Int32 = 0 To _network.InputData.TimeSteps - 1
            Timesteps(timestep).Reset()
        Next
        For Each link As StoplineBase In _approachLinks
            link.ResetAllStates()
            link.Initialize()
        Next
        'Set Warmed Up To True
        _warmedUp = True
        'Record
        _supplyErrorSq = 0 : _demandErrorSq = 0
        _demandTotal = 0 : _supplyTotal = 0 : _demandChange = 0 : _supplyChange = 0
    End Sub

    Sub AddDemand(ByVal errorSq As Double, ByVal total As Double, ByVal change As Double)
        _demandErrorSq += errorSq
        _demandTotal += total
        _demandChange += change
    End Sub
    Sub AddSupply(ByVal errorSq As Double, ByVal total As Double, ByVal change As Double)
        _supplyErrorSq += errorSq
        _supplyTotal += total
        _supplyChange += change
    End Sub
    ''' <summary>
    ''' With a positive tolerance the test is relative: accumulated change divided by accumulated
    ''' total. With zero or negative tolerance it is absolute: root-mean-square error per timestep
    ''' against a fixed 0.01.
    ''' </summary>
    Function IsConverged(ByVal tolerance As Double) As Boolean
        If tolerance > 0 Then
            Dim demandRatio As Double = _demandChange / _demandTotal, supplyRatio As Double = _supplyChange / _supplyTotal
            If demandRatio > tolerance Or supplyRatio > tolerance Then Return False
        Else
            ' Example: _demandErrorSq of 0.036 over 90 timesteps gives sqrt(0.0004) = 0.02, which
            ' is above 0.01, so the approach is not converged.
            Dim timestepCount As Int32 = _network.InputData.TimeSteps, demandRms As Double = Math.Sqrt(_demandErrorSq / timestepCount), supplyRms As Double = Math.Sqrt(_supplyErrorSq / timestepCount)
            If demandRms > 10 ^ -2 Or supplyRms > 10 ^ -2 Then Return False
        End If

        Return True
    End Function
    Overridable Sub CheckConvergence(ByVal tolerance As Double)
        If IsConverged(tolerance) = False Then
            _warmedUp = False
        Else
            'Warmed Up
        End If
    End Sub
    ''' <summary>
    ''' Releases the timestep array and both flow pointers, so UpdateLinkTimesteps cannot run again
    ''' until Timesteps is assigned anew.
    ''' </summary>
    Overridable Sub Run() Implements IStopline.Run
        Timesteps = Nothing
        PreviousFlow = Nothing
        CurrentFlow = Nothing
    End Sub

    ''' <summary>
    ''' Disposes links and results, then drops every reference; any later call that reads the
    ''' network, links or stopline will fail.
    ''' </summary>
    Public Sub Dispose() Implements IStopline.Dispose
        'Link Similar
        If _approachLinks IsNot Nothing Then
            For Each link As StoplineBase In _approachLinks
                DirectCast(link, IStoplineSet).Dispose()
            Next
        End If

        If Not results Is Nothing Then
            results.Dispose()
        End If

        _inputData = Nothing
        _network = Nothing
        _approachLinks = Nothing
        Timesteps = Nothing
        _results = Nothing
        _stopline = Nothing
    End Sub

    ''' <summary>
    ''' The capacity is stored per second, in both ResultGoFlow and FlowSum; UpdateOutFlow may later
    ''' replace FlowSum with BaseOutFlow.
    ''' </summary>
    Sub ApplyFlowToLastTimestep()
        Dim goFlow As FrameworkModelUnits.Flow.UnitFlowPCU = ComputeGoFlow()

        CurrentFlow.SetResultGoFlow(goFlow.second)
        CurrentFlow.FlowSum = goFlow.second

    End Sub
    Private Function ComputeGoFlow() As FrameworkModelUnits.Flow.UnitFlowPCU

        Dim current As FlowStateBase = CurrentFlow

        ' Pedestrian crossings skip all vehicle capacity logic and use the crossing calculator for
        ' the current timestep and time.
        If TypeOf Me Is PedestrianStopline Then
            Return Model.PedestrianCrossing.CrossingFlowCalculator.ComputeCrossingFlow(DirectCast(Me, PedestrianStopline), Clock.CurrentTimestep, Clock.CurrentTime)
        Else
            ' A disabled input gives the right-turn-on-red flow when that option is set, and zero
            ' otherwise.
            If current.Input._isEnabled = False Then
                If InputData.IsRightTurnOnRed Then
                    Return InputData.RightTurnTrafficFlow
                Else
                    Return FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                End If

            Else
                ' Non-give-way stoplines use the fixed default flow; only give-way stoplines get
                ' the capacity blend below.
                If InputData._isGiveway = False Then Return current.Input._defaultFlow

                Dim totalFlow As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Zero

                For Each link As StoplineBase In links
                    totalFlow = FrameworkModelUnits.Flow.UnitFlowPCU.Add(totalFlow, link.InputData.Flow.pcu)
                Next

                Dim inverseCapacity As Double = 0.0
                Dim capacityFixed As Boolean = False
                Dim fixedCapacity As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Zero

                ' Capacity is a flow-weighted harmonic mean of the link capacities. Example: flows
                ' 300 and 100 pcu/h with capacities 600 and 400 give proportions 0.75 and 0.25, so
                ' the inverse is 0.75/600 + 0.25/400 = 0.001875 and the capacity is about 533
                ' pcu/h.
                For Each link As StoplineBase In links
                    Dim linkCapacity As FrameworkModelUnits.Flow.UnitFlowPCU = GetLinkCapacity(link)
                    Dim proportion As Double = link.InputData.Flow.pcu.hour / totalFlow.hour

                    ' The division above yields NaN when total flow is zero; this replaces it with
                    ' an equal share for each link.
                    If totalFlow.hour = 0 Then proportion = 1 / links.Count

                    inverseCapacity = inverseCapacity + proportion / linkCapacity.hour

                    ' A link that carries flow but has no capacity forces the whole stopline to
                    ' zero, so 1/inverseCapacity is never used.
                    If linkCapacity.hour = 0 And proportion <> 0 Then
                        capacityFixed = True
                        fixedCapacity = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                        Exit For
                    End If

                    ' A single link that carries all the flow uses its own capacity directly,
                    ' which avoids rounding in the harmonic sum.
                    If proportion = 1 Then
                        capacityFixed = True
                        fixedCapacity = linkCapacity
                        Exit For
                    End If
                Next

                Cpdm.Timing.ModuloWrapper.WrapIntoRange(Clock.CurrentTime, 90)
                Dim capacity As New FrameworkModelUnits.Flow.UnitFlowPCU(1D / inverseCapacity, Cpdm.Units.Kind.Hours)

                If capacityFixed Then capacity = fixedCapacity

                ' Visibility ratio is the restricting stopline's summed previous inflow over its
                ' current go flow, and the calculator then scales capacity by it.
                If _stopline.InputData.VisibilityRestricted Then
                    Dim restrictingFlow As Double = 0
                    Dim restrictingGoFlow As Double = _stopline.VisibilityRestrictedByStopline.CurrentFlow.ResultGoFlow

                    For Each restrictingLink As StoplineBase In _stopline.VisibilityRestrictedByStopline.links
                        restrictingFlow = restrictingFlow + restrictingLink._currentState._previousInFlow
                    Next

                    Dim visibilityRatio As Double = restrictingFlow / restrictingGoFlow

                    ' Zero go flow maps to 999999, but the next line runs after it, so zero inflow
                    ' still gives 0 even when both are zero.
                    If restrictingGoFlow = 0 Then visibilityRatio = 999999
                    If restrictingFlow = 0 Then visibilityRatio = 0
                    capacity = GapAnalysis.GiveWayCapacityCalculator.ApplyVisibility(visibilityRatio, capacity)
                End If

                ' Guards against any NaN or infinite capacity left by the divisions above, for
                ' example when inverseCapacity stays zero.
                If Double.IsNaN(capacity.hour) Or Double.IsInfinity(capacity.hour) Then Throw New Exception("ERROR: Unable to Calculate Give Way Capacity!")
                Return capacity

            End If
        End If
    End Function

    ''' <summary>
    ''' Tolerance is sqrt(2^-52), about 1.49e-8; the per-second difference is multiplied by 3600 and
    ''' compared per hour. If potential outflow exceeds BaseOutFlow by more than that, FlowSum is
    ''' capped at BaseOutFlow, otherwise it takes ResultGoFlow.
    ''' </summary>
    Overridable Sub UpdateOutFlow()
        'Calculate Flow Tolerance
        Dim tolerance As Double = Math.Sqrt(2 ^ -52), baseFlow As Double = BaseOutFlow

        'If PotentialOutFlow Is Greater Than Tolerance Then UnitFlow Is Inputed
        If (CurrentFlow.PotentialOutFlow - baseFlow) * 3600 > tolerance Then
            CurrentFlow.FlowSum = baseFlow
        Else
            CurrentFlow.FlowSum = CurrentFlow.ResultGoFlow
        End If
    End Sub
    Sub ComputeUpstreamFlows()

        For Each link As StoplineBase In links
            Dim upstreamFlow As Double = 0, entryFlow As Double = 0

            ' Links with no upstream sources take entry flow from their entry profile at the
            ' current timestep, and upstream flow stays 0.
            If link.UpstreamSources.Count = 0 Then
                If FeatureToggles.FeatureFlags.EnableFeature1 Then
                    Dim roundedFlow As FrameworkModelUnits.Flow.UnitFlowPCU = link.InputData.CurrentEntryFlow.GetFlow(Clock.CurrentTimestep)
                    ' With the feature flag on, the hourly rate is rounded to a whole pcu per
                    ' hour, with halves going away from zero, before it is converted to per
                    ' second; for example 412.5 becomes 413.
                    roundedFlow = New FrameworkModelUnits.Flow.UnitFlowPCU(Math.Round(roundedFlow.hour, MidpointRounding.AwayFromZero), Cpdm.Units.Kind.Hours)
                    entryFlow = roundedFlow.second
                Else
                    Dim timestepFlow As FrameworkModelUnits.Flow.UnitFlowPCU = link.InputData.CurrentEntryFlow.GetFlow(Clock.CurrentTimestep)
                    entryFlow = timestepFlow.second
                End If
            Else
                ' Fed links take upstream flow as the sum of each source link's queue times its
                ' multiplier, plus the link's uniform flow as entry flow.
                For Each source As Cpdm.Sources.LinkSourceBase In link.UpstreamSources
                    upstreamFlow = upstreamFlow + source.UpstreamLink.GetQueue * source.InputData.FlowMultiplier
                Next

                Dim uniformFlow As FrameworkModelUnits.Flow.UnitFlowPCU = link.InputData.UniformFlow
                entryFlow = uniformFlow.second
            End If

            link.UpdateFlows(upstreamFlow, entryFlow)
        Next

    End Sub
    ''' <summary>
    ''' Collects each distinct approach that owns an upstream source link; the Contains check stops
    ''' one approach from being added once per shared source.
    ''' </summary>
    Sub RebuildStoplineList()
        ConflictingApproaches.Clear()
        For Each link As StoplineBase In _approachLinks
            For Each source As Cpdm.Sources.LinkSourceBase In link.UpstreamSources
                Dim upstreamApproach As Approach = source.UpstreamLink.StoplineVbmixed
                If Not ConflictingApproaches.Contains(upstreamApproach) Then ConflictingApproaches.Add(upstreamApproach)
            Next
        Next
    End Sub
    Protected Function ComputeConflictFlow(ByVal conflict As GivewayConflict) As FrameworkModelUnits.Flow.UnitFlowPCU

        Dim givewayLink As StoplineBase = conflict.GivewayLink
        Dim timestepCount As Int32 = _network.InputData.TimeSteps
        Dim currentTimestep As Int32 = Clock.CurrentTimestep
        Dim totalFlow As FrameworkModelUnits.Flow.UnitFlowPCU = FrameworkModelUnits.Flow.UnitFlowPCU.Zero

        ' The loop covers only the current timestep. It averages previous and current inflow of
        ' the give-way link and scales the result by the opposing percentage, in per-second units.
        For timestep As Int32 = currentTimestep To currentTimestep
            Dim index As Int32 = Cpdm.Timing.ModuloWrapper.WrapIntoRange(timestep + timestepCount, timestepCount)
            Dim linkState As StoplineFlowBase = givewayLink._stoplineStates(index)
            Dim timestepFlow As New FrameworkModelUnits.Flow.UnitFlowPCU(0.5 * (linkState._previousInFlow + linkState._inFlow) * conflict.Offsets.PercentOpposing, Cpdm.Units.Kind.Seconds)
            totalFlow = FrameworkModelUnits.Flow.UnitFlowPCU.Add(totalFlow, timestepFlow)
        Next

        Return totalFlow

    End Function
    Protected Function ComputeConflictRatio(ByVal conflictSet As StoplineConflicts) As Double
        Dim timestepCount As Int32 = _network.InputData.TimeSteps
        Dim maxRatio As Double = 0
        ' The window is taken from the first conflict's offsets, so the set needs at least one
        ' conflict. Example: offset 4 s, duration 6 s and a 2 s step at timestep 1 give timesteps
        ' -4 to -1, which become 86 to 89 after adding 90 timesteps.
        Dim firstTimestep As Int32 = Clock.CurrentTimestep - CInt(Cpdm.Units.Duration.Divide(Cpdm.Units.Duration.Add(conflictSet.conflicts(0).Offsets.GivewayOffset, conflictSet.conflicts(0).Offsets.GivewayDuration), _network.InputData.TimestepLength))
        Dim lastTimestep As Int32 = Clock.CurrentTimestep - CInt(Cpdm.Units.Duration.Divide(conflictSet.conflicts(0).Offsets.GivewayOffset, _network.InputData.TimestepLength))

        For timestep As Int32 = firstTimestep To lastTimestep
            Dim index As Int32 = Cpdm.Timing.ModuloWrapper.WrapIntoRange(timestep + timestepCount, timestepCount)
            Dim goFlow As Double = conflictSet.stopline.Timesteps(index).GoFlowSnapshot
            Dim conflictFlow As Double = 0

            For Each conflict As GivewayConflict In conflictSet.conflicts
                conflictFlow = conflictFlow + conflict.GivewayLink._stoplineStates(index)._previousInFlow * conflict.Offsets.PercentOpposing
            Next

            Dim ratio As Double = conflictFlow / goFlow

            ' Zero conflict flow gives 0 even when go flow is also zero. Conflict flow against
            ' zero go flow gives 999999. The largest ratio in the window is returned.
            If conflictFlow = 0 Then ratio = 0
            If goFlow = 0 And conflictFlow > 0 Then ratio = 999999

            maxRatio = Math.Max(maxRatio, ratio)
        Next

        Return maxRatio
    End Function
    ''' <summary>
    ''' Links that can give way use their unopposed maximum. Otherwise the capacity comes from
    ''' conflicts when the Rr67 option is on, is zero when the opposed maximum is zero, and else
    ''' comes from the subclass's ComputeLinkFlow.
    ''' </summary>
    Protected Function GetLinkCapacity(ByVal link As StoplineBase) As FrameworkModelUnits.Flow.UnitFlowPCU

        If link.CanGiveWay Then
            Return link.GivewayData.InputData.MaxFlowUnopposed
        Else
            If _stopline.InputData.Rr67Enabled = True Then
                Return ComputeCapacityFromConflicts(link)
            Else
                If link.GivewayData.InputData.MaxFlowOpposed.hour = 0 Then
                    Return FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                Else
                    Return ComputeLinkFlow(link)
                End If
            End If
        End If
    End Function
    Sub RecordResults(ByVal simulator As NetworkSimulator, ByVal recording As Boolean)

        results.SetResults(simulator, recording)

    End Sub
    Protected Function ComputeCapacityFromConflicts(ByVal link As StoplineBase) As FrameworkModelUnits.Flow.UnitFlowPCU

        ' Starting from saturation flow, each conflicting stopline's ratio reduces the capacity in
        ' turn; isFirst is True only for the first set, so the calculator can tell the starting
        ' value from one already reduced.
        Dim isFirst As Boolean = True
        Dim capacity As FrameworkModelUnits.Flow.UnitFlowPCU = InputData._saturationFlow

        For Each conflictSet As StoplineConflicts In link.GivewayData.ConflictsByStopline
            Dim ratio As Double = ComputeConflictRatio(conflictSet)
            capacity = GapAnalysis.GiveWayCapacityCalculator.ComputeCapacity(capacity, ratio, _stopline.InputData.Rr67TurningRadius, link.GivewayData.InputData.PercentOpposed, _stopline.InputData.Rr67Storage, isFirst)
            isFirst = False
        Next

        Return capacity

    End Function
    Public Function GetEndOfTimestepQueue() As MeasureModel.QueueState

        Return _results.EndOfTimesegmentRandomPlusOversaturatedQueue

    End Function
    ''' <summary>
    ''' Stored and returned unchanged; nothing here reads or alters it.
    ''' </summary>
    Public Function GetQueueState() As MeasureModel.QueueState
        Return _queueState
    End Function
    Public Sub SetQueueState(ByVal queueState As MeasureModel.QueueState)
        _queueState = queueState
    End Sub

    Private _queueState As MeasureModel.QueueState

End Class
End Namespace
