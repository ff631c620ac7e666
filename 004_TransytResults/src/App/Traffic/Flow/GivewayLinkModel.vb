' Models a give-way approach whose links share a circular demand queue: each SimulationResults
' entry in Timesteps2 holds a Demands array indexed by timestep and a StartIndex pointing at the
' oldest demand still waiting. InitializeRun sizes and zeroes these queues. UpdateLinkTimesteps
' points PreviousStep and CurrentStep at the clock's timesteps, and Prepare copies the queue
' forward so each step continues from the last one. Demand is recorded from each
' GivewayController's inflow and released oldest first up to a flow limit, which is the go flow,
' BaseOutFlow or a supplied maximum. ScaleFactor shrinks demand when total inflow exceeds total go
' flow, and ComputeLinkFlow turns opposed and unopposed saturation flows into a link capacity.
Imports App.NetworkSimulation
Imports Cpdm.Approaches
Imports Cpdm.Sources
Imports NetworkModel
Imports App.Stoplines
Imports Cpdm.Stoplines
Imports Cpdm.Cycles
Imports GivewayCtm
Imports App.Links
Imports Cpdm.Units
Imports FrameworkModelUnits.Flow
Imports Cpdm.Timing
Imports MeasureModel

Namespace App.Traffic.Flow

    Public MustInherit Class GivewayLinkModel
        Inherits Cpdm.Stoplines.Approach

#Region "Fields"
        ''' <summary>
        ''' Holds the approach's links cast to GivewayController. It is built by InitializeRun and
        ''' stays Nothing until then, so LinksPdm, ResetLinks, Prepare and the release loops need
        ''' InitializeRun to have run first.
        ''' </summary>
        Protected LinkList As List(Of GivewayController)
#End Region

        ''' <summary>
        ''' Holds one result per timestep. The constructor puts the same objects into the base
        ''' Timesteps array, so changes made through either array are seen through the other.
        ''' </summary>
        Public Timesteps2 As SimulationResults()

        ''' <summary>
        ''' Set by UpdateLinkTimesteps to the clock's previous timestep. Prepare reads its queue,
        ''' and UpdateOutFlow and Simulate read its accumulated queue and potential flow.
        ''' </summary>
        Public PreviousStep As SimulationResults

        ''' <summary>
        ''' Set by UpdateLinkTimesteps to the clock's current timestep. It receives the
        ''' carried-forward queue and this step's releases.
        ''' </summary>
        Public CurrentStep As SimulationResults


#Region "Variables"

        ''' <summary>
        ''' Multiplies demand before it is compared with a flow limit, and multiplies the flow
        ''' handed to links. It is 1 unless UpdateScale lowers it, and ResetLinks and InitializeRun
        ''' put it back to 1.
        ''' </summary>
        Protected ScaleFactor As Double = 1.0

#End Region

#Region "Abstract Declarations"

        ''' <summary>
        ''' To be overriden in the Simulator to simulate the next time step 
        ''' if flow is available.
        ''' </summary>
        ''' <remarks></remarks>
        Protected MustOverride Sub ApplyFlowLimit()

#End Region

#Region "Methods"

        ''' <summary>
        ''' Advances this approach to timeIndex, records each link's inflow as demand in the queue,
        ''' then releases queued demand up to the step's go flow. Clock and queue setup must come
        ''' before the demand is read.
        ''' </summary>
        Public Sub ProcessTimestep(ByVal timeIndex As Integer)
            Dim timestepCount As Integer = _network.InputData.TimeSteps
            Dim timestep As Integer = ModuloWrapper.WrapIntoRange(timeIndex, timestepCount)
            Clock.Reset(timeIndex, _network.InputData)
            UpdateLinkTimesteps()
            Prepare()

            '	Distribute the stopline flows, using the stopline vbmixed class
            If InputData._isGiveway Then
                ' Each conflicting give-way link, and its upstream links when Offsets.UpstreamSignalsVisible is
                ' set, is brought to the same timestep before this approach uses its flows.
                For Each link As StoplineBase In links
                    ' For each conflict, the conflicting stopline is reset to the same time, its
                    ' timestep pointers and queue are prepared, its go flow is snapshotted and its
                    ' previous state is saved, all in that order. This lets later capacity
                    ' calculations read values that are consistent for this step.
                    For Each conflict As GivewayConflict In link.GivewayData.Conflicts
                        conflict.GivewayLink.StoplineVbmixed.Clock.Reset(timeIndex, _network.InputData)
                        conflict.GivewayLink.StoplineVbmixed.UpdateLinkTimesteps()
                        conflict.GivewayLink.StoplineVbmixed.Prepare()
                        conflict.GivewayLink.StoplineVbmixed.Timesteps(timestep).SnapshotGoFlow()
                        conflict.GivewayLink._stoplineStates(timestep).SavePrevious()

                        If conflict.Offsets.UpstreamSignalsVisible Then
                            For Each source As LinkSourceBase In conflict.GivewayLink.UpstreamSources
                                source.UpstreamLink.StoplineVbmixed.Clock.Reset(timeIndex, _network.InputData)
                                source.UpstreamLink.StoplineVbmixed.UpdateLinkTimesteps()
                                source.UpstreamLink.StoplineVbmixed.Prepare()
                                source.UpstreamLink.StoplineVbmixed.Timesteps(timestep).SnapshotGoFlow()
                                source.UpstreamLink._stoplineStates(timestep).SavePrevious()
                            Next
                        End If
                    Next
                Next

                ' A stopline that restricts visibility is also brought to this time and prepared,
                ' but it gets no go-flow snapshot or saved state.
                If _stopline.InputData.VisibilityRestricted Then
                    _stopline.VisibilityRestrictedByStopline.Clock.Reset(timeIndex, _network.InputData)
                    _stopline.VisibilityRestrictedByStopline.UpdateLinkTimesteps()
                    _stopline.VisibilityRestrictedByStopline.Prepare()
                End If
            End If



            '------- GO SIGNAL (all phases together)--------------
            Dim results As SimulationResults = Me.Timesteps2(timestep)
            ' Sums the demand of all approach links for this step. PendingEntryFlow is cleared so
            ' the release loop below can add to it from zero.
            Dim totalDemand As Double = 0.0
            For Each state As TimestepFlowState In Me._approachLinks.Select(Function(x) DirectCast(x, GivewayController)).Select(Function(x) x.States(timestep))
                state.Values(timestep) = state.Inflow
                totalDemand += state.Values(timestep)
                state.PendingEntryFlow = 0.0
            Next
            ' The total is stored in the queue slot for this timestep, so it waits in line behind
            ' any older unreleased demand.
            results.Demands(timestep) = totalDemand
            ApplyFlowToLastTimestep()
            ' A go flow of zero skips the release loop, leaving all queued demand waiting for a
            ' later step.
            Dim goFlow As Double = results.ResultGoFlow
            If goFlow <> 0.0 Then
                Dim released As Double = 0.0
                ' Releases queued demand oldest first from StartIndex. Example: goFlow 10,
                ' ScaleFactor 1, slots holding 4 then 8. The first slot is released whole
                ' (released 4) and StartIndex advances. For the second, 4+8 exceeds 10, so
                ' proportion is 6/8 = 0.75, released reaches 10, the slot keeps 2, and the loop
                ' exits with StartIndex still on that slot.
                Do
                    Dim index As Integer = ModuloWrapper.WrapIntoRange(Me.CurrentStep.StartIndex, timestepCount)
                    Dim demand As Double = results.Demands(index)
                    If demand > 0.0 Then
                        Dim proportion As Double = 1.0
                        demand *= Me.ScaleFactor
                        ' A partial proportion is used only when this slot would push released
                        ' past the limit. Clamping keeps it within 0 to 1, for example when goFlow
                        ' is negative.
                        If released + demand > goFlow Then
                            proportion = (goFlow - released) / demand
                            If proportion < 0.0 Then
                                proportion = 0.0
                            End If
                            If proportion > 1.0 Then
                                proportion = 1.0
                            End If
                        End If
                        released += demand * proportion
                        ' The queue keeps unscaled demand: only the unreleased share (1 -
                        ' proportion) stays in the slot.
                        Me.CurrentStep.Demands(index) *= 1.0 - proportion
                        For Each controller As GivewayController In Me._approachLinks.Select(Function(x) DirectCast(x, GivewayController))
                            Dim value As Double = controller.CurrentState.Values(index)
                            Dim removed As Double = value * proportion
                            Dim scaled As Double = removed * Me.ScaleFactor
                            controller.CurrentState.Values(index) = value - removed
                            ' Each link loses the same proportion of its own share in this slot,
                            ' and that amount, scaled, becomes its pending entry flow.
                            controller.CurrentState.PendingEntryFlow += scaled
                        Next
                        If proportion <> 1.0 Then
                            Exit Do
                        End If
                    End If
                    ' StartIndex is compared without wrapping against the unwrapped timeIndex, so
                    ' the loop stops after reaching the slot of the current time.
                    If Me.CurrentStep.StartIndex >= timeIndex Then
                        Exit Do
                    End If
                    Me.CurrentStep.StartIndex += 1
                Loop
            End If
        End Sub

        ''' -------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Sets the warmed up flag
        ''' </summary>
        ''' <param name="enabled"></param>
        ''' -------------------------------------------------------------------------------------------------
        Public Sub SetEnabled(enabled As Boolean)
            ' Stores the flag that SetRecording later passes to FlowCalculator as WarmedUp.
            Me._warmedUp = enabled
        End Sub

        ''' <summary>
        ''' Resets each timestep result and clears the pending flows of each link
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ResetLinks()
            ' Clears every timestep's results and each link's pending flows, and sets the scale
            ' back to 1. The loop relies on Timesteps2 and LinkList being set.
            For i As Integer = 0 To _network.InputData.TimeSteps - 1
                Timesteps2(i).Reset()
            Next
            For Each controller As GivewayController In LinkList
                controller.ClearAllPending()
            Next
            ScaleFactor = 1.0
        End Sub

        ''' <summary>
        ''' Determine the combined capacity of a give way link
        ''' 
        ''' Calculates the proportion of stopline flow that will conflict with
        ''' the giveway flow and puts all flows into the same units.
        ''' 
        ''' </summary>
        ''' <param name="link"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function ComputeLinkFlow(ByVal link As StoplineBase) As UnitFlowPCU
            ' Starts from the opposed saturation flow and subtracts each conflict's flow times its
            ' slope, clamping at zero after each conflict. For example, 900 minus 2×200 gives 500,
            ' and a further 1×600 gives 0 rather than -100.
            Dim combinedFlow As UnitFlowPCU = link.GivewayData.InputData.MaxFlowOpposed

            For Each conflict As GivewayConflict In link.GivewayData.Conflicts
                Dim conflictFlow As UnitFlowPCU = Me.ComputeConflictFlow(conflict)
                combinedFlow = UnitFlowPCU.Subtract(combinedFlow, UnitFlowPCU.Multiply(conflictFlow, conflict.Offsets.Slope))
                combinedFlow = UnitFlowPCU.Max(UnitFlowPCU.Zero, combinedFlow)
            Next
            Dim capacity As UnitFlowPCU = combinedFlow
            ' With conflicts, the capacity becomes a harmonic blend of two cases: only the first
            ' conflict, weighted by OpposedByConflict1Only, and all conflicts, weighted by the
            ' remainder. Example: firstFlow 600, combinedFlow 300, weight 0.5 gives 1/(0.5/600 +
            ' 0.5/300) = 400.
            If link.GivewayData.Conflicts.Count > 0 Then

                Dim firstFlow As UnitFlowPCU = link.GivewayData.InputData.MaxFlowOpposed

                Dim firstConflict As GivewayConflict = link.GivewayData.Conflicts(0)
                Dim firstConflictFlow As UnitFlowPCU = Me.ComputeConflictFlow(firstConflict)
                firstFlow = UnitFlowPCU.Subtract(firstFlow, UnitFlowPCU.Multiply(firstConflictFlow, firstConflict.Offsets.Slope))
                firstFlow = UnitFlowPCU.Max(UnitFlowPCU.Zero, firstFlow)
                Dim firstWeight As Double = link.GivewayData.InputData.OpposedByConflict1Only
                Dim otherWeight As Double = 1.0 - firstWeight
                capacity = New UnitFlowPCU(1.0 / (firstWeight / firstFlow.hour + otherWeight / combinedFlow.hour), Kind.Hours)
                ' A zero flow with a nonzero weight forces zero capacity. The weight-equals-1
                ' overrides come last because with the other weight 0 and its flow 0 the formula
                ' yields 0/0 = NaN, which they replace with the single flow.
                If firstFlow.hour = 0.0 And Not (firstWeight = 0.0) Then
                    capacity = UnitFlowPCU.Zero
                End If
                If combinedFlow.hour = 0.0 And Not (otherWeight = 0.0) Then
                    capacity = UnitFlowPCU.Zero
                End If
                If firstWeight = 1.0 Then
                    capacity = firstFlow
                End If
                If otherWeight = 1.0 Then
                    capacity = combinedFlow
                End If
            End If
            '	Method of weighting the giveways
            Dim giveWeight As Double = link.GivewayData.InputData.PercentOpposed
            Dim freeWeight As Double = 1.0 - giveWeight
            Dim freeFlow As UnitFlowPCU = link.GivewayData.InputData.MaxFlowUnopposed
            Dim weightedCapacity As New UnitFlowPCU(1.0 / (giveWeight / capacity.hour + freeWeight / freeFlow.hour), Kind.Hours)
            If capacity.hour = 0.0 And Not (giveWeight = 0.0) Then
                weightedCapacity = UnitFlowPCU.Zero
            End If
            If freeFlow.hour = 0.0 And Not (freeWeight = 0.0) Then
                weightedCapacity = UnitFlowPCU.Zero
            End If
            If giveWeight = 1.0 Then
                weightedCapacity = capacity
            End If
            If freeWeight = 1.0 Then
                weightedCapacity = freeFlow
            End If
            ' Any NaN that the zero and weight overrides do not replace stops the run with an
            ' exception instead of passing an undefined capacity on.
            If Double.IsNaN(weightedCapacity.hour) Then
                Throw New Exception("Invalid Giveway capacity!")
            End If
            Return weightedCapacity
        End Function

        'Builds the stopline results of each timestep.
        Public Overrides Sub SetRecording(ByVal recording As Boolean)
            ' For each timestep, sums over all links the per-second _outFlow as recycled flow,
            ' Inflow as clean flow and _inFlow as total flow. These sums, together with the step's
            ' go flow, flow sum and accumulated queue, form one StoplineTimestep.
            Dim timestepResults As New ArrayList()
            For i As Integer = 0 To Me._network.InputData.TimeSteps - 1
                Dim gdRecycledFlow As UnitFlowPCU = UnitFlowPCU.Zero
                Dim cleanFlow As UnitFlowPCU = UnitFlowPCU.Zero
                Dim gdTotalFlow As UnitFlowPCU = UnitFlowPCU.Zero
                For Each state As TimestepFlowState In LinksPdm.Select(Function(x) x.States(i))
                    gdRecycledFlow = UnitFlowPCU.Add(gdRecycledFlow, (New UnitFlowPCU(state._outFlow, Kind.Seconds)))
                    cleanFlow = UnitFlowPCU.Add(cleanFlow, (New UnitFlowPCU(state.Inflow, Kind.Seconds)))
                    gdTotalFlow = UnitFlowPCU.Add(gdTotalFlow, (New UnitFlowPCU(state._inFlow, Kind.Seconds)))
                Next
                Dim recycled As UnitFlowPCU = gdRecycledFlow
                Dim clean As UnitFlowPCU = cleanFlow
                Dim total As UnitFlowPCU = gdTotalFlow
                Dim results As SimulationResults = Me.Timesteps2(i)
                Dim stoplineGreenFlow As UnitFlowPCU = New UnitFlowPCU(results.ResultGoFlow, Kind.Seconds)
                Dim actualGreenGoFlow As UnitFlowPCU = New UnitFlowPCU(results.FlowSum, Kind.Seconds)
                Dim actualEffetiveGreen As New Occupancy(results.AccumulatedQueue)
                ' i is always below TimeSteps, so wrapped always equals i.
                Dim wrapped As Integer = i Mod Me._network.InputData.TimeSteps
                ' The locked and enabled input flags of the matching base timestep are passed
                ' through as the adaptive and flared flags.
                Dim isAdaptive As Boolean = Me.Timesteps(wrapped).Input._isLocked
                Dim isFlarred As Boolean = Me.Timesteps(wrapped).Input._isEnabled
                Dim timestepResult As New StoplineTimestep(isAdaptive, isFlarred, results.Period, stoplineGreenFlow, actualGreenGoFlow, actualEffetiveGreen, recycled, clean, total, recording)
                timestepResults.Add(timestepResult)
            Next
            ' All per-timestep results are handed to FlowCalculator together with the warmed-up
            ' flag set by SetEnabled.
            _results = New FlowCalculator(_network.InputData, Me, Me.WarmedUp, 0.0, timestepResults, recording)
        End Sub

#End Region

        Public ReadOnly Property LinksPdm() As System.Collections.Generic.ICollection(Of GivewayController)
            Get
                ' Returns the live list itself, so it is Nothing before InitializeRun.
                Return LinkList
            End Get
        End Property

        ''' <summary>
        ''' Creates the GivewayLinkModel object using the network and input parameters.
        ''' </summary>
        ''' <param name="networkIn"></param>
        ''' <param name="inputDataIn"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal networkIn As NetworkSimulator, ByVal inputDataIn As CtmLink)
            MyBase.New(networkIn, inputDataIn)

            ' Both arrays get TimeSteps entries. Each entry is created once and stored in both,
            ' while its Demands queue is left for InitializeRun to size.
            ReDim Me.Timesteps(Me._network.InputData.TimeSteps - 1)
            ReDim Timesteps2(Me._network.InputData.TimeSteps - 1)

            For i As Integer = 0 To Me._network.InputData.TimeSteps - 1
                Timesteps2(i) = New SimulationResults(Me.InputData.Timesteps(i))
                Timesteps(i) = Timesteps2(i)
            Next
        End Sub

#Region "Create the network"

        Public Overrides Sub InitializeRun()
            MyBase.InitializeRun()
            ' Every base link is cast to GivewayController, so a link of another type makes this
            ' cast throw.
            Me.LinkList = New System.Collections.Generic.List(Of GivewayController)
            For Each link As StoplineBase In Me.links
                Me.LinkList.Add(DirectCast(link, GivewayController))
            Next

            'Zero all the PDM queues

            For i As Integer = 0 To _network.InputData.TimeSteps - 1
                ' Each timestep's queue starts empty, with its head at slot 0 and TimeSteps zeroed
                ' demand slots. Prepare's Array.Copy depends on this size.
                Timesteps2(i).StartIndex = 0
                ReDim Timesteps2(i).Demands(_network.InputData.TimeSteps - 1)
                For j As Integer = 0 To _network.InputData.TimeSteps - 1
                    Timesteps2(i).Demands(j) = 0
                Next
            Next

            ScaleFactor = 1
        End Sub

#End Region

#Region "Warm Up Network"

        Public Overrides Sub Run()
            MyBase.Run()

            ' After the base run finishes, the per-timestep results and step pointers are
            ' released. Any later use of Timesteps2, PreviousStep or CurrentStep finds Nothing.
            Timesteps2 = Nothing
            PreviousStep = Nothing
            CurrentStep = Nothing
        End Sub

#End Region

#Region "Running Simulation"

        Public Overrides Sub UpdateLinkTimesteps()
            MyBase.UpdateLinkTimesteps()
            ' Points the two step fields at the clock's timesteps. Prepare, the release loops and
            ' the flow sums all read them, so this must run first in each step.
            PreviousStep = Me.Timesteps2(Me.Clock.PreviousTimestep)
            CurrentStep = Me.Timesteps2(Me.Clock.CurrentTimestep)
        End Sub

        ''' <summary>
        ''' Records each link's current inflow as its share of the current slot and stores the total
        ''' as that slot's demand, which is the clock-driven form of the recording in
        ''' ProcessTimestep.
        ''' </summary>
        Public Sub SumLinkFlows()
            Dim total As Double = 0.0
            For Each Item As GivewayController In LinksPdm
                Item.CurrentState.Values(Clock.CurrentTimestep) = Item.CurrentState.Inflow
                total += Item.CurrentState.Values(Clock.CurrentTimestep)
            Next
            CurrentStep.Demands(Clock.CurrentTimestep) = total
        End Sub

        ''' <summary>
        ''' Accumulates each link's backlog from its previous value and stores the summed backlog as
        ''' the step's potential flow.
        ''' </summary>
        Public Sub SumLinkDelays()
            Dim total As Double = 0.0
            For Each internalLink As GivewayController In LinksPdm
                ' Backlog grows by inflow times the timestep length. Example: inflow 0.5 with
                ' TimestepLength.second of 2 adds 1.
                internalLink.CurrentState.Backlog = internalLink.PreviousState.Backlog + internalLink.CurrentState.Inflow * _network.InputData.TimestepLength.second
                total += internalLink.CurrentState.Backlog
            Next
            CurrentStep.PotentialFlow = total
        End Sub

        Public Overrides Sub UpdateFlows(ByVal time As Double)
            ' Only a positive go flow leads to the subclass's ApplyFlowLimit, so steps without
            ' green leave flows untouched.
            If CurrentStep.ResultGoFlow > 0.0 Then
                ApplyFlowLimit()
            End If
        End Sub

#End Region

#Region "Fill Output File"

        Public Overrides Sub Prepare()
            ' Carries the queue head and all demand slots over from the previous step, so
            ' unreleased demand stays queued. Each link then prepares its own timestep.
            Me.CurrentStep.StartIndex = Me.PreviousStep.StartIndex
            ' Copies TimeSteps entries, so both Demands arrays must hold at least TimeSteps entries.
            ' InitializeRun sizes them to exactly that.
            Array.Copy(Me.PreviousStep.Demands, Me.CurrentStep.Demands, Me._network.InputData.TimeSteps)
            For Each controller As GivewayController In LinkList
                controller.PrepareTimestep()
            Next
        End Sub

        ''' <summary>
        ''' Consumes the green signal (all phases together)
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub PropagateFlow()
            ' Releases queued demand oldest first against BaseOutFlow, the same way
            ' ProcessTimestep does, but stops at Clock.CurrentTime. A limit of zero releases
            ' nothing: the first positive slot gets proportion 0 and the loop exits.
            Dim availableFlow As Double = Me.BaseOutFlow
            Dim timestepCount As Integer = Me._network.InputData.TimeSteps
            Dim released As Double = 0.0
            Do
                Dim key As Integer = ModuloWrapper.WrapIntoRange(Me.CurrentStep.StartIndex, timestepCount)
                Dim demand As Double = Me.CurrentStep.Demands(key)
                If demand > 0.0 Then
                    Dim proportion As Double = 1.0
                    demand *= Me.ScaleFactor
                    If released + demand > availableFlow Then
                        proportion = (availableFlow - released) / demand
                        If proportion < 0.0 Then
                            proportion = 0.0
                        End If
                        If proportion > 1.0 Then
                            proportion = 1.0
                        End If
                    End If
                    released += demand * proportion
                    Me.CurrentStep.Demands(key) *= 1.0 - proportion
                    For Each Item As GivewayController In LinksPdm
                        Dim value As Double = Item.CurrentState.Values(key)
                        Dim removed As Double = value * proportion
                        Dim scaled As Double = removed * Me.ScaleFactor
                        Item.CurrentState.Values(key) = value - removed
                        ' Each link's released share, scaled, is added to CarryOver, and its
                        ' backlog drops by the unscaled share times the timestep length. Example:
                        ' 3 removed with a length of 2 takes 6 off.
                        Item.CarryOver += scaled
                        Item.CurrentState.Backlog -= removed * Me._network.InputData.TimestepLength.second
                    Next
                    If proportion <> 1.0 Then
                        Exit Do
                    End If
                End If
                If Me.CurrentStep.StartIndex >= Me.Clock.CurrentTime Then
                    Exit Do
                End If
                Me.CurrentStep.StartIndex += 1
            Loop
            ' After releasing, the step's potential flow is rebuilt as the sum of the links'
            ' remaining backlogs.
            Me.CurrentStep.PotentialFlow = 0.0
            For Each controller As GivewayController In LinksPdm
                Me.CurrentStep.PotentialFlow += controller.CurrentState.Backlog
            Next
        End Sub

        Public Sub UpdateScale()
            ' Recomputes the demand scale from the whole cycle's go flow and inflow, as done by
            ' ComputeDemandRatio.
            Me.ScaleFactor = Me.ComputeScaleFactor()
        End Sub

        ''' <summary>
        ''' Scales demand down only when inflow exceeds go flow. Example: ratio 2 gives 0.5, and a
        ''' ratio below 1 gives 1. A factor of zero, which can only come from an infinite ratio,
        ''' falls back to 1.
        ''' </summary>
        Private Function ComputeScaleFactor() As Double
            Dim ratio As Double = Me.ComputeDemandRatio()
            If ratio < 1.0 Then
                Return 1.0
            End If
            Dim factor As Double = 1.0 / ratio
            If factor = 0.0 Then
                Return 1.0
            End If
            Return factor
        End Function

        Protected Overridable Function ComputeDemandRatio() As Double
            Dim InstantaneousPdmClean As Double = 0.0
            For i As Integer = 0 To Me._network.InputData.TimeSteps - 1
                ' Reads the go flow through the base Timesteps array, which holds the same objects
                ' as Timesteps2.
                InstantaneousPdmClean += Me.Timesteps(i).ResultGoFlow
            Next
            ' Both totals are divided by the same CycleLength.second, so that divisor cancels in
            ' the ratio.
            InstantaneousPdmClean = (InstantaneousPdmClean / Me._network.InputData.CycleLength.second)
            Dim pdmRecycled As Double = 0.0
            Dim timestepCount As Integer = Me._network.InputData.TimeSteps
            For Each Item As GivewayController In LinksPdm
                For j As Integer = 0 To timestepCount - 1
                    pdmRecycled += Item.States(j).Inflow
                Next
            Next
            pdmRecycled = (pdmRecycled / Me._network.InputData.CycleLength.second)

            'NaN and infinity checks.....
            Dim ratio As Double = pdmRecycled / InstantaneousPdmClean
            ' No inflow gives ratio 0. No go flow gives 999999, and because that check comes
            ' second it wins even when inflow is also zero, so ComputeScaleFactor then returns
            ' about 0.000001.
            If pdmRecycled = 0.0 Then
                ratio = 0.0
            End If
            If InstantaneousPdmClean = 0.0 Then
                ratio = 999999.0
            End If
            Return ratio
        End Function

        Public Overrides Sub UpdateOutFlow()
            MyBase.UpdateOutFlow()

            ' The queue carries on from the previous step. Example: previous 5 and a net change of
            ' 1 over a length of 2 gives 7.
            Dim InternalLinksPDMFlow As Double = PreviousStep.AccumulatedQueue

            For Each Item As GivewayController In LinksPdm
                Dim state As TimestepFlowState = Item.CurrentState
                ' The queue changes by the difference between _outFlow and _inFlow, taken over
                ' the timestep length, for each link.
                InternalLinksPDMFlow += (state._outFlow - state._inFlow) * Me._network.InputData.TimestepLength.second
            Next

            ' The result is floored at 0.0000000001 rather than zero, so the stored queue is
            ' always positive.
            CurrentStep.AccumulatedQueue = Math.Max(InternalLinksPDMFlow, 0.0000000001)

            Dim totalInFlow As Double = 0.0
            For Each Item As StoplineBase In links
                totalInFlow += Item._currentState._inFlow
            Next

            ' The approach's out flow is set to the sum of the links' current _inFlow values.
            CurrentFlow.SetResultOutFlow(totalInFlow)
        End Sub


#End Region

#Region "Journey Times"

        ''' <summary>
        ''' Works out how a flow of maximumFlow would split across links by walking the queue from
        ''' the current head to Clock.CurrentTime. It uses a local copy of the head and changes no
        ''' demand. It returns each link's scaled share and the unscaled demand covered.
        ''' </summary>
        Public Overrides Function ComputeFlow(ByVal maximumFlow As Double, ByVal mode As Integer, ByVal upstreamApproach As Cpdm.Stoplines.Approach) As OutflowTargets
            Dim timestepCount As Integer = Me._network.InputData.TimeSteps
            Dim InstantaneousPdmQueue As Integer = Me.CurrentStep.StartIndex
            Dim INSTANTANEOUS_CUMULATIVE_PCU_EXITING_FROM_ACTIVATED_LINKS As New Dictionary(Of StoplineBase, Double)

            For Each Item As StoplineBase In links
                ' Every link gets an entry starting at 0. Each link must appear in links only
                ' once, since Dictionary.Add throws on a repeated key.
                INSTANTANEOUS_CUMULATIVE_PCU_EXITING_FROM_ACTIVATED_LINKS.Add(Item, 0.0)
            Next
            Dim totalDemand As Double = 0.0
            Dim totalDeparted As Double = 0.0
            Do
                Dim index As Integer = ModuloWrapper.WrapIntoRange(InstantaneousPdmQueue, timestepCount)
                Dim demand As Double = Me.CurrentStep.Demands(index)
                If demand > 0.0 Then
                    Dim PCUs_DEPARTING_FROM_UPSTREAM_LINKS As Double = 0.0
                    ' Mode 0 uses the queued demand itself. Any other mode sums, over the upstream
                    ' approach's links, the values of each source whose upstream stopline has this
                    ' approach's id, times FlowMultiplier, so upstreamApproach must be non-Nothing
                    ' in that case.
                    Select Case mode
                        Case 0
                            PCUs_DEPARTING_FROM_UPSTREAM_LINKS = demand
                        Case Else
                            For Each Item As StoplineBase In upstreamApproach.links
                                For Each UpstreamSource As LinkSourceBase In Item.UpstreamSources
                                    If UpstreamSource.UpstreamLink.StoplineVbmixed.InputData._id = InputData._id Then
                                        PCUs_DEPARTING_FROM_UPSTREAM_LINKS += DirectCast(UpstreamSource.UpstreamLink, GivewayController).CurrentState.Values(index) * UpstreamSource.InputData.FlowMultiplier
                                    End If
                                Next
                            Next
                    End Select


                    PCUs_DEPARTING_FROM_UPSTREAM_LINKS *= ScaleFactor

                    Dim proportionOfTimestepPDM As Double = 1.0
                    ' The first slot that would exceed maximumFlow gets a partial proportion
                    ' clamped to 0 to 1 and ends the walk. Example: maximum 5, departed 3, slot 4
                    ' gives 0.5.
                    If (totalDeparted + PCUs_DEPARTING_FROM_UPSTREAM_LINKS > maximumFlow) Then
                        proportionOfTimestepPDM = (maximumFlow - totalDeparted) / PCUs_DEPARTING_FROM_UPSTREAM_LINKS
                        If proportionOfTimestepPDM < 0.0 Then
                            proportionOfTimestepPDM = 0.0
                        End If
                        If proportionOfTimestepPDM > 1.0 Then
                            proportionOfTimestepPDM = 1.0
                        End If
                    End If
                    totalDemand += demand * proportionOfTimestepPDM
                    totalDeparted += PCUs_DEPARTING_FROM_UPSTREAM_LINKS * proportionOfTimestepPDM

                    For Each Link As GivewayController In LinksPdm
                        Dim dblToAdd As Double = (Link.CurrentState.Values(index) * proportionOfTimestepPDM) * ScaleFactor
                        INSTANTANEOUS_CUMULATIVE_PCU_EXITING_FROM_ACTIVATED_LINKS(Link) = INSTANTANEOUS_CUMULATIVE_PCU_EXITING_FROM_ACTIVATED_LINKS(Link) + dblToAdd
                    Next

                    If proportionOfTimestepPDM <> 1.0 Then
                        Exit Do
                    End If
                End If
                If InstantaneousPdmQueue >= Me.Clock.CurrentTime Then
                    Exit Do
                End If
                InstantaneousPdmQueue += 1
            Loop


            Return New OutflowTargets(INSTANTANEOUS_CUMULATIVE_PCU_EXITING_FROM_ACTIVATED_LINKS, totalDemand)
        End Function


#End Region

#Region "Utilities"

        Public Overrides Sub Simulate()
            ' Decides how many vehicles leave this step, as the smaller of those waiting and the
            ' go flow, and splits them across the links.
            Dim genOutSoFar As Double = Me.CurrentStep.ResultGoFlow


            'Calculate how many PCUs are present on the lead arm but not on an exit link.

            'Start by totalling up the TOTAL PCUs that have departed from the activated links
            Dim TOTAL_DEPARTED_ACTIVATED As Double = 0.0
            For Each link As StoplineBase In Me._approachLinks.Select(Function(x) DirectCast(x, StoplineBase))
                TOTAL_DEPARTED_ACTIVATED += DirectCast(link, GivewayController).CurrentState.Inflow
            Next

            ' Traffic due to leave is the previous backlog turned back into a per-step amount plus
            ' this step's inflow. Example: backlog 10 with TimestepLength.second of 2 gives 5, and
            ' inflow 3 makes 8. With a go flow of 6, only 6 depart.
            Dim PCUs_THAT_SHOULD_EXIT_THIS_LEAD_LINK As Double = Me.PreviousStep.PotentialFlow / Me._network.InputData.TimestepLength.second + TOTAL_DEPARTED_ACTIVATED


            Dim PCU_THAT_SHOULD_HAVE_DEPARTED_ACTIVATED_LINK As Double

            ' This takes the smaller of the traffic due to leave and the go flow.
            If PCUs_THAT_SHOULD_EXIT_THIS_LEAD_LINK <= genOutSoFar Then
                'If there has been enough green time to discharge everyone (who should have departed).....
                PCU_THAT_SHOULD_HAVE_DEPARTED_ACTIVATED_LINK = PCUs_THAT_SHOULD_EXIT_THIS_LEAD_LINK
            Else
                'If there hasn't been enough green to discharge away all the traffic.....
                PCU_THAT_SHOULD_HAVE_DEPARTED_ACTIVATED_LINK = genOutSoFar
            End If


            'Add the departed PCUs to all activated links.
            'Don't add any PCUs to any activated links if none should have departed
            If PCU_THAT_SHOULD_HAVE_DEPARTED_ACTIVATED_LINK > 0.0 Then
                ' A single link receives the whole departing amount directly, with no queue walk.
                If Me.LinksPdm.Count = 1 Then
                    Dim firstLink As GivewayController = Me.LinksPdm.ElementAtOrDefault(0)
                    firstLink.CurrentState.SetPotentialOutFlow(PCU_THAT_SHOULD_HAVE_DEPARTED_ACTIVATED_LINK)
                Else
                    ' With several links, the amount is split by walking the queue in mode 0. Each
                    ' approach link is looked up in the result by key, so each approach link needs
                    ' an entry there.
                    Dim initialLinkJourneyTimesForActivatedLinks As OutflowTargets = Me.ComputeFlow(PCU_THAT_SHOULD_HAVE_DEPARTED_ACTIVATED_LINK, 0, Nothing)
                    Dim targetFlows As Dictionary(Of StoplineBase, Double) = initialLinkJourneyTimesForActivatedLinks.TargetFlows
                    Dim totalOutflow As Double = initialLinkJourneyTimesForActivatedLinks.TotalOutflow
                    For Each item As StoplineBase In Me._approachLinks
                        item._currentState.SetPotentialOutFlow(targetFlows(item))
                    Next
                End If
            Else
                ' When nothing should depart, every link's potential out flow is set to 0.
                For Each upstreamMovement As StoplineBase In Me._approachLinks
                    upstreamMovement._currentState.SetPotentialOutFlow(0.0)
                Next
            End If
            ' The step's own potential out flow is the total departing amount, however it was
            ' split.
            Me.CurrentStep.SetPotentialOutFlow(PCU_THAT_SHOULD_HAVE_DEPARTED_ACTIVATED_LINK)
        End Sub

#End Region

    End Class

End Namespace
