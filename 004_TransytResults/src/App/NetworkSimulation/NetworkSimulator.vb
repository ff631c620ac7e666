' Turns a signalized network description into linked stopline and link models, runs repeated
' signal cycles over them, and returns a network performance total. The constructor builds the
' model graph. It picks one stopline model per stopline from its model type, walk-on-red data and
' flare trees, then one link model per approach. After that it wires upstream/downstream sources,
' give-way conflicts, visibility restrictions, walk-on-red conflicts, flares and stopline groups.
' ComputeTotalPerformance applies signal timings, works out which controller streams changed, and
' runs either the link-by-link or the network simulation. Both paths build their dependency maps
' once and choose between a full and a partial run. A DependencyTracker then steers the cycles
' until warm-up, and results are recorded. Several values live across calls: the tolerance
' history, the stored stage start times, the cached maps and the global simulation step.
#Region "Imports"

Imports App.CellTransmission
Imports App.Stoplines
Imports App.Traffic.Flow
Imports Cpdm.Approaches
Imports Cpdm.Control
Imports Cpdm.Cycles
Imports Cpdm.Sources
Imports Cpdm.Stoplines
Imports Cpdm.Units
Imports FeatureToggles
Imports GivewayCtm
Imports Model.PedestrianCrossing
Imports Model.Pedestrians
Imports ModelNetworks
Imports NetworkModel
Imports SignalControl
Imports Transyt.Network.Builders
Imports TransytModel.TrafficModel.TRANSYT

#End Region

Namespace App.NetworkSimulation
Public Class NetworkSimulator
    Implements INetwork

    ''' <summary>
    ''' Warm-up flag for the link-by-link path. ProcessGivewayModels sets it to True, but the cycle
    ''' loop sets it back to False straight after, so only the check done after the warm-up cycles
    ''' decides whether the loop ends.
    ''' </summary>
    Private _allWarmedUp As Boolean = False
    ''' <summary>
    ''' Global timestep index where ProcessGivewayModel starts. It grows by TimeSteps × 2 each
    ''' link-by-link cycle, one TimeSteps block for each of that method's two passes.
    ''' </summary>
    Private _timestepCounter As Integer = 0
    ''' <summary>
    ''' Set to zero at the start of each link-by-link run and then increased by that run's cycle
    ''' count, so it holds the count for the latest run only.
    ''' </summary>
    Private _cyclesRun As Integer = 0

    ''' <summary>
    ''' Stopline order taken once from the input data. ProcessGivewayModels walks this order and
    ''' does not use the order of the tracker's list.
    ''' </summary>
    Private _orderedStoplines As List(Of CtmLink)

    ''' <summary>
    ''' Upper bound on link-by-link cycles. That loop stops here even if not every source stopline
    ''' has warmed up.
    ''' </summary>
    Private _maxWarmupCycles As Integer = 50
    Private _optimisationCycles As Integer = 50

    Private _inputData As SignalizedNetwork

    ''' <summary>
    ''' Maps each approach to its link model. Filled in the constructor, read through Links, and set
    ''' to Nothing by Dispose.
    ''' </summary>
    Private _links As Dictionary(Of NetworkModel.Approach, StoplineBase) = New Dictionary(Of NetworkModel.Approach, StoplineBase)
    ''' <summary>
    ''' Maps each stopline's input data to its stopline model. Every later lookup in this class goes
    ''' through this dictionary, so a stopline missing from it makes those lookups throw
    ''' KeyNotFoundException.
    ''' </summary>
    Private _stoplines As Dictionary(Of CtmLink, Cpdm.Stoplines.Approach) = New Dictionary(Of CtmLink, Cpdm.Stoplines.Approach)

    ''' <summary>
    ''' Stopline groups built at the end of the constructor. The map builders take them as input,
    ''' and ApplyStageUpdates applies their cycle offsets.
    ''' </summary>
    Private _nodes As List(Of StoplineGroup)

    ''' <summary>
    ''' Written only by SimulateNetwork, as the number of cycles its loop ran.
    ''' </summary>
    Private _cyclesSimulated As Integer = 0

    ''' <summary>
    ''' Becomes True when the constructor meets at least one stopline whose model type is Mixed.
    ''' </summary>
    Public HasFixedTimeStoplines As Boolean = False

    ''' <summary>
    ''' Keyed by controller stream Id. Each entry holds the start-time dictionary from the last run
    ''' where that stream counted as changed, and the next call compares against it.
    ''' </summary>
    Private _stageStartTimes As Dictionary(Of String, Dictionary(Of Integer, Integer)) = New Dictionary(Of String, Dictionary(Of Integer, Integer))

    ''' <summary>
    ''' -1 means no run has happened yet. That value forces a full simulation on the first call of
    ''' either simulation path.
    ''' </summary>
    Private _lastTolerance As Double = -1

    ''' <summary>
    ''' Shared by all instances. When it is set, SimulateNetwork writes one comma-separated line for
    ''' each resimulation pass of each timestep, and flushes the writer once its cycle loop ends.
    ''' </summary>
    Public Shared TraceWriter As System.IO.StreamWriter

    ''' <summary>
    ''' The four maps below are built on the first call of either simulation path and reused after
    ''' that. Their inputs, the stopline models and groups, are fixed once the constructor finishes.
    ''' </summary>
    Private _stoplineLinks As Dictionary(Of Cpdm.Stoplines.Approach, List(Of Cpdm.Stoplines.Approach))
    Private _conflictStoplines As Dictionary(Of Cpdm.Stoplines.Approach, List(Of Cpdm.Stoplines.Approach))
    Private _upstreamStoplines As Dictionary(Of Cpdm.Stoplines.Approach, List(Of Cpdm.Stoplines.Approach))
    Private _stoplineGroupMap As Dictionary(Of Cpdm.Stoplines.Approach, List(Of StoplineGroup))

    ''' <summary>
    ''' Global simulation step. It goes up once for each timestep of each SimulateNetwork cycle and
    ''' this class never resets it. ApplyStageUpdates takes it Mod TimeSteps to find the current
    ''' slot, for example step 125 with 60 timesteps gives slot 5.
    ''' </summary>
    Private _simulationStep As Integer = 0
    ''' <summary>
    ''' Starts at -1 so the first SimulateNetwork run is numbered 0 in the trace output.
    ''' </summary>
    Private _runCount As Integer = -1

    ''' <summary>
    ''' Simulates by cycles with the give-way models as the driver. Each cycle processes the
    ''' tracker's source stoplines and refreshes the pedestrian caches. After the warm-up cycles it
    ''' also recomputes flows, checks convergence and may drop settled stoplines. The loop ends once
    ''' every remaining source stopline and its give-way conflicts are warmed up, or when the cycle
    ''' cap is reached.
    ''' </summary>
    Private Sub SimulateLinkByLink(ByVal recording As Boolean, ByVal tolerance As Double)

        ' Built here on the first call only. SimulateNetwork shares the same cached maps.
        If _stoplineLinks Is Nothing Then
            _stoplineLinks = StoplineLinkBuilder.BuildStoplineLinks(_stoplines.Values, _nodes)
        End If

        If _conflictStoplines Is Nothing Then
            _conflictStoplines = StoplineLinkBuilder.BuildConflictStoplines(_stoplines.Values)
        End If
        If _upstreamStoplines Is Nothing Then
            _upstreamStoplines = StoplineLinkBuilder.BuildUpstreamStoplines(_stoplines.Values)
        End If
        If _stoplineGroupMap Is Nothing Then
            _stoplineGroupMap = StoplineLinkBuilder.BuildStoplineGroupMap(_stoplines.Values, _nodes)
        End If


        ' Warm-up cycles
        Dim warmupCycles As Integer = Math.Max(CInt(Duration.Divide(Me.MaxDispersionStart, Me.InputData.CycleLength)), 1)
        ' The warm-up count on the line above is the largest dispersion start over the cycle
        ' length, rounded by CInt and never below 1, so 100 s over 60 s gives 2. maxCycles takes
        ' the segment length in cycles and rounds it up: CInt rounds to nearest, and one is added
        ' when that falls below the exact quotient.
        Dim maxCycles As Integer = CInt(Duration.Divide(Me.InputData.timeSegmentLength, Me.InputData.CycleLength))

        If maxCycles < Duration.Divide(Me.InputData.timeSegmentLength, Me.InputData.CycleLength) Then
            maxCycles += 1
        End If

        Dim runFullSimulation As Boolean = False


        ' A full run happens on the first call or whenever the tolerance is tighter than last
        ' time. For example 0.01 then 0.005 runs in full, while 0.005 then 0.01 may run partially.
        ' Or evaluates both sides, which is harmless here.
        If Me._lastTolerance = -1 Or Me._lastTolerance > tolerance Then runFullSimulation = True
        If tolerance = 0 Then runFullSimulation = True

        ' Remember this tolerance so the next call can see whether it got tighter.
        If _lastTolerance <> tolerance Then _lastTolerance = tolerance

        '  Running Full Simulation
        If Not FeatureFlags.EnableFeature4 Then runFullSimulation = True

        ' Seed set for the tracker. It holds every stopline on a full run, and on a partial run
        ' only those whose input data reports changed signals.
        Dim changedStoplines As List(Of Cpdm.Stoplines.Approach) = New List(Of Cpdm.Stoplines.Approach)
        Dim tracker As DependencyTracker
        Dim cycle As Integer

        For Each stopline As Cpdm.Stoplines.Approach In _stoplines.Values
            If runFullSimulation Then ' Setup All Stoplines for Full Simulation
                changedStoplines.Add(stopline)
            ElseIf stopline.InputData.SignalsChanged Then 'Setup Stopline that have been changed for Partial Simulation
                changedStoplines.Add(stopline)
                If stopline.InputData._isSignalControlled Then
                    Dim controllerId As String = stopline.InputData._phase.ControllerStream.Id
                End If
            End If
        Next

        ' The tracker gets the changed stoplines and the four cached maps. The loops below read
        ' its lists and call its propagate and remove methods.
        tracker = New DependencyTracker(changedStoplines, Me._upstreamStoplines, Me._conflictStoplines, Me._stoplineGroupMap, Me._stoplineLinks)

        ' Both loops cast each stopline to GivewayLinkModel, so any stopline model of another type
        ' would throw InvalidCastException here. A partial run resets only the tracker's active
        ' stoplines.
        If runFullSimulation Then
            For Each stopline As GivewayLinkModel In _stoplines.Values
                stopline.ResetLinks()
            Next
        Else
            For Each stopline As GivewayLinkModel In tracker._activeStoplines
                stopline.ResetLinks()
            Next
        End If

        ' Counters and the warm-up flag start from zero on every run, so nothing from an earlier
        ' call affects the cycle count or the timestep offsets.
        Me._timestepCounter = 0
        Me._cyclesRun = 0
        cycle = 0
        Me._allWarmedUp = False

        ' Each pass is one signal cycle. The pass ends early only once every source stopline and
        ' its give-way conflicts have warmed up.
        ' Cleared once before the first cycle: each cycle carries on the stopline queues the cycle
        ' before left (their links keep theirs), and the last cycle's steps stay for the results.
        Me.ResetTimesteps()
        ' Loops until warmed up or until _maxWarmupCycles cycles have run. With the default of 50,
        ' at most 50 cycles run.
        While Not Me._allWarmedUp And cycle < Me._maxWarmupCycles
            ' Pedestrian caches for the tracker's priority stoplines are allocated again before
            ' each cycle's give-way processing.
            RefreshPedestrianCaches(tracker._priorityStoplines)
            ProcessGivewayModels(tolerance, tracker._sourceStoplines)

            Me._allWarmedUp = False

            ' Cycles before warmupCycles only simulate and save state. Convergence, downstream
            ' propagation and removal start only after that point.
            If cycle >= warmupCycles Then
                For Each stopline As Cpdm.Stoplines.Approach In tracker._activeStoplines
                    ' Each active stopline clears its accumulators, rebuilds upstream and
                    ' downstream flows for every link and timestep, and only then tests
                    ' convergence against the tolerance.
                    stopline.ResetAccumulators()

                    For Each link As StoplineBase In stopline.links
                        For timestep As Integer = 0 To Me.InputData.TimeSteps - 1
                            link.UpdateUpstreamFlows(timestep)
                            link.UpdateDownstreamFlows(timestep)
                        Next
                    Next

                    stopline.CheckConvergence(tolerance)
                Next

                ' Loops over a copy so the tracker's list can change while propagating. Only
                ' stoplines that have not warmed up push their effect downstream.
                For Each stopline As Cpdm.Stoplines.Approach In New List(Of Cpdm.Stoplines.Approach)(tracker._pendingDownstream)
                    If Not DirectCast(stopline, GivewayLinkModel).WarmedUp Then
                        tracker.PropagateDownstream(stopline)
                    End If
                Next

                ' Assumed True here, then cleared by any source stopline that is not warmed up.
                Me._allWarmedUp = True

                ' Loops over a copy because RemoveStopline may shrink the tracker's source list
                ' during the loop.
                For Each stopline As GivewayLinkModel In New List(Of Cpdm.Stoplines.Approach)(tracker._sourceStoplines)

                    Dim canRemove As Boolean = True

                    If stopline.WarmedUp = False Then
                        canRemove = False
                        Me._allWarmedUp = False
                    End If

                    Dim conflictsWarmedUp As Boolean = True

                    ' A give-way stopline may be removed only when the stoplines of all its
                    ' controlling conflicts have also warmed up. A stopline that is warmed up
                    ' itself can still stay in the set.
                    If stopline.InputData._isGiveway Then
                        For Each link As StoplineBase In stopline.links
                            If link.GivewayData IsNot Nothing Then
                                For Each conflict As GivewayConflict In link.GivewayData.Conflicts
                                    If conflict.GivewayLink.StoplineVbmixed.WarmedUp = False Then
                                        conflictsWarmedUp = False
                                    End If
                                Next
                            End If
                        Next
                    End If

                    If conflictsWarmedUp = False Then canRemove = False

                    ' Removal happens only when EnableFeature3 is on. With it off the source set
                    ' keeps every stopline and each cycle processes all of them.
                    If FeatureFlags.EnableFeature3 AndAlso canRemove Then
                        tracker.RemoveStopline(stopline)
                    End If
                Next
            End If

            ' Saves each active link's state for every timestep, so the next cycle's comparisons
            ' have the previous values.
            For timestep As Integer = 0 To Me.InputData.TimeSteps - 1
                For Each stopline As Cpdm.Stoplines.Approach In tracker._activeStoplines

                    For Each link As StoplineBase In stopline.links
                        link._stoplineStates(timestep).SavePrevious()
                    Next
                Next
            Next


            ' Moves on by two cycles' worth of timesteps, matching the two passes
            ' ProcessGivewayModel makes starting from this index. For example, 40 timesteps take
            ' the counter from 0 to 80.
            Me._timestepCounter = Me._timestepCounter + Me.InputData.TimeSteps * 2

            cycle = cycle + 1
        End While

        ' cycle counts the loop passes, so after the reset above this equals the cycles run by
        ' this call.
        Me._cyclesRun += cycle

        ' Results are recorded only for stoplines the tracker reports as processed.
        RecordAllResults(recording, tracker._processedStoplines)
    End Sub

    ''' <summary>
    ''' Allocates the opposing-traffic cache of each pedestrian stopline in the list. A stopline
    ''' without a cache is skipped.
    ''' </summary>
    Private Sub RefreshPedestrianCaches(ByVal pedestrianStoplines As List(Of PedestrianStopline))

        For Each stopline As PedestrianStopline In pedestrianStoplines

            If stopline.PedOpposingTrafficCache IsNot Nothing Then
                stopline.PedOpposingTrafficCache.Allocate()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Processes the given models in the order of _orderedStoplines, skipping stoplines that are
    ''' not in the list. Every ordered stopline must map to a GivewayLinkModel in _stoplines, or the
    ''' lookup or the cast throws.
    ''' </summary>
    Private Sub ProcessGivewayModels(ByVal tolerance As Double, ByVal models As List(Of GivewayLinkModel))
        Me._allWarmedUp = True
        For Each stopline As CtmLink In Me._orderedStoplines
            Dim model As GivewayLinkModel = DirectCast(Me._stoplines(stopline), GivewayLinkModel)

            If models.Contains(model) Then
                Me.ProcessGivewayModel(model)
            End If

        Next
    End Sub

    ''' <summary>
    ''' For each controller of the model, first adds uniform flow at every timestep, then applies
    ''' the offsets of its upstream sources, then commits every timestep. After that the model runs
    ''' two passes over the cycle.
    ''' </summary>
    Private Sub ProcessGivewayModel(ByVal model As GivewayLinkModel)

        For Each linkPdm As GivewayController In model.LinksPdm
            For timestep As Integer = 0 To Me.InputData.TimeSteps - 1
                linkPdm.AddUniformFlowAtTimestep(timestep)
            Next

            For Each upstreamSource As SignalizedLinkSource In linkPdm.UpstreamSources
                upstreamSource.ApplyOffset()
            Next

            For timestep As Integer = 0 To Me.InputData.TimeSteps - 1
                linkPdm.CommitTimestep(timestep)
            Next
        Next

        ' Global step index for this call. It starts at _timestepCounter, so with 30 timesteps and
        ' a counter of 60 the two passes cover indices 60 to 119.
        Dim timestepIndex As Integer = Me._timestepCounter

        ' Each pass processes every timestep in turn and commits each controller's entry outflow
        ' for the local timestep. UpdateScale runs after each pass, so the second pass sees the
        ' scale set by the first.
        For pass As Integer = 0 To 1

            For timestep As Integer = 0 To Me.InputData.TimeSteps - 1
                model.ProcessTimestep(timestepIndex)

                For Each link As GivewayController In model.links
                    link.CommitEntryOutFlow(timestep)
                Next

                timestepIndex += 1
            Next
            model.UpdateScale()
        Next


    End Sub

    ''' <summary>
    ''' Interface view of the same input data, typed as INetworkModel.
    ''' </summary>
    Private ReadOnly Property ISimulationRunner_InputData() As NetworkModel.INetworkModel Implements ISimulationRunner.InputData
        Get
            Return Me._inputData
        End Get
    End Property

    Public ReadOnly Property InputData() As SignalizedNetwork
        Get
            Return Me._inputData
        End Get
    End Property

    ''' <summary>
    ''' Default indexer. Returns Nothing for a stopline that has no model, where a direct dictionary
    ''' lookup would throw KeyNotFoundException.
    ''' </summary>
    Default Public ReadOnly Property Stoplines(ByVal stopline As CtmLink) As IStopline Implements INetwork.Stoplines
        Get
            If Not Me._stoplines.ContainsKey(stopline) Then
                Return Nothing
            End If
            Return Me._stoplines(stopline)
        End Get
    End Property


    ''' <summary>
    ''' Returns Nothing for an approach that has no link model.
    ''' </summary>
    Public ReadOnly Property Links(ByVal link As NetworkModel.Approach) As IStoplineSet Implements INetwork.Links
        Get

            If Not Me._links.ContainsKey(link) Then
                Return Nothing
            End If
            Return Me._links(link)
        End Get
    End Property


    ''' <summary>
    ''' Same lookup as the default indexer, but typed as the concrete stopline model for callers
    ''' inside this class.
    ''' </summary>
    Public ReadOnly Property StoplinesMixed(ByVal stopline As CtmLink) As Cpdm.Stoplines.Approach
        Get
            If Not Me._stoplines.ContainsKey(stopline) Then
                Return Nothing
            End If
            Return Me._stoplines(stopline)
        End Get
    End Property

    Public ReadOnly Property Nodes() As List(Of StoplineGroup)
        Get
            Return Me._nodes
        End Get
    End Property

    ''' <summary>
    ''' Largest dispersion start among the upstream sources of all links, compared in seconds. It
    ''' starts at zero hours, so a network without upstream sources gives zero and the warm-up count
    ''' falls back to 1.
    ''' </summary>
    Public ReadOnly Property MaxDispersionStart() As Duration
        Get

            Dim maxStart As Duration = New Duration(0.0#, Kind.Hours)

            For Each link As NetworkModel.Approach In Me.InputData.links.Values

                For Each upstream As LinkSource In link.UpstreamSources

                    If upstream._dispersionStart.second > maxStart.second Then maxStart = upstream._dispersionStart
                Next
            Next

            Return maxStart
        End Get
    End Property


    ''' <summary>
    ''' Zero until SimulateNetwork has run. The link-by-link path does not change it.
    ''' </summary>
    Public ReadOnly Property NumberOfCyclesSimulated() As Integer
        Get
            Return Me._cyclesSimulated
        End Get
    End Property


    ''' <summary>
    ''' The steps run in a fixed order. Stopline models must exist before link models, because each
    ''' link looks up its stopline. Links must exist before sources, give-way conflicts and flares
    ''' refer to them, and InitializeRun comes last, once all wiring is done.
    ''' </summary>
    Public Sub New(ByVal inputDataIn As SignalizedNetwork)
        Me._inputData = inputDataIn
        ' The stopline order is read once here and reused by every later ProcessGivewayModels
        ' call.
        Me._orderedStoplines = Me.InputData.GetOrderedStoplines()
        Dim flareStoplines As List(Of CtmLink) = New List(Of CtmLink)

        ' A stopline gets a flare controller only if its tree passes both tests. And evaluates
        ' both calls even when the first is False.
        For Each flareTree As StoplineNode In Me._inputData.FlareTrees

            If StoplineNode.AllDownstreamsAtState(flareTree) And StoplineNode.HasOpenUpstream(flareTree) Then
                flareStoplines.Add(flareTree.stopline)
            End If
        Next

        For Each stoplineData As CtmLink In Me.InputData.stoplines.Values
            ' Model type decides the stopline model. A stopline whose type matches no case gets no
            ' model, and the link lookup further down would then throw KeyNotFoundException.
            Select Case stoplineData._modelType

                ' Mixed stoplines are the only case that sets HasFixedTimeStoplines.
                Case SideKind.Mixed

                    Me._stoplines.Add(stoplineData, New GivewayCtmLink(Me, stoplineData))

                    Me.HasFixedTimeStoplines = True

                Case SideKind.Signal

                    ' For signal stoplines, walk-on-red data takes precedence and gives a
                    ' pedestrian stopline. Otherwise a qualifying flare gives a flare controller,
                    ' and any other signal stopline gets a saturation model.
                    If stoplineData.WalkOnRedData Is Nothing Then
                        If Not flareStoplines.Contains(stoplineData) Then
                            Me._stoplines.Add(stoplineData, New StoplineSaturation(Me, stoplineData))
                        Else
                            Me._stoplines.Add(stoplineData, New PdmFlareController(Me, stoplineData))
                        End If
                    Else
                        Me._stoplines.Add(stoplineData, New PedestrianStopline(Me, stoplineData))

                    End If

                Case SideKind.Uncontrolled

                    Me._stoplines.Add(stoplineData, New StoplineModel(Me, stoplineData))

            End Select
        Next

        ' One link model per approach, typed by its stopline's model type. Signal and Uncontrolled
        ' both use GivewayController. Each link is added both to its stopline's list and to
        ' _links.
        For Each linkData As NetworkModel.Approach In Me.InputData.links.Values
            Dim stopline As Cpdm.Stoplines.Approach = Me._stoplines(linkData.Stopline)

            Dim link As StoplineBase = Nothing

            Select Case stopline.InputData._modelType

                Case SideKind.Mixed

                    link = New CtmStoplineState(Me, linkData, stopline)

                Case SideKind.Signal

                    link = New GivewayController(Me, linkData, stopline)

                Case SideKind.Uncontrolled

                    link = New GivewayController(Me, linkData, stopline)

            End Select

            stopline.links.Add(link)
            Me._links.Add(linkData, link)
        Next

        ' For each upstream source, link1 is this approach's model and link2 is the model of the
        ' upstream approach. The new source is added to both sides so flow can be read from either
        ' end. Mixed stoplines get a plain source and the other types get a signalized one.
        For Each link As NetworkModel.Approach In Me.InputData.links.Values

            For Each upstream As LinkSource In link.UpstreamSources

                Dim link1 As StoplineBase = Me._links(link)
                Dim link2 As StoplineBase = Me._links(upstream._upstreamLink)

                Dim linkSource As LinkSourceBase = Nothing
                Select Case link.Stopline._modelType

                    Case SideKind.Mixed

                        linkSource = New PlainLinkSource(Me, upstream, link2, link1)

                    Case SideKind.Signal

                        linkSource = New SignalizedLinkSource(Me, upstream, link2, link1)

                    Case SideKind.Uncontrolled

                        linkSource = New SignalizedLinkSource(Me, upstream, link2, link1)

                End Select
                link1.UpstreamSources.Add(linkSource)
                link2.DownstreamSources.Add(linkSource)
            Next
        Next

        ' Give-way conflicts are resolved to models: the controlling link and every conflicting
        ' stopline. The Rr67 setting is read from the stopline's give-way data, so an approach
        ' with give-way data needs its stopline to have give-way data too.
        For Each link As NetworkModel.Approach In Me.InputData.links.Values

            If link.GivewayData IsNot Nothing Then
                Dim link1 As StoplineBase = Me._links(link)
                Dim conflicts As List(Of GivewayConflict) = New List(Of GivewayConflict)

                For Each conflict As GivewayInfo In link.GivewayData.Conflicts
                    Dim link2 As StoplineBase = Me._links(conflict.ControllingLink)
                    Dim conflictStoplines As List(Of Cpdm.Stoplines.Approach) = New List(Of Cpdm.Stoplines.Approach)

                    For Each stopline As CtmLink In conflict.Conflicts
                        conflictStoplines.Add(Me._stoplines(stopline))
                    Next

                    conflicts.Add(New GivewayConflict(conflict, link2, conflictStoplines))
                Next

                link1.SetGiveway(New ConflictCollection(link.GivewayData, conflicts, link.Stopline.GivewayData.Rr67Enabled))

            End If
        Next

        ' Visibility data is attached to every stopline that has give-way data. The downstream
        ' stopline model is looked up only when visibility is restricted, and is Nothing
        ' otherwise.
        For Each stopline As CtmLink In Me.InputData.stoplines.Values

            If stopline.GivewayData IsNot Nothing Then
                Dim stopline1 As Cpdm.Stoplines.Approach = Me.StoplinesMixed(stopline)
                Dim gwDetectorDownstream As Cpdm.Stoplines.Approach = Nothing

                If stopline.GivewayData.VisibilityRestricted Then
                    gwDetectorDownstream = Me._stoplines(stopline.GivewayData.VisibilityRestrictedByStopline)
                End If

                stopline1.SetStopline(New StoplineVisibility(stopline.GivewayData, gwDetectorDownstream))

            End If
        Next

        ' Each pedestrian stopline gets its walk-on-red conflicts, each resolved to the model of
        ' the conflicting stopline.
        For Each stopline As CtmLink In Me.InputData.stoplines.Values

            If TypeOf Me.Stoplines(stopline) Is PedestrianStopline Then
                Dim stopline1 As PedestrianStopline = DirectCast(Me.Stoplines(stopline), PedestrianStopline)
                Dim conflictEntries As List(Of ConflictEntry) = New List(Of ConflictEntry)

                For Each walkOnRedStopline As WalkOnRedConflict In stopline.WalkOnRedData._conflicts
                    Dim stopline2 As Cpdm.Stoplines.Approach = Me._stoplines(walkOnRedStopline._stopline)

                    conflictEntries.Add(New ConflictEntry(walkOnRedStopline, stopline2))
                Next

                stopline1.SetConflicts(New ConflictGroup(stopline.WalkOnRedData, conflictEntries))
            End If
        Next

        ' Called after every link has been added, so each stopline rebuilds its lists from its
        ' full set of links.
        For Each stopline As Cpdm.Stoplines.Approach In Me._stoplines.Values
            stopline.RebuildStoplineList()
        Next

        ' Trees only need all downstreams at state to be built here. The flare is attached only
        ' when the stopline became a flare controller, which also required an open upstream.
        For Each flareTree As StoplineNode In Me._inputData.FlareTrees

            If StoplineNode.AllDownstreamsAtState(flareTree) Then
                Dim flare As VbFlare = FlareTreeBuilder.BuildFlareTree(Me._stoplines, flareTree)

                If TypeOf Me.StoplinesMixed(flareTree.stopline) Is PdmFlareController Then
                    DirectCast(Me.StoplinesMixed(flareTree.stopline), PdmFlareController).SetCpdmFlare(flare)

                End If
            End If
        Next

        ' Groups are built once from all stopline models and cached for the map builders.
        Me._nodes = StoplineGroupBuilder.BuildStoplineGroups(New List(Of Cpdm.Stoplines.Approach)(Me._stoplines.Values))


        ' Runs after all wiring, so each stopline starts its run with its links, conflicts and
        ' flares in place.
        For Each stopline As Cpdm.Stoplines.Approach In Me._stoplines.Values
            stopline.InitializeRun()
        Next


    End Sub

    ''' <summary>
    ''' Calls Run on every stopline model first and then on every link model.
    ''' </summary>
    Public Sub ResetState() Implements ISimulationRunner.Execute
        For Each stopline As IStopline In _stoplines.Values
            stopline.Run()
        Next

        For Each link As IStoplineSet In _links.Values
            link.Run()
        Next
    End Sub


    ''' <summary>
    ''' Disposes every stopline and link model, then clears the dictionaries and input data. Lookups
    ''' through this object will fail with NullReferenceException after that.
    ''' </summary>
    Private Sub ISimulationRunner_Dispose() Implements ISimulationRunner.Dispose

        If Me._stoplines IsNot Nothing Then
            For Each stopline As IStopline In Me._stoplines.Values
                stopline.Dispose()
            Next
        End If

        If Me._links IsNot Nothing Then
            For Each link As IStoplineSet In Me._links.Values
                link.Dispose()
            Next
        End If

        Me._links = Nothing
        Me._stoplines = Nothing
        Me._inputData = Nothing
    End Sub

    ''' <summary>
    ''' Applies the current signal timings and finds which controller streams changed since the last
    ''' call. It pushes that to the stoplines and approaches, runs the simulation path the network
    ''' asks for, and sums performance over the included links.
    ''' </summary>
    Public Function ComputeTotalPerformance(ByVal tolerance As Double, ByVal recording As Boolean) As Double _
        Implements ISimulationRunner.ComputeValue
        ' Streams are validated and green periods applied before the start times are read for
        ' comparison.
        Me.InputData.signals.ValidateAllStreams(True)

        Me.InputData.signals.ApplyGreenPeriods()
        Dim changedStreams As List(Of ControllerStreamModel) = New List(Of ControllerStreamModel)

        ' A stream seen for the first time counts as changed. After that it counts as changed when
        ' any stored stage has a different start, for example {1:0, 2:30} against {1:0, 2:35}. A
        ' stored stage missing from the current times throws. Stages present only in the current
        ' times are not compared.
        For Each controllerStream As ControllerStreamModel In Me.InputData.signals.ControllerStreams.Values

            If Not Me._stageStartTimes.ContainsKey(controllerStream.Id) Then
                Me._stageStartTimes.Add(controllerStream.Id, controllerStream.GetStartTimes())

                changedStreams.Add(controllerStream)
            Else

                Dim previousTimes As Dictionary(Of Integer, Integer) = Me._stageStartTimes(controllerStream.Id)
                Dim currentTimes As Dictionary(Of Integer, Integer) = controllerStream.GetStartTimes()
                Dim changed As Boolean = False

                For Each keyValuePair As KeyValuePair(Of Integer, Integer) In previousTimes

                    If Not currentTimes.ContainsKey(keyValuePair.Key) Then
                        Throw New Exception("Missing Stage Data for Compare")
                    End If

                    If keyValuePair.Value <> currentTimes(keyValuePair.Key) Then
                        changed = True
                        Exit For
                    End If
                Next

                ' Stored times change only when the stream changed, so the next call compares
                ' against the last timings that counted as a change.
                If changed Then
                    changedStreams.Add(controllerStream)
                    Me._stageStartTimes(controllerStream.Id) = currentTimes
                End If
            End If
        Next

        ' Each stopline is told which streams changed. The partial simulation later picks
        ' stoplines through their SignalsChanged flag.
        For Each stopline As CtmLink In Me.InputData.stoplines.Values
            stopline.UpdateSignalState(changedStreams)
        Next

        For Each linkData As NetworkModel.Approach In Me.InputData.links.Values
            linkData.UpdateCurrentEntryFlow()
        Next


        ' The network input chooses the path. Both paths record results into the link models that
        ' are read below.
        If Me.InputData.NetworkUsesLinkByLink Then

            SimulateLinkByLink(recording, tolerance)

        Else

            SimulateNetwork(tolerance, recording)

        End If

        ' For each link marked for inclusion, FinalPerformanceIndex is added once per time
        ' segment. For example, an index of 12.5 with 4 segments adds 50.
        Dim total As Double = 0

        For Each link As NetworkModel.Approach In Me.InputData.links.Values
            Dim linkModel As IStoplineSet = Me.Links(link)

            If link.IncludeInPi Then
                For segment As Integer = 1 To InputData.TimesegmentCount
                    total += linkModel.Results.FinalPerformanceIndex
                Next
            End If
        Next
        Return total
    End Function

    ''' <summary>
    ''' Simulates by timesteps with feedback. Within each timestep, the stage updates repeat until
    ''' no downstream inflow change or upstream occupancy change makes the tracker ask for another
    ''' pass. Per-cycle convergence and removal follow. The loop ends when everything is warmed up
    ''' or the cycle limit is passed.
    ''' </summary>
    Private Sub SimulateNetwork(ByVal tolerance As Double, ByVal recording As Boolean)

        If _stoplineLinks Is Nothing Then
            _stoplineLinks = StoplineLinkBuilder.BuildStoplineLinks(_stoplines.Values, _nodes)
        End If
        If _conflictStoplines Is Nothing Then
            _conflictStoplines = StoplineLinkBuilder.BuildConflictStoplines(_stoplines.Values)
        End If
        If _upstreamStoplines Is Nothing Then
            _upstreamStoplines = StoplineLinkBuilder.BuildUpstreamStoplines(_stoplines.Values)
        End If
        If _stoplineGroupMap Is Nothing Then
            _stoplineGroupMap = StoplineLinkBuilder.BuildStoplineGroupMap(_stoplines.Values, _nodes)
        End If

        ' Run number shown in the trace lines. The first run is 0.
        Me._runCount += 1

        ' Warm-up cycles
        Dim warmupCycles As Integer = Math.Max(CInt(Duration.Divide(Me.MaxDispersionStart, Me.InputData.CycleLength)), 1)
        ' Ceiling of segment length over cycle length. For example 3600 s over 70 s is about
        ' 51.43, CInt gives 51, which is below the quotient, so maxCycles becomes 52. An exact
        ' 3600 s over 90 s stays at 40.
        Dim maxCycles As Integer = CInt(Duration.Divide(Me.InputData.timeSegmentLength, Me.InputData.CycleLength))

        If maxCycles < Duration.Divide(Me.InputData.timeSegmentLength, Me.InputData.CycleLength) Then
            maxCycles += 1
        End If

        ' Running Full Simulation
        Dim runFullSimulation As Boolean = False

        ' Same full-run rule as the link-by-link path, sharing the same _lastTolerance, so a call
        ' on either path affects the next call on the other.
        If Me._lastTolerance = -1 Or Me._lastTolerance > tolerance Then runFullSimulation = True

        If tolerance = 0 Then runFullSimulation = True

        If _lastTolerance <> tolerance Then _lastTolerance = tolerance

        If Not FeatureFlags.EnableFeature4 Then runFullSimulation = True


        ' A full run reinitializes every stopline. A partial run reinitializes only GivewayCtmLink
        ' models, plus the non-Mixed stoplines they give way to.
        If runFullSimulation Then


            ' Setup All Stoplines for Full Simulation
            For Each stopline As Cpdm.Stoplines.Approach In _stoplines.Values
                stopline.InitializeRun()

            Next


        Else
            'Setup Stopline that have been changed for Partial Simulation

            For Each stopline As Cpdm.Stoplines.Approach In Me._stoplines.Values

                If TypeOf stopline Is GivewayCtmLink Then

                    stopline.InitializeRun()
                    If stopline.InputData._isGiveway Then
                        For Each link As StoplineBase In stopline.links
                            If link.GivewayData IsNot Nothing Then
                                For Each conflict As GivewayConflict In link.GivewayData.Conflicts
                                    If conflict.GivewayLink.StoplineVbmixed.InputData._modelType <> SideKind.Mixed Then
                                        conflict.GivewayLink.StoplineVbmixed.InitializeRun()
                                    End If

                                Next
                            End If
                        Next
                    End If
                End If
            Next


        End If

        ' Used only in the trace line. It stays "0" unless a changed signal-controlled stopline
        ' sets it, and the last such stopline visited wins.
        Dim controllerId As String = "0"

        Dim changedStoplines As List(Of Cpdm.Stoplines.Approach) = New List(Of Cpdm.Stoplines.Approach)

        For Each stopline As Cpdm.Stoplines.Approach In Me._stoplines.Values
            If runFullSimulation Then ' Setup All Stoplines for Full Simulation
                changedStoplines.Add(stopline)
            Else
                If stopline.InputData.SignalsChanged Then   'Setup Stopline that have been changed for Partial Simulation

                    changedStoplines.Add(stopline)
                    If stopline.InputData._isSignalControlled Then
                        controllerId = stopline.InputData._phase.ControllerStream.Id
                    End If
                End If

                ' On a partial run, every GivewayCtmLink model joins the seed set even when its
                ' signals are unchanged.
                If TypeOf stopline Is GivewayCtmLink AndAlso Not changedStoplines.Contains(stopline) Then
                    changedStoplines.Add(stopline)
                End If

            End If
        Next

        Dim tracker As New DependencyTracker(changedStoplines, _upstreamStoplines, _conflictStoplines, _stoplineGroupMap, _stoplineLinks)

        Dim cycle As Integer = 0
        Dim allWarmedUp As Boolean
        ' Loop Until using last batch of simulation - or steady state achieved for all links
        ' Cleared once before the first cycle: each cycle carries on the stopline queues the cycle
        ' before left (their links keep theirs), and the last cycle's steps stay for the results.
        Me.ResetTimesteps()
        ' Runs at least one cycle and continues while cycle <= maxCycles, so up to maxCycles + 1
        ' cycles run. For example, maxCycles 40 allows cycles 0 to 40.
        Do

            ' Each timestep is repeated until no stopline needs resimulating, and only then does
            ' the global step advance.
            For timestep As Integer = 0 To Me.InputData.TimeSteps - 1
                Dim resimulate As Boolean = False

                Do
                    ' writing to light timer output
                    If TraceWriter IsNot Nothing Then
                        ' Trace line layout: tolerance, run number, cycle, timestep and controller
                        ' id, then each active stopline's id followed by a comma.
                        Dim traceLine As String = CStr(tolerance) & "," & CStr(Me._runCount) & "," & CStr(cycle) & "," & CStr(timestep) _
                                                  & "," & controllerId & ","

                        For Each stopline As Cpdm.Stoplines.Approach In tracker._activeStoplines
                            traceLine = traceLine & stopline.InputData._id & ","
                        Next

                        TraceWriter.WriteLine(traceLine)
                    End If

                    ' clear stream Before new batch
                    For Each stopline As Cpdm.Stoplines.Approach In tracker._timestepDependencyList
                        ' Stoplines on the timestep dependency list reset their clock to the
                        ' current global step and refresh their link timesteps before each pass.
                        stopline.Clock.Reset(Me._simulationStep, Me.InputData)
                        stopline.UpdateLinkTimesteps()
                    Next

                    ' One full stage-update pass over the tracker's lists for the current global
                    ' step.
                    ApplyStageUpdates(
                        tracker._activeStoplines, tracker._ctmStoplines, tracker._sourceStoplines, tracker._fixedStoplines, tracker._priorityStoplines, tracker._nodeDependencyList, cycle, tolerance)


                    ' Cleared before the checks, so another pass happens only if a propagation
                    ' below asks for one.
                    resimulate = False

                    ' check warm up and free flowing
                    For Each stopline As Cpdm.Stoplines.Approach In New List(Of Cpdm.Stoplines.Approach)(tracker._pendingDownstream)

                        ' True if any link of the stopline moved its inflow by more than both
                        ' bounds in the check below.
                        Dim unsettled As Boolean = False

                        For Each link As StoplineBase In stopline.links

                            Dim difference As Double = Math.Abs(link._currentState._inFlow - link._currentState._previousInFlow)

                            ' Both the relative change (against the tolerance) and the absolute
                            ' change (against 0.1 / (tolerance × 100), 0.1 for tolerance 0.01) must
                            ' exceed their bounds. With a zero previous value, any change gives
                            ' +Infinity and passes the relative test, and no change gives NaN and fails.
                            If difference / link._currentState._previousInFlow > tolerance And difference > 0.1 / (tolerance * 100) Then unsettled = True
                        Next

                        ' The tracker is asked only for unsettled stoplines, and resimulation is
                        ' needed only when it reports a change.
                        If unsettled AndAlso tracker.PropagateDownstream(stopline) Then resimulate = True
                    Next


                    ' Upstream check for CTM stoplines only. Other model types never count as
                    ' changed here.
                    For Each stopline As Cpdm.Stoplines.Approach In New List(Of Cpdm.Stoplines.Approach)(tracker._pendingUpstream)
                        Dim occupancyChanged As Boolean = False

                        If TypeOf stopline Is GivewayCtmLink Then

                            For Each ctm As CtmStoplineState In DirectCast(stopline, GivewayCtmLink).LinksCtm

                                ' Only the first node of each CTM link is compared. Its occupancy
                                ' change must exceed the tolerance itself, with no relative
                                ' scaling.
                                If Math.Abs(ctm.StoplineCtm.CurrentState.Nodes(0).ResultPreviousCycleOccupancy -
                                            ctm.StoplineCtm.CurrentState.Nodes(0).ResultOccupancy) > tolerance Then occupancyChanged _
                                    = True
                            Next
                        End If

                        ' An occupancy change triggers resimulation only when the tracker reports
                        ' that upstream propagation changed something.
                        If occupancyChanged AndAlso tracker.PropagateUpstream(stopline) Then resimulate = True
                    Next

                Loop While resimulate

                ' Advances once per timestep, however many resimulation passes that timestep took.
                Me._simulationStep += 1
            Next

            ' Unlike the link-by-link path, accumulators, flows and convergence are updated on
            ' every cycle, including warm-up cycles.
            For Each stopline As Cpdm.Stoplines.Approach In tracker._activeStoplines
                stopline.ResetAccumulators()

                For Each link As StoplineBase In stopline.links
                    For timestep As Integer = 0 To Me.InputData.TimeSteps - 1
                        link.UpdateUpstreamFlows(timestep)
                        link.UpdateDownstreamFlows(timestep)
                    Next
                Next

                stopline.CheckConvergence(tolerance)
            Next

            allWarmedUp = False
            ' From the warm-up count onward, all active stoplines must be warmed up. CTM stoplines
            ' are never removed from the set but still count toward allWarmedUp.
            If cycle >= warmupCycles Then
                allWarmedUp = True

                For Each stopline As Cpdm.Stoplines.Approach In New List(Of Cpdm.Stoplines.Approach)(tracker._activeStoplines)

                    Dim canRemove As Boolean = True

                    If stopline.WarmedUp = False Then
                        canRemove = False
                        allWarmedUp = False
                    End If

                    If TypeOf stopline Is GivewayCtmLink Then
                        canRemove = False

                    Else
                        Dim conflictsWarmedUp As Boolean = True


                        If stopline.InputData._isGiveway Then
                            For Each link As StoplineBase In stopline.links
                                If link.GivewayData IsNot Nothing Then
                                    For Each conflict As GivewayConflict In link.GivewayData.Conflicts
                                        If conflict.GivewayLink.StoplineVbmixed.WarmedUp = False Then
                                            conflictsWarmedUp = False
                                        End If

                                    Next
                                End If
                            Next
                        End If
                        If conflictsWarmedUp = False Then
                            canRemove = False

                        End If
                    End If

                    ' Removal happens only when EnableFeature3 is on. Otherwise the active set
                    ' stays whole for every cycle.
                    If FeatureFlags.EnableFeature3 AndAlso canRemove Then
                        tracker.RemoveStopline(stopline)
                    End If
                Next
            End If

            ' Saves each active link's state at every timestep for the next cycle's comparisons.
            For timestep As Integer = 0 To Me.InputData.TimeSteps - 1

                For Each stopline As Cpdm.Stoplines.Approach In tracker._activeStoplines
                    For Each link As StoplineBase In stopline.links

                        link._stoplineStates(timestep).SavePrevious()
                    Next
                Next
            Next

            ' The source models' scale is updated once per cycle, after all timesteps.
            For Each model As GivewayLinkModel In tracker._sourceStoplines
                model.UpdateScale()
            Next

            cycle += 1
        Loop While cycle <= maxCycles And Not allWarmedUp


        ' Flush light timer output
        If TraceWriter IsNot Nothing Then TraceWriter.Flush()


        ' number of cycle Simulated
        Me._cyclesSimulated = cycle
        ' cycle has already gone past the last pass, so it equals the number of cycles run. That
        ' count is stored just above and passed to each CTM stopline to scale its cell flows.
        For Each stopline As Cpdm.Stoplines.Approach In _stoplines.Values
            If TypeOf stopline Is GivewayCtmLink Then
                DirectCast(stopline, GivewayCtmLink).ScaleCellFlows(cycle)
            End If
        Next

        ' Only stoplines the tracker has processed get their results recorded.
        RecordAllResults(recording, tracker._processedStoplines)

    End Sub


    ''' <summary>
    ''' Runs one timestep's update in fixed stages. Each stage finishes over its whole list before
    ''' the next one starts, so every stage sees all results from the stages before it. Base outflow
    ''' and link demand are set for every stopline, not just the listed ones.
    ''' </summary>
    Public Sub ApplyStageUpdates(ByVal stoplineList As List(Of Cpdm.Stoplines.Approach), ByVal ctmStoplines As List(Of GivewayCtmLink),
                        ByVal givewayModels As List(Of GivewayLinkModel), ByVal flareControllers As List(Of PdmFlareController),
                        ByVal pedestrianStoplines As List(Of PedestrianStopline), ByVal stoplineGroups As List(Of StoplineGroup), ByVal cycle As Integer,
                        ByVal tolerance As Double)

        ' Every listed stopline is prepared before any flow is computed.
        For Each stopline As Cpdm.Stoplines.Approach In stoplineList
            stopline.Prepare()
        Next


        For Each stopline As PedestrianStopline In pedestrianStoplines

            If stopline.PedOpposingTrafficCache IsNot Nothing Then
                stopline.PedOpposingTrafficCache.Allocate()
            End If
        Next


        ' Each give-way model refreshes its controllers' link flows, then sums link delays and
        ' flows, before the main simulate stage uses them.
        For Each stopline As GivewayLinkModel In givewayModels

            For Each linkPdm As GivewayController In stopline.LinksPdm
                linkPdm.UpdateLinkFlows()
            Next

            stopline.SumLinkDelays()
            stopline.SumLinkFlows()

        Next

        ' Flow is applied to the last timestep for all listed stoplines before any of them
        ' simulates.
        For Each stopline As Cpdm.Stoplines.Approach In stoplineList
            stopline.ApplyFlowToLastTimestep()
        Next


        For Each stopline As Cpdm.Stoplines.Approach In stoplineList
            stopline.Simulate()
        Next

        ' Covers every stopline, including inactive ones, so all of them expose the potential
        ' outflow of the current slot, _simulationStep Mod TimeSteps.
        For Each stopline As Cpdm.Stoplines.Approach In _stoplines.Values
            stopline.BaseOutFlow = stopline.Timesteps(_simulationStep Mod InputData.TimeSteps).PotentialOutFlow


            For Each link As StoplineBase In stopline.links
                link._accumulatedDemand = link._stoplineStates(_simulationStep Mod InputData.TimeSteps).PotentialOutFlow
            Next
        Next


        For Each stopline As Cpdm.Stoplines.Approach In stoplineList

            ' Stoplines without a state object are skipped.
            If stopline.State IsNot Nothing Then
                stopline.State.UpdateCapacity()
            End If
        Next


        ' Group offsets are applied after capacities are updated and before the flare delay
        ' estimates and flow updates.
        For Each node As StoplineGroup In stoplineGroups
            node.ApplyCycleOffset(cycle)
        Next

        For Each stopline As PdmFlareController In flareControllers
            stopline.UpdateStoplineDelayEstimates()
        Next

        For Each stopline As Cpdm.Stoplines.Approach In stoplineList
            stopline.UpdateFlows(tolerance)
        Next


        ' Each give-way controller applies its carry-over after the flow updates, before upstream
        ' flows are computed.
        For Each stopline As GivewayLinkModel In givewayModels

            For Each linkPdm As GivewayController In stopline.LinksPdm
                linkPdm.ApplyCarryOver()
            Next
        Next

        For Each stopline As Cpdm.Stoplines.Approach In stoplineList
            stopline.ComputeUpstreamFlows()
        Next

        ' CTM stoplines first allocate their queued inflow and then move cell flows forward,
        ' before the final outflow stage.
        For Each stopline As GivewayCtmLink In ctmStoplines
            stopline.AllocateQueuedInflow()
            stopline.ApplyCellFlowsForward()
        Next

        For Each stopline As Cpdm.Stoplines.Approach In stoplineList
            stopline.UpdateOutFlow()
        Next

    End Sub

    ''' <summary>
    ''' Clears every stopline's timestep records, all TimeSteps slots of each one. Link states are
    ''' left as they are.
    ''' </summary>
    Private Sub ResetTimesteps()
        Dim lastTimestep As Integer = Me._inputData.TimeSteps - 1

        For timestep As Integer = 0 To lastTimestep
            For Each stopline As Cpdm.Stoplines.Approach In _stoplines.Values
                stopline.Timesteps(timestep).Reset()
            Next
        Next
    End Sub

    ''' <summary>
    ''' Records in three phases: set the recording mode, build the link results, then let each
    ''' stopline record its results. With EnableFeature2 each phase runs in parallel, and since
    ''' Parallel.ForEach returns only once all items are done, the phases still run in order. Within
    ''' a phase, stoplines are handled concurrently in no fixed order.
    ''' </summary>
    Private Sub RecordAllResults(ByVal recording As Boolean, ByVal stoplineList As List(Of Cpdm.Stoplines.Approach))

        If Not FeatureFlags.EnableFeature2 Then

            For Each stopline As Cpdm.Stoplines.Approach In stoplineList

                stopline.SetRecording(recording)
            Next

            For Each stopline As Cpdm.Stoplines.Approach In stoplineList

                For Each link As StoplineBase In stopline.links
                    link.BuildResults(recording)
                Next
            Next

            For Each stopline As Cpdm.Stoplines.Approach In stoplineList
                stopline.RecordResults(Me, recording)
            Next

        Else
            System.Threading.Tasks.Parallel.ForEach(stoplineList, Sub(stopline As Cpdm.Stoplines.Approach) stopline.SetRecording(recording))
            System.Threading.Tasks.Parallel.ForEach(stoplineList, Sub(stopline As Cpdm.Stoplines.Approach)
                                                                      For Each link As StoplineBase In stopline.links
                                                                          link.BuildResults(recording)
                                                                      Next
                                                                  End Sub)
            System.Threading.Tasks.Parallel.ForEach(stoplineList, Sub(stopline As Cpdm.Stoplines.Approach) stopline.RecordResults(Me, recording))

        End If
    End Sub

End Class
End Namespace
