' Limits how much traffic a give-way link can release, based on the state of the stoplines in its
' downstream flare. ApplyFlowLimit is the entry point and uses three checks on the flare's
' downstream flares to choose a path. One path hands control back to PropagateFlow. The others
' build a per-link probability with BuildLinkProbabilities and pass it to ApplyDischarge. The
' probabilities are Poisson terms fed by the arrival rates that UpdateStoplineDelayEstimates
' writes into each stopline's CarryOverDelay, so that update has to run before them. SetCpdmFlare
' must be called before any of this. InitializeRun allocates the per-timestep arrays that the
' discharge and queue code read and write.
Imports FrameworkModelUnits
Imports Cpdm.Units
Imports MeasureModel
Imports Cpdm.Stoplines
Imports App.Traffic.Flow
Imports Cpdm.Cycles
Imports App.NetworkSimulation
Imports App.Stoplines
Imports Cpdm.Approaches
Imports Cpdm.Sources
Imports NetworkModel
Imports Cpdm.Timing
Imports TransytModel.TrafficModel.TRANSYT

Namespace Cpdm.Control
Public Class PdmFlareController
    Inherits GivewayLinkModel

    ''' <summary>
    ''' Holds Nothing until SetCpdmFlare is called. Every method that walks Downstreams or reads the
    ''' shortest, middle or largest stopline dereferences it.
    ''' </summary>
    Private _cpdmFlare As VbFlare = Nothing

    Public ReadOnly Property CPDMFlare As VbFlare
        Get
            Return _cpdmFlare
        End Get
    End Property

    ''' <summary>
    ''' Walks two levels of the flare tree. A signal-controlled downstream flare is tested itself.
    ''' Any other downstream flare is skipped, and each of its own downstream flares is tested
    ''' instead. The result is True once any tested flare reports IsQueueEmptyNow at the current
    ''' time. It is False when Downstreams is empty.
    ''' </summary>
    Public Function IsDownstreamQueueActive() As Boolean
        Dim result As Boolean = False
        For Each flare As VbFlareInternal In _cpdmFlare.Downstreams
            If (flare.RootStopline.InputData._isSignalControlled) Then
                If (flare.IsQueueEmptyNow(Clock.CurrentTime)) Then
                    result = True
                End If
            Else
                For Each innerFlare As VbFlareInternal In flare.Downstreams
                    If (innerFlare.IsQueueEmptyNow(Clock.CurrentTime)) Then
                        result = True
                    End If
                Next
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Uses the same two-level walk as IsDownstreamQueueActive. Returns True if any tested flare
    ''' reports HasNoGoFlow at the current time. ApplyFlowLimit uses this result to choose between
    ''' discharge and plain propagation.
    ''' </summary>
    Public Function HasDownstreamDischarge() As Boolean
        Dim result As Boolean = False
        For Each flare As VbFlareInternal In _cpdmFlare.Downstreams
            If (flare.RootStopline.InputData._isSignalControlled) Then
                If (flare.HasNoGoFlow(Clock.CurrentTime)) Then
                    result = True
                End If
                If Not flare.IsQueueEmptyNow(Clock.CurrentTime) Then Continue For
            Else
                For Each innerFlare As VbFlareInternal In flare.Downstreams
                    If innerFlare.HasNoGoFlow(Clock.CurrentTime) Then
                        result = True
                    End If
                    innerFlare.IsQueueEmptyNow(Clock.CurrentTime)
                Next
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Reads the state of the previous timestep rather than the current one, using the same
    ''' two-level walk over the flare tree.
    ''' </summary>
    Public Function IsDownstreamQueueOnly() As Boolean
        Dim blocked As Boolean = False
        Dim empty As Boolean = False
        ' The step before the current time, wrapped into the TimeSteps range so the index stays
        ' inside the per-step arrays.
        Dim previous As Integer = ModuloWrapper.WrapIntoRange(Clock.CurrentTime - 1, _network.InputData.TimeSteps)
        For Each flare As VbFlareInternal In _cpdmFlare.Downstreams
            If (flare.RootStopline.InputData._isSignalControlled) Then
                If (flare.IsBlockedWithDemand(previous)) Then
                    blocked = True
                End If
                If (flare.IsQueueEmpty(previous)) Then
                    empty = True
                End If
            Else
                For Each innerFlare As VbFlareInternal In flare.Downstreams
                    If innerFlare.IsBlockedWithDemand(previous) Then blocked = True
                    If (innerFlare.IsQueueEmpty(previous)) Then
                        empty = True
                    End If
                Next
            End If
        Next
        ' In Visual Basic, = binds tighter than And, so this is blocked And (empty = False). It is
        ' True only when at least one tested flare was blocked with demand and none of them had an
        ' empty queue.
        Return blocked And empty = False
    End Function

    ''' <summary>
    ''' Throws when flare is Nothing. The rest of the class assumes a non-null flare with populated
    ''' Downstreams.
    ''' </summary>
    Public Sub SetCpdmFlare(ByVal flare As VbFlare)
        _cpdmFlare = flare
        If (flare Is Nothing) Then Throw New Exception("Missing CPDM Data")
    End Sub

    ''' <summary>
    ''' Returns a code for which of the first two downstream flares' root stoplines the link's
    ''' downstream sources reach. 0 means neither, 1 means only Downstreams(0), 2 means only
    ''' Downstreams(1), and 3 means both, in either order. Example: sources reaching Downstreams(1)
    ''' and then Downstreams(0) give 2 and then 3. Downstreams must hold at least two entries once a
    ''' source fails the first test.
    ''' </summary>
    Public Function ClassifyStoplineCombination(ByVal link As StoplineBase) As Integer
        Dim combination As Integer = 0
        For Each source As LinkSourceBase In link.DownstreamSources
            If (source.DownstreamLink.Stopline.Equals(CPDMFlare.Downstreams(0).RootStoplinePdm)) Then
                If (combination = 2) Then
                    combination = 3
                Else
                    combination = 1
                End If
            ElseIf (source.DownstreamLink.Stopline.Equals(CPDMFlare.Downstreams(1).RootStoplinePdm)) Then
                If (combination = 1) Then
                    combination = 3
                Else
                    combination = 2
                End If
            End If
        Next
        Return combination
    End Function

    ''' <summary>
    ''' Appends one decimal digit per matching downstream source, in source order. Example: sources
    ''' reaching flares 1, 0 and 2 give 2, then 21, then 213. Sources that match none of the three
    ''' root stoplines add no digit. Downstreams(2) is read only when the first two tests fail.
    ''' </summary>
    Public Function GetStoplineSequenceCode(ByVal link As StoplineBase) As Integer
        Dim code As Integer = 0
        For Each source As LinkSourceBase In link.DownstreamSources
            If (source.DownstreamLink.Stopline.Equals(CPDMFlare.Downstreams(0).RootStoplinePdm)) Then
                code = code * 10 + 1
            ElseIf (source.DownstreamLink.Stopline.Equals(CPDMFlare.Downstreams(1).RootStoplinePdm)) Then
                code = code * 10 + 2
            ElseIf (source.DownstreamLink.Stopline.Equals(CPDMFlare.Downstreams(2).RootStoplinePdm)) Then
                code = code * 10 + 3
            End If
        Next
        Return code
    End Function

    ''' <summary>
    ''' Estimates a probability for the link from two downstream stoplines, picked by
    ''' ClassifyStoplineCombination. Each stopline that has stopped (go flow below 0.00001)
    ''' contributes P(N ≤ count). Here N is Poisson with mean periods × CarryOverDelay ×
    ''' TimestepLength.second, and count is the free storage in vehicles. Each probability is capped
    ''' at 0.99. When both stoplines are reached, the two are blended by flow share.
    ''' </summary>
    Public Function ComputeCombinedArrivalProbability(ByVal link As StoplineBase) As Double
        Dim probability1 As Double = 0.0
        Dim probability2 As Double = 0.0
        Dim result As Double
        Dim stepCount As Integer = _network.InputData.TimeSteps
        Dim hasNext0 As Boolean = False
        Dim hasNext1 As Boolean = False
        ' A flare that has downstream flares of its own is replaced by its first child. hasNext0
        ' and hasNext1 record this so the parent's storage can be added to the count later.
        Dim flare0 As VbFlareInternal = CPDMFlare.Downstreams(0)
        If (CPDMFlare.Downstreams(0).Downstreams.Count > 0) Then
            hasNext0 = True
            flare0 = CPDMFlare.Downstreams(0).Downstreams(0)
        End If
        If (flare0 Is Nothing) Then Throw New Exception("Flare at index 0 is null.")
        Dim flare1 As VbFlareInternal = CPDMFlare.Downstreams(1)
        If (CPDMFlare.Downstreams(1).Downstreams.Count > 0) Then
            hasNext1 = True
            flare1 = CPDMFlare.Downstreams(1).Downstreams(0)
        End If
        If (flare1 Is Nothing) Then Throw New Exception("Flare at index 1 is null.")
        Dim stopline0 As StoplineModel = flare0.RootStoplinePdm
        If (stopline0 Is Nothing) Then Throw New Exception("Stopline at index 0 is null.")
        Dim stopline1 As StoplineModel = flare1.RootStoplinePdm
        If (stopline1 Is Nothing) Then Throw New Exception("Stopline at index 1 is null.")
        ' RecordedTime serves as the start of the stopline's queue. The PotentialFlow recorded at
        ' that step, wrapped into the cycle, is taken as the queue already standing there.
        Dim start0 As Integer = stopline0.CurrentState.RecordedTime
        Dim start1 As Integer = stopline1.CurrentState.RecordedTime
        Dim queue0 As Occupancy = New Occupancy(stopline0.Timesteps2(ModuloWrapper.WrapIntoRange(start0, stepCount)).PotentialFlow)
        Dim queue1 As Occupancy = New Occupancy(stopline1.Timesteps2(ModuloWrapper.WrapIntoRange(start1, stepCount)).PotentialFlow)
        ' Classification 1 or 3 fills probability1. Classification 0 runs neither block, so both
        ' probabilities stay 0.0, the blend's denominator is 0, and the result is 0.0.
        If (ClassifyStoplineCombination(link) = 1 Or (ClassifyStoplineCombination(link) = 3)) Then
            Dim count0 As Integer = -1
            ' A stopline with go flow is not blocking, so its count stays -1. The loop below then
            ' leaves the product unchanged for that stopline.
            If (stopline0.CurrentFlow.ResultGoFlow < 0.00001) Then
                Dim pcuFactor As Double = stopline0.InputData.PcuFactor
                Dim storage As Fraction = New QueueState(stopline0.links(0).InputData.Stopline._linkCapacity, pcuFactor).veh
                Dim queued As Fraction = New QueueState(queue0, pcuFactor).veh
                ' Free spaces = storage − 1 − queued, in vehicles, floored at 0. CInt rounds half
                ' to even. Example: storage 10.4 and queued 3.0 give 6.4, so count0 = 6.
                count0 = Math.Max(CInt(storage.value - 1.0 - queued.value), 0)
                If (hasNext0) Then
                    ' When flare0 is a child flare, the parent flare's link storage is added, so
                    ' the count covers both stretches of road.
                    Dim extraStorage As Fraction = New QueueState(CPDMFlare.Downstreams(0).RootStoplinePdm.links(0).InputData.Stopline._linkCapacity, pcuFactor).veh
                    count0 = Math.Max(CInt(storage.value + extraStorage.value - 1.0 - queued.value), 0)
                End If
            Else
                count0 = -1
            End If
            Dim count1 As Integer = -1
            If (stopline1.CurrentFlow.ResultGoFlow < 0.00001) Then
                Dim pcuFactor2 As Double = stopline1.InputData.PcuFactor
                Dim storage As Fraction = New QueueState(stopline1.links(0).InputData.Stopline._linkCapacity, pcuFactor2).veh
                Dim queued As Fraction = New QueueState(queue1, pcuFactor2).veh
                count1 = Math.Max(CInt(storage.value - 1.0 - queued.value), 0)
                If (hasNext1) Then
                    Dim extraStorage As Fraction = New QueueState(CPDMFlare.Downstreams(1).RootStoplinePdm.links(0).InputData.Stopline._linkCapacity, pcuFactor2).veh
                    count1 = Math.Max(CInt(storage.value + extraStorage.value - 1.0 - queued.value), 0)
                End If
            Else
                count1 = -1
            End If
            probability1 = 1.0
            ' Pass 1 handles stopline0 and pass 2 handles stopline1. The two factors multiply, so
            ' the result is the joint probability that neither stopline overflows. Example: count0
            ' = 1 and mean 0.5 give (1 + 0.5) × e^−0.5 ≈ 0.910.
            For pass As Integer = 1 To 2
                Dim periods As Integer
                If pass = 1 Then
                    periods = Clock.CurrentTime - stopline0.CurrentState.RecordedTime
                Else
                    periods = Clock.CurrentTime - stopline1.CurrentState.RecordedTime
                End If
                If (pass = 1 And count0 > -1) Then
                    Dim sum As Double = 0.0
                    For k As Integer = 0 To count0
                        ' Builds (λt)^k / k! with λt = periods * CarryOverDelay * TimestepLength.second. For
                        ' k of 0 or 1 the factorial is 1, so no division is done.
                        Dim term As Double = Math.Pow(periods * stopline0.CurrentState.CarryOverDelay * _network.InputData.TimestepLength.second, CDbl(k))
                        If (k > 1) Then
                            For divisor As Integer = 1 To k
                                term /= divisor
                            Next
                        End If
                        sum += term
                    Next
                    probability1 *= sum
                ElseIf (pass = 2 And count1 > -1) Then
                    Dim sum As Double = 0.0
                    For k As Integer = 0 To count1
                        Dim term As Double = Math.Pow(periods * stopline1.CurrentState.CarryOverDelay * _network.InputData.TimestepLength.second, CDbl(k))
                        If (k > 1) Then
                            For divisor As Integer = 1 To k
                                term /= divisor
                            Next
                        End If
                        sum += term
                    Next
                    probability1 *= sum
                End If
                If (pass = 1 And count0 > -1) Then
                    ' The e^−λ factor turns the partial sum of λ^k/k! into a Poisson cumulative
                    ' probability.
                    probability1 *= Math.Exp(-periods * stopline0.CurrentState.CarryOverDelay * _network.InputData.TimestepLength.second)
                End If
                If (pass = 2 And count1 > -1) Then
                    probability1 *= Math.Exp(-periods * stopline1.CurrentState.CarryOverDelay * _network.InputData.TimestepLength.second)
                End If
            Next
        End If
        ' This block evaluates the same expressions as the one above, so for classification 3
        ' probability2 comes out equal to probability1.
        If (ClassifyStoplineCombination(link) = 2 Or (ClassifyStoplineCombination(link) = 3)) Then
            Dim count0 As Integer = -1
            If (stopline0.CurrentFlow.ResultGoFlow < 0.00001) Then
                Dim pcuFactor As Double = stopline0.InputData.PcuFactor
                Dim storage As Fraction = New QueueState(stopline0.links(0).InputData.Stopline._linkCapacity, pcuFactor).veh
                Dim queued As Fraction = New QueueState(queue0, pcuFactor).veh
                count0 = Math.Max(CInt(storage.value - 1.0 - queued.value), 0)
                If (hasNext0) Then
                    Dim extraStorage As Fraction = New QueueState(CPDMFlare.Downstreams(0).RootStoplinePdm.links(0).InputData.Stopline._linkCapacity, pcuFactor).veh
                    count0 = Math.Max(CInt(storage.value + extraStorage.value - 1.0 - queued.value), 0)
                End If
            Else
                count0 = -1
            End If
            Dim count1 As Integer = -1
            If (stopline1.CurrentFlow.ResultGoFlow < 0.00001) Then
                Dim pcuFactor2 As Double = stopline1.InputData.PcuFactor
                Dim storage As Fraction = New QueueState(stopline1.links(0).InputData.Stopline._linkCapacity, pcuFactor2).veh
                Dim queued As Fraction = New QueueState(queue1, pcuFactor2).veh
                count1 = Math.Max(CInt(storage.value - 1.0 - queued.value), 0)
                If (hasNext1) Then
                    Dim extraStorage As Fraction = New QueueState(CPDMFlare.Downstreams(1).RootStoplinePdm.links(0).InputData.Stopline._linkCapacity, pcuFactor2).veh
                    count1 = Math.Max(CInt(storage.value + extraStorage.value - 1.0 - queued.value), 0)
                End If
            Else
                count1 = -1
            End If
            probability2 = 1.0
            For pass As Integer = 1 To 2
                Dim periods As Integer
                If pass = 1 Then
                    periods = Clock.CurrentTime - stopline0.CurrentState.RecordedTime
                Else
                    periods = Clock.CurrentTime - stopline1.CurrentState.RecordedTime
                End If
                If (pass = 1 And count0 > -1) Then
                    Dim sum As Double = 0.0
                    For k As Integer = 0 To count0
                        Dim term As Double = Math.Pow(periods * stopline0.CurrentState.CarryOverDelay * _network.InputData.TimestepLength.second, CDbl(k))
                        If (k > 1) Then
                            For divisor As Integer = 1 To k
                                term /= divisor
                            Next
                        End If
                        sum += term
                    Next
                    probability2 *= sum
                ElseIf (pass = 2 And count1 > -1) Then
                    Dim sum As Double = 0.0
                    For k As Integer = 0 To count1
                        Dim term As Double = Math.Pow(periods * stopline1.CurrentState.CarryOverDelay * _network.InputData.TimestepLength.second, CDbl(k))
                        If (k > 1) Then
                            For divisor As Integer = 1 To k
                                term /= divisor
                            Next
                        End If
                        sum += term
                    Next
                    probability2 *= sum
                End If
                If (pass = 1 And count0 > -1) Then
                    probability2 *= Math.Exp(-periods * stopline0.CurrentState.CarryOverDelay * _network.InputData.TimestepLength.second)
                End If
                If (pass = 2 And count1 > -1) Then
                    probability2 *= Math.Exp(-periods * stopline1.CurrentState.CarryOverDelay * _network.InputData.TimestepLength.second)
                End If
            Next
        End If
        ' Single-stopline cases use their own capped probability. Classification 0 or 3 falls into
        ' the blend.
        If (ClassifyStoplineCombination(link) = 1) Then
            result = Math.Min(probability1, 0.99)
        ElseIf (ClassifyStoplineCombination(link) = 2) Then
            result = Math.Min(probability2, 0.99)
        Else
            ' For Each converts each downstream source to SignalizedLinkSource. Each source's link
            ' flow is added to the bucket of whichever of the two root stoplines it reaches.
            Dim flow0 As Flow.UnitFlowPCU = Flow.UnitFlowPCU.Zero
            Dim flow1 As Flow.UnitFlowPCU = Flow.UnitFlowPCU.Zero
            For Each source As SignalizedLinkSource In link.DownstreamSources
                Dim sourceFlow As Flow.UnitFlowPCU = New Flow.UnitFlowPCU(source.DownstreamSignal.CurrentState.LinkFlows(source), Kind.Seconds)
                If (source.DownstreamLink.Stopline.Equals(CPDMFlare.Downstreams(0).RootStoplinePdm)) Then
                    flow0 = Flow.UnitFlowPCU.Add(flow0, sourceFlow)
                ElseIf (source.DownstreamLink.Stopline.Equals(CPDMFlare.Downstreams(1).RootStoplinePdm)) Then
                    flow1 = Flow.UnitFlowPCU.Add(flow1, sourceFlow)
                End If
            Next
            Dim share0 As Double = -1.0
            If (Flow.UnitFlowPCU.Add(flow0, flow1).second > 0.00001) Then
                ' Flow share toward Downstreams(0). Example: flows of 300 and 100 give share0 =
                ' 0.75 and share1 = 0.25. With total flow of 0.00001 or less the split is 0.5/0.5.
                share0 = Flow.UnitFlowPCU.Divide(flow0, Flow.UnitFlowPCU.Add(flow0, flow1))
            Else
                share0 = 0.5
            End If
            Dim share1 As Double = 1.0 - share0
            probability1 = Math.Min(probability1, 0.99)
            probability2 = Math.Min(probability2, 0.99)
            If ((probability1 * share1) + (probability2 * share0)) = 0.0 Then
                result = 0.0
            Else
                ' Equal to 1 / (share0/probability1 + share1/probability2), a flow-weighted
                ' harmonic mean. Example: p1 = 0.8, p2 = 0.5, share0 = 0.75 gives 0.4 / (0.2 +
                ' 0.375) ≈ 0.696.
                result = ((probability1 * probability2) / ((probability1 * share1) + (probability2 * share0)))
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds a table of scaled powers of elapsed and caches it in _powerTables, keyed by elapsed
    ''' alone. A cached table is reused without checking the current ShortestStopline and
    ''' MiddleStopline offsets.
    ''' </summary>
    Private Function BuildPowerTable(ByVal elapsed As Integer) As Double(,)
        If Not _powerTables.ContainsKey(elapsed) Then
            Dim shortCount As Integer = CPDMFlare.ComputeOffset(CPDMFlare.ShortestStopline)
            Dim middleCount As Integer = CPDMFlare.ComputeOffset(CPDMFlare.MiddleStopline)
            ' Visual Basic bounds are inclusive, so the table has (short + middle + 1) rows and
            ' (middle − short + 1) columns.
            Dim table As Double(,) = New Double((shortCount + middleCount), (middleCount - shortCount)) {}
            Dim lastRow As Integer = (2 * shortCount) + (middleCount - shortCount)
            Dim row As Integer = 0
            Do While (row <= lastRow)
                ' Column 0: row r holds elapsed^(short+1) / (r + 1). Example: short = 1 and
                ' elapsed = 2 give 4, 2, 1.333 and 1.
                table(row, 0) = (Math.Pow(CDbl(elapsed), CDbl((shortCount + 1))) / CDbl((row + 1)))
                row += 1
            Loop
            Dim lastColumn As Integer = middleCount - shortCount
            Dim x As Integer = 1
            Do While (x <= lastColumn)
                Dim rowLimit As Integer = ((2 * shortCount) + (middleCount - shortCount)) - 1
                Dim y As Integer = 0
                Do While (y <= rowLimit)
                    ' Each cell needs the next row of the previous column, so every later column
                    ' fills one row less than the height. Example (continued): column 1 rows 0 to
                    ' 2 become 2, 0.667 and 0.333, and row 3 stays 0.
                    table(y, x) = ((CDbl(x) / CDbl((y + 1))) * table((y + 1), (x - 1)))
                    y += 1
                Loop
                x += 1
            Loop
            _powerTables.Add(elapsed, table)
        End If
        Return _powerTables((elapsed))
    End Function

    ''' <summary>
    ''' Three-stopline version of ComputeCombinedArrivalProbability. It computes one probability per
    ''' stopline (probability1 to probability3) and combines them with a weighted harmonic mean by
    ''' flow share. Rates here are CarryOverDelay divided by TimestepLength.second. When no flow
    ''' reaches any of the three stoplines, the result stays 0.0.
    ''' </summary>
    Public Function ComputeMultiStoplineProbability(ByVal link As StoplineBase) As Double
        Dim result As Double = 0.0
        Dim stepCount As Integer = _network.InputData.TimeSteps
        Dim accumulator As Double = 0.0
        Dim probability1 As Double = 0.0
        Dim probability2 As Double = 0.0
        Dim probability3 As Double = 0.0
        Dim product As Double = 0.0
        Dim shortest As StoplineModel = CPDMFlare.ShortestStopline
        Dim middle As StoplineModel = CPDMFlare.MiddleStopline
        Dim largest As StoplineModel = CPDMFlare.LargestStopline
        Dim shortCount As Integer = CPDMFlare.ComputeOffset(shortest)
        Dim middleCount As Integer = CPDMFlare.ComputeOffset(middle)
        Dim largeCount As Integer = CPDMFlare.ComputeOffset(largest)
        ' ComputeOffset values are divided by PcuFactor to get counts in vehicles, and CInt rounds
        ' them to whole numbers.
        shortCount = CInt(shortCount / shortest.InputData.PcuFactor)
        middleCount = CInt(middleCount / middle.InputData.PcuFactor)
        largeCount = CInt(largeCount / largest.InputData.PcuFactor)
        ' Reorders when the counts are not strictly increasing, unless all three are equal.
        ' Example: counts 5, 3, 7 become 3, 5, 7, with the stoplines swapped to match. After this,
        ' shortCount ≤ middleCount ≤ largeCount holds.
        If (((shortCount >= middleCount) Or (middleCount >= largeCount)) And ((shortCount <> middleCount) Or (middleCount <> largeCount))) Then
            Dim ordered As List(Of StoplineModel) = OrderStoplinesByCount(shortCount, middleCount, largeCount, shortest, middle, largest)
            shortest = ordered(0)
            middle = ordered(1)
            largest = ordered(2)
            ' After reordering, the counts are reloaded from ComputeOffset in vehicles, as above.
            shortCount = CInt(CPDMFlare.ComputeOffset(shortest) / shortest.InputData.PcuFactor)
            middleCount = CInt(CPDMFlare.ComputeOffset(middle) / middle.InputData.PcuFactor)
            largeCount = CInt(CPDMFlare.ComputeOffset(largest) / largest.InputData.PcuFactor)
        End If
        ' A stopline that UpdateStoplineDelayEstimates reset to 0 gets a rate of 0. Its
        ' exponential factors are then 1 and its power terms beyond k = 0 vanish.
        Dim rateShort As Double = shortest.CurrentState.CarryOverDelay / _network.InputData.TimestepLength.second
        Dim rateMiddle As Double = middle.CurrentState.CarryOverDelay / _network.InputData.TimestepLength.second
        Dim rateLarge As Double = largest.CurrentState.CarryOverDelay / _network.InputData.TimestepLength.second
        Dim queueShort As Integer = 0
        Dim queueMiddle As Integer = 0
        ' Only a stopped stopline has a standing queue. It is read from PotentialFlow at its
        ' RecordedTime and later subtracted from the free counts.
        If (shortest.CurrentFlow.ResultGoFlow < 0.00001) Then
            queueShort = CInt(shortest.Timesteps2(ModuloWrapper.WrapIntoRange(shortest.CurrentState.RecordedTime, stepCount)).PotentialFlow)
        End If
        If (middle.CurrentFlow.ResultGoFlow < 0.00001) Then
            queueMiddle = CInt(middle.Timesteps2(ModuloWrapper.WrapIntoRange(middle.CurrentState.RecordedTime, stepCount)).PotentialFlow)
        End If
        ' After the ordering above, this branch runs when the shortest count is strictly below the
        ' middle one. Otherwise the two counts are equal and the independent three-pass branch
        ' runs.
        If (shortCount < middleCount) Then
            Dim elapsed As Double = Clock.CurrentTime - Math.Max(shortest.CurrentState.RecordedTime, middle.CurrentState.RecordedTime)
            Dim table As Double(,) = BuildPowerTable(CInt(elapsed))
            For pass As Integer = 1 To 2
                accumulator = 0.0
                Dim firstCount As Integer = -1
                Dim secondCount As Integer = -1
                ' Pass 1 allows one vehicle less on the middle stretch than pass 2. Example: short
                ' 2 and middle 5 give secondCount 1 in pass 1 and 2 in pass 2, before the queues
                ' are subtracted.
                If (pass = 1) Then
                    firstCount = shortCount
                    If (middleCount > shortCount + 1) Then
                        secondCount = middleCount - shortCount - 2
                    Else
                        secondCount = 0
                    End If
                Else
                    firstCount = shortCount
                    secondCount = middleCount - shortCount - 1
                End If
                ' Standing queues reduce the free counts, floored at 0.
                firstCount = Math.Max(firstCount - queueShort, 0)
                secondCount = Math.Max(secondCount - queueMiddle, 0)
                ' Lookups read rows up to 2 × firstCount and columns up to secondCount, so the
                ' cached table must be at least that large. When firstCount is 0, the loop still
                ' runs once with i = 0.
                For i As Integer = 0 To Math.Max(firstCount - 1, 0)
                    For j As Integer = 0 To secondCount
                        accumulator += Math.Pow(rateShort, i) / Factorial(i) * Math.Pow(rateMiddle, firstCount) / Factorial(firstCount) * rateMiddle * Math.Pow(rateShort + rateMiddle, j) / Factorial(j) * table(i + firstCount, j)
                        accumulator += Math.Pow(rateMiddle, i) / Factorial(i) * Math.Pow(rateShort, firstCount) / Factorial(firstCount) * rateShort * Math.Pow(rateShort + rateMiddle, j) / Factorial(j) * table(i + firstCount, j)
                    Next
                Next
                For j As Integer = 0 To secondCount
                    accumulator += Math.Pow(rateMiddle, secondCount) / Factorial(firstCount) * (Math.Pow(rateShort, firstCount) / Factorial(firstCount)) * (rateShort + rateMiddle) * table(2 * firstCount, j) * (Math.Pow(rateShort + rateMiddle, j) / Factorial(j))
                Next
                ' Probability that both stretches stay within firstCount arrivals over elapsed, as
                ' a product of two Poisson partial sums.
                Dim bothClear As Double = 0.0
                For i As Integer = 0 To firstCount
                    For j As Integer = 0 To firstCount
                        bothClear += Math.Pow(rateShort * elapsed, i) * Math.Pow(rateMiddle * elapsed, j) / (Factorial(i) * Factorial(j))
                    Next
                Next
                ' The combined exponential is applied to the ordered-arrival terms only. The
                ' both-clear term gets its own two exponentials on the next line.
                accumulator *= Math.Exp(-(rateShort + rateMiddle) * elapsed)
                accumulator += bothClear * Math.Exp(-rateShort * elapsed) * Math.Exp(-rateMiddle * elapsed)
                Dim largestElapsed As Integer = Clock.CurrentTime - largest.CurrentState.RecordedTime
                Dim largestProbability As Double = 0.0
                Dim term As Double = 0.0
                ' The largest stopline counts as independent: its Poisson cumulative probability
                ' over its own elapsed time, or 1.0 when it is flowing.
                If (largest.CurrentFlow.ResultGoFlow < 0.00001) Then
                    For k As Integer = 0 To largeCount
                        term = Math.Pow(largestElapsed * rateLarge, CDbl(k))
                        If (k > 1) Then
                            For divisor As Integer = 1 To k
                                term /= divisor
                            Next
                        End If
                        largestProbability += term
                    Next
                    largestProbability *= Math.Exp(-largestElapsed * rateLarge)
                Else
                    largestProbability = 1.0
                End If
                ' Pass 1 sets both the short and middle probabilities. Pass 2 gives the one used
                ' for the largest stopline.
                If (pass = 1) Then
                    probability1 = accumulator * largestProbability
                    probability2 = probability1
                Else
                    probability3 = accumulator * largestProbability
                End If
            Next
        Else
            ' Equal short and middle counts: each stopline is treated independently, with its own
            ' elapsed time since RecordedTime.
            Dim elapsedShort As Double = Clock.CurrentTime - shortest.CurrentState.RecordedTime
            Dim elapsedMiddle As Double = Clock.CurrentTime - middle.CurrentState.RecordedTime
            Dim elapsedLarge As Double = Clock.CurrentTime - largest.CurrentState.RecordedTime
            probability1 = 0.0
            probability2 = 0.0
            probability3 = 0.0
            ' Pass p lowers the limit by one for stopline p only. Example: counts 4, 4, 6 give
            ' limits (3, 4, 6), (4, 3, 6) and (4, 4, 5). A flowing stopline gets −1.
            For pass As Integer = 1 To 3
                Dim limitShort As Integer = -1
                If (shortest.CurrentFlow.ResultGoFlow < 0.00001) Then
                    If (pass = 1) Then
                        limitShort = Math.Max(shortCount - 1, 0)
                    Else
                        limitShort = Math.Max(shortCount, 0)
                    End If
                Else
                    limitShort = -1
                End If
                Dim limitMiddle As Integer = -1
                If (middle.CurrentFlow.ResultGoFlow < 0.00001) Then
                    If (pass = 2) Then
                        limitMiddle = Math.Max(middleCount - 1, 0)
                    Else
                        limitMiddle = Math.Max(middleCount, 0)
                    End If
                Else
                    limitMiddle = -1
                End If
                Dim limitLarge As Integer = -1
                If (largest.CurrentFlow.ResultGoFlow < 0.00001) Then
                    If (pass = 3) Then
                        limitLarge = Math.Max(largeCount - 1, 0)
                    Else
                        limitLarge = Math.Max(largeCount, 0)
                    End If
                Else
                    limitLarge = -1
                End If
                product = 0.0
                Dim sum As Double = 0.0
                ' A limit of 0 or −1 gives a sum of 1.0. Dividing from 2 matches the factorial
                ' because dividing by 1 changes nothing.
                If (limitShort > 0) Then
                    For k As Integer = 0 To limitShort
                        Dim term As Double = Math.Pow(elapsedShort * rateShort, CDbl(k))
                        If (k > 1) Then
                            For divisor As Integer = 2 To k
                                term /= divisor
                            Next
                        End If
                        sum += term
                    Next
                Else
                    sum = 1.0
                End If
                product = sum
                sum = 0.0
                If (limitMiddle > 0) Then
                    For k As Integer = 0 To limitMiddle
                        Dim term As Double = Math.Pow(elapsedMiddle * rateMiddle, CDbl(k))
                        If (k > 1) Then
                            For divisor As Integer = 2 To k
                                term /= divisor
                            Next
                        End If
                        sum += term
                    Next
                Else
                    sum = 1.0
                End If
                product *= sum
                sum = 0.0
                If (limitLarge > 0) Then
                    For k As Integer = 0 To limitLarge
                        Dim term As Double = Math.Pow(elapsedLarge * rateLarge, CDbl(k))
                        If (k > 1) Then
                            For divisor As Integer = 2 To k
                                term /= divisor
                            Next
                        End If
                        sum += term
                    Next
                Else
                    sum = 1.0
                End If
                product *= sum
                ' The exponential always uses all three rates, whatever the limits.
                product *= Math.Exp(-elapsedShort * rateShort - elapsedMiddle * rateMiddle - elapsedLarge * rateLarge)
                If (pass = 1) Then
                    probability1 = product
                ElseIf (pass = 2) Then
                    probability2 = product
                Else
                    probability3 = product
                End If
            Next
        End If
        ' Each source's link flow goes to the bucket of its direct downstream stopline. The same
        ' amount is added again for every stopline reached by the sources of that downstream link,
        ' so one flow can count toward two buckets.
        Dim flowShort As Flow.UnitFlowPCU = Flow.UnitFlowPCU.Zero
        Dim flowMiddle As Flow.UnitFlowPCU = Flow.UnitFlowPCU.Zero
        Dim flowLarge As Flow.UnitFlowPCU = Flow.UnitFlowPCU.Zero
        For Each source As SignalizedLinkSource In link.DownstreamSources
            Dim downstream As StoplineBase = source.DownstreamLink
            Dim downstreamStopline As IStopline = downstream.Stopline
            Dim sourceFlow As Flow.UnitFlowPCU = New Flow.UnitFlowPCU(source.DownstreamSignal.CurrentState.LinkFlows(source), Kind.Seconds)
            If (downstreamStopline.Equals(shortest)) Then
                flowShort = Flow.UnitFlowPCU.Add(flowShort, sourceFlow)
            ElseIf (downstreamStopline.Equals(middle)) Then
                flowMiddle = Flow.UnitFlowPCU.Add(flowMiddle, sourceFlow)
            ElseIf (downstreamStopline.Equals(largest)) Then
                flowLarge = Flow.UnitFlowPCU.Add(flowLarge, sourceFlow)
            End If
            For Each nextSource As LinkSourceBase In downstream.DownstreamSources
                If (nextSource.DownstreamLink.Stopline.Equals(shortest)) Then
                    flowShort = Flow.UnitFlowPCU.Add(flowShort, sourceFlow)
                ElseIf (nextSource.DownstreamLink.Stopline.Equals(middle)) Then
                    flowMiddle = Flow.UnitFlowPCU.Add(flowMiddle, sourceFlow)
                ElseIf (nextSource.DownstreamLink.Stopline.Equals(largest)) Then
                    flowLarge = Flow.UnitFlowPCU.Add(flowLarge, sourceFlow)
                End If
            Next
        Next
        If (Flow.UnitFlowPCU.IsGreaterThan(Flow.UnitFlowPCU.Add(Flow.UnitFlowPCU.Add(flowShort, flowMiddle), flowLarge), Flow.UnitFlowPCU.Zero)) Then
            Dim total As Flow.UnitFlowPCU = Flow.UnitFlowPCU.Add(Flow.UnitFlowPCU.Add(flowShort, flowMiddle), flowLarge)
            Dim shareShort As Double = Flow.UnitFlowPCU.Divide(flowShort, total)
            Dim shareMiddle As Double = Flow.UnitFlowPCU.Divide(flowMiddle, total)
            Dim shareLarge As Double = Flow.UnitFlowPCU.Divide(flowLarge, total)
            ' A zero probability with zero share would give 0/0 = NaN, so it is set to 1 and its
            ' term becomes 0. A zero probability with a positive share gives an infinite term, and
            ' the result becomes 0.
            If ((probability1 = 0.0) And (shareShort = 0.0)) Then
                probability1 = 1.0
            End If
            If ((probability2 = 0.0) And (shareMiddle = 0.0)) Then
                probability2 = 1.0
            End If
            If ((probability3 = 0.0) And (shareLarge = 0.0)) Then
                probability3 = 1.0
            End If
            ' Weighted harmonic mean. Example: shares 0.5, 0.3, 0.2 and probabilities 0.8, 0.6,
            ' 0.9 give 1 / (0.625 + 0.5 + 0.222) ≈ 0.742.
            result = (1.0 / ((shareShort / probability1) + (shareMiddle / probability2) + (shareLarge / probability3)))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the three stoplines in ascending order of their counts.
    ''' </summary>
    Public Function OrderStoplinesByCount(ByVal count1 As Integer, ByVal count2 As Integer, ByVal count3 As Integer, ByVal stopline1 As StoplineModel, ByVal stopline2 As StoplineModel, ByVal stopline3 As StoplineModel) As List(Of StoplineModel)
        Dim counts As List(Of Integer) = New List(Of Integer)
        Dim sortedCounts As List(Of Integer) = New List(Of Integer)
        counts.Add(count1)
        counts.Add(count2)
        counts.Add(count3)
        sortedCounts.Add(count1)
        sortedCounts.Add(count2)
        sortedCounts.Add(count3)
        Dim index As Integer
        Dim stoplines As List(Of StoplineModel) = New List(Of StoplineModel)
        Dim ordered As List(Of StoplineModel) = New List(Of StoplineModel)
        stoplines.Add(stopline1)
        stoplines.Add(stopline2)
        stoplines.Add(stopline3)
        ' counts keeps the original positions and sortedCounts the ascending values, so IndexOf
        ' maps each sorted value back to its stopline.
        sortedCounts.Sort()
        ordered.Add(stoplines(counts.IndexOf(sortedCounts(0))))
        index = counts.IndexOf(sortedCounts(0))
        If (sortedCounts(0) < sortedCounts(1)) Then
            ordered.Add(stoplines(counts.IndexOf(sortedCounts(1))))
            index = counts.IndexOf(sortedCounts(1))
        Else
            ' For tied counts, IndexOf searches after the last position taken, so both tied
            ' stoplines are returned in their original order. Example: counts 5, 3, 3 give
            ' stopline2, stopline3, stopline1.
            ordered.Add(stoplines(counts.IndexOf(sortedCounts(1), (index + 1))))
            index = counts.IndexOf(sortedCounts(1), (index + 1))
        End If
        If (sortedCounts(1) < sortedCounts(2)) Then
            ordered.Add(stoplines(counts.IndexOf(sortedCounts(2))))
            Return ordered
        End If
        ordered.Add(stoplines(counts.IndexOf(sortedCounts(2), (index + 1))))
        Return ordered
    End Function

    ''' <summary>
    ''' Double result, so counts of 13 or more (whose factorial passes the Integer range) do not
    ''' overflow.
    ''' </summary>
    Public Function Factorial(ByVal n As Integer) As Double
        ' For n of 0 or less the loop does not run and the result is 1.
        Dim product As Double = 1
        For factor As Integer = 1 To n
            product = (product * factor)
        Next
        Return product
    End Function

    ''' <summary>
    ''' Returns a discharge multiplier per link. Every signal-controlled stopline found at the first
    ''' two levels of the flare tree is counted.
    ''' </summary>
    Protected Function BuildLinkProbabilities() As Dictionary(Of StoplineBase, Double)
        Dim probabilities As Dictionary(Of StoplineBase, Double) = New Dictionary(Of StoplineBase, Double)
        Dim allFlowing As Boolean = True
        Dim signalCount As Integer = 0
        ' A signal-controlled stopline with go flow below 0.00001 counts as stopped, and one
        ' stopped stopline clears allFlowing.
        For Each flare As VbFlareInternal In _cpdmFlare.Downstreams
            Dim rootStopline As StoplineModel = flare.RootStoplinePdm
            If (rootStopline.InputData._isSignalControlled) Then
                If (rootStopline.CurrentFlow.ResultGoFlow < 0.00001) Then
                    allFlowing = False
                End If
                signalCount += 1
            End If
            If (flare.Downstreams IsNot Nothing) Then
                For Each innerFlare As VbFlareInternal In flare.Downstreams
                    Dim innerStopline As StoplineModel = innerFlare.RootStoplinePdm
                    If (innerStopline.InputData._isSignalControlled) Then
                        If (innerStopline.CurrentFlow.ResultGoFlow < 0.00001) Then
                            allFlowing = False
                        End If
                        signalCount += 1
                    End If
                Next
            End If
        Next
        ' When nothing is stopped, including when no signal-controlled stopline exists, every
        ' approach link gets 1.0. The delay estimates and probability methods are skipped.
        If (allFlowing) Then
            For Each approachLink As StoplineBase In _approachLinks
                probabilities((approachLink)) = 1.0
            Next
            Return probabilities
        End If
        ' Must run before the probability methods, which read CurrentState.CarryOverDelay.
        UpdateStoplineDelayEstimates()
        ' Exactly two or three signal-controlled stoplines select a probability method. Any other
        ' count gives 1.0. Only LinksPdm controllers get entries here, and ApplyDischarge looks
        ' each of them up.
        For Each controller As GivewayController In LinksPdm
            If (signalCount = 2) Then
                probabilities((controller)) = Me.ComputeCombinedArrivalProbability(controller)
            ElseIf (signalCount = 3) Then
                probabilities((controller)) = Me.ComputeMultiStoplineProbability(controller)
            Else
                probabilities((controller)) = 1.0
            End If
        Next
        Return probabilities
    End Function

    ''' <summary>
    ''' Releases queued demand from each LinksPdm controller, scaled by its multiplier, and stores
    ''' the total released in BaseOutFlow for the next call. Free discharge applies once the
    ''' queue-discharge window has passed or there is no accumulated queue, and only with
    ''' ScaleFactor above 0.9999. Otherwise release is capped at saturation flow shared across the
    ''' approach links.
    ''' </summary>
    Private Sub ApplyDischarge(ByVal multipliers As Dictionary(Of StoplineBase, Double))
        Dim saturationFlow As Flow.UnitFlowPCU = Me.InputData._saturationFlow
        ' Saturation flow split evenly over the approach links. Example: 0.5 pcu/s over 2 links
        ' gives 0.25 each.
        Dim flowPerLink As Double = (saturationFlow.second / CDbl(_approachLinks.Count))
        Dim capacity As Double = 0.0
        For Each controller As GivewayController In Me.LinksPdm
            Dim demand As Double = controller.CurrentState.Values((Clock.CurrentTimestep))
            ' Steps since InForceStartTime, wrapped into the cycle, are compared with the
            ' discharge window.
            If ((((ModuloWrapper.WrapIntoRange(Clock.CurrentTimestep - Me.InForceStartTime, _network.InputData.TimeSteps) > Me._queueDischargeTime) Or (Me._accumulatedQueue = 0.0)) And (Me.ScaleFactor > 0.9999))) Then
                capacity = (capacity + (multipliers(controller) * demand))
                ' Resetting the window and the accumulated queue on the first controller keeps
                ' this condition true for the remaining controllers and for the branch below.
                If Me._queueDischargeTime > 0 Then
                    Me._queueDischargeTime = 0
                    Me._accumulatedQueue = 0.0
                End If
            Else
                capacity = (capacity + (multipliers(controller) * flowPerLink))
            End If
        Next
        Dim share As Double = 0.0
        ' share is the fraction of capacity the last outflow used, capped at 1. Example:
        ' BaseOutFlow 0.3 against capacity 0.6 gives 0.5. With capacity 0 and positive outflow,
        ' the first branch gives 1.
        If (Me.BaseOutFlow > capacity) Then
            share = 1.0
        ElseIf (Me.BaseOutFlow > 0.0) Then
            share = (Me.BaseOutFlow / capacity)
        Else
            share = 0.0
        End If
        Me.CurrentStep.PotentialFlow = 0.0
        Dim released As Double = 0.0
        ' Free discharge: only the current timestep's demand is released, reduced by demand ×
        ' share × multiplier per controller.
        If (((ModuloWrapper.WrapIntoRange(Clock.CurrentTimestep - Me.InForceStartTime, _network.InputData.TimeSteps) > Me._queueDischargeTime) Or (Me._accumulatedQueue = 0.0)) And (Me.ScaleFactor > 0.9999)) Then
            For Each controller As GivewayController In Me.LinksPdm
                Dim state As TimestepFlowState = controller.CurrentState
                Dim demand As Double = state.Values((Clock.CurrentTimestep))
                Dim discharge As Double = ((demand * share) * multipliers(controller))
                state.Values((Clock.CurrentTimestep)) = demand - discharge
                controller.CarryOver += discharge
                ' released adds up each controller's whole CarryOver, not only this step's
                ' discharge.
                released = (released + controller.CarryOver)
                ' Backlog falls by the discharged rate times TimestepLength.second, turning a rate
                ' into a per-step quantity.
                state.Backlog = (state.Backlog - (discharge * _network.InputData.TimestepLength.second))
                Me.CurrentStep.PotentialFlow = (Me.CurrentStep.PotentialFlow + state.Backlog)
                Me.CurrentStep.Demands((Clock.CurrentTimestep)) = (Me.CurrentStep.Demands((Clock.CurrentTimestep)) - discharge)
            Next
        Else
            ' Capped discharge: demand steps are released oldest first from StartIndex, each
            ' scaled by ScaleFactor, until capacity is used up.
            Dim limit As Double = capacity
            Dim stepCount As Integer = _network.InputData.TimeSteps
            released = 0.0
            Do While (released < limit)
                Dim index As Integer = ModuloWrapper.WrapIntoRange(Me.CurrentStep.StartIndex, stepCount)
                Dim pending As Double = Me.CurrentStep.Demands(index)
                If (pending > 0.0) Then
                    share = 1.0
                    pending = (pending * Me.ScaleFactor)
                    ' A step that would go past the cap is released in part. Example: limit 1.0
                    ' with pending 0.6 and then 0.8 releases all of the first and half of the
                    ' second, then leaves the loop.
                    If ((released + pending) > limit) Then
                        share = ((limit - released) / pending)
                        If (share < 0.0) Then share = 0.0
                        If (share > 1.0) Then share = 1.0
                    End If
                    released += pending * share
                    ' The unreleased remainder stays in Demands, and StartIndex stays on a partly
                    ' released step so the next call resumes there.
                    Me.CurrentStep.Demands(index) = Me.CurrentStep.Demands(index) * (1 - share)
                    For Each controller As GivewayController In Me.LinksPdm
                        Dim state As TimestepFlowState = controller.CurrentState
                        Dim demand As Double = controller.CurrentState.Values(index)
                        Dim discharged As Double = demand * share
                        Dim carried As Double = discharged * Me.ScaleFactor
                        controller.CarryOver += carried
                        controller.CurrentState.Values(index) = demand - discharged
                        controller.CurrentState.Backlog -= discharged * _network.InputData.TimestepLength.second
                        Me.CurrentStep.PotentialFlow += state.Backlog
                    Next
                    If (share <> 1) Then Exit Do
                End If
                ' The loop never advances StartIndex past the current time.
                If (Me.CurrentStep.StartIndex >= Clock.CurrentTime) Then Exit Do
                Me.CurrentStep.StartIndex += 1
            Loop
            ' When the window ends this step but older demand is still waiting, the window is
            ' extended by one step.
            If ((ModuloWrapper.WrapIntoRange(Clock.CurrentTimestep - Me.InForceStartTime, _network.InputData.TimeSteps) = Me._queueDischargeTime) And (Me.CurrentStep.StartIndex < Clock.CurrentTimestep)) Then Me._queueDischargeTime += 1
        End If
        ' The next call compares against this value to work out share.
        Me.BaseOutFlow = released
    End Sub

    Protected Overrides Function ComputeDemandRatio() As Double
        ' Compares the inflow of all LinksPdm controllers with this link's own flow, summed over
        ' every timestep. Example: inflow 30 and flow 40 give 0.75.
        Dim totalFlow As Double = 0.0
        For stepIndex As Integer = 0 To _network.InputData.TimeSteps - 1
            totalFlow += Me.Timesteps(stepIndex).FlowSum
        Next
        totalFlow /= _network.InputData.CycleLength.second
        Dim totalInflow As Double = 0.0
        Dim stepCount As Integer = _network.InputData.TimeSteps
        For Each controller As GivewayController In Me.LinksPdm
            For stepIndex As Integer = 0 To stepCount - 1
                totalInflow = (totalInflow + controller.States(stepIndex).Inflow)
            Next
        Next
        totalInflow /= _network.InputData.CycleLength.second
        ' Both totals are divided by the same CycleLength value, so only their ratio matters. Zero
        ' inflow gives 0. Zero flow gives 999999, which wins because it is checked last.
        Dim ratio As Double = (totalInflow / totalFlow)
        If (totalInflow = 0.0) Then ratio = 0.0
        If (totalFlow = 0.0) Then ratio = 999999.0
        Return ratio
    End Function

    ''' <summary>
    ''' Chooses between discharge and plain propagation. When a downstream flare has no go flow and
    ''' a tested queue is empty, approach links are held at 0 and the others discharge by
    ''' probability. Otherwise a new discharge window may be opened before discharging.
    ''' </summary>
    Protected Overrides Sub ApplyFlowLimit()
        If Me.HasDownstreamDischarge() Then
            If Me.IsDownstreamQueueActive() Then
                Dim multipliers As Dictionary(Of StoplineBase, Double) = Me.BuildLinkProbabilities()
                For Each approachLink As StoplineBase In Me._approachLinks
                    multipliers((approachLink)) = 0.0
                Next
                Me.ApplyDischarge(multipliers)
            Else
                ' Unless a downstream flare was blocked with demand while no tested queue was
                ' empty in the previous step, a new window starts now.
                If Not Me.IsDownstreamQueueOnly() Then
                    Me._inForceStartTime = Clock.CurrentTime
                    ' Window length = queued demand / current go flow / ScaleFactor, plus 0.5,
                    ' then CInt. Example: queue 10, go flow 4 and ScaleFactor 1 give 2.5 + 0.5 =
                    ' 3.
                    Me._queueDischargeTime = CInt((((Me.SumPositiveQueues() / Me.Timesteps(ModuloWrapper.WrapIntoRange(Clock.CurrentTime, _network.InputData.TimeSteps)).ResultGoFlow) / Me.ScaleFactor) + 0.5))
                    Me._accumulatedQueue = CDbl(Me._queueDischargeTime)
                End If
                Dim multipliers As Dictionary(Of StoplineBase, Double) = Me.BuildLinkProbabilities()
                Me.ApplyDischarge(multipliers)
            End If
        Else
            Me.PropagateFlow()
        End If
    End Sub

    ''' <summary>
    ''' Sums the positive demands from _resetIndex through the wrapped current time. The first entry
    ''' is always read, even when _resetIndex is already past that time.
    ''' </summary>
    Protected Function SumPositiveQueues() As Double
        Dim stepCount As Integer = _network.InputData.TimeSteps
        Dim index As Integer = Me._resetIndex
        Dim total As Double = 0.0
        Do
            Dim demand As Double = Me.CurrentStep.Demands(ModuloWrapper.WrapIntoRange(index, stepCount))
            If (demand > 0.0) Then
                total += demand
            End If
            If (index >= ModuloWrapper.WrapIntoRange(Clock.CurrentTime, _network.InputData.TimeSteps)) Then Exit Do
            index += 1
        Loop
        Return total
    End Function

    ''' <summary>
    ''' Writes an arrival rate into CarryOverDelay for each signal-controlled stopline in the first
    ''' two levels of the flare tree. A flowing stopline gets 0.
    ''' </summary>
    Public Sub UpdateStoplineDelayEstimates()
        For Each flare As VbFlareInternal In _cpdmFlare.Downstreams
            Dim rootStopline As StoplineModel = flare.RootStoplinePdm
            If rootStopline.InputData._isSignalControlled Then
                ' For a stopped stopline, CarryOverDelay becomes the mean arrival rate in vehicles over
                ' a window. The window starts one cruise time before the queue start, no earlier
                ' than 0, and runs through the current time.
                If (rootStopline.CurrentFlow.ResultGoFlow < 0.000001) Then
                    rootStopline.CurrentState.CarryOverDelay = 0.0
                    Dim startTime As Integer = Math.Max(rootStopline.CurrentState.RecordedTime - CInt(rootStopline.InputData.AverageCruiseTime.second), 0)
                    For Each approachLink As StoplineBase In rootStopline.links
                        For Each source As LinkSourceBase In approachLink.UpstreamSources
                            Dim flowMultiplier As Double = source.InputData.FlowMultiplier
                            Dim pcuFactor As Double = source.UpstreamLink.Stopline.InputData.PcuFactor
                            ' The test inside depends only on the window length, not on j, so the
                            ' whole window takes one branch. Past the discharge window, recorded
                            ' inflow is converted to vehicles. Inside it, saturation flow in
                            ' vehicles is assumed and split over the approach links.
                            For j As Integer = startTime To Clock.CurrentTime
                                Dim timestep As Integer = ModuloWrapper.WrapIntoRange(j, _network.InputData.TimeSteps)
                                If ModuloWrapper.WrapIntoRange(Clock.CurrentTime - startTime, _network.InputData.TimeSteps) >= Me._queueDischargeTime Then
                                    rootStopline.CurrentState.CarryOverDelay += ((DirectCast(source.UpstreamLink, GivewayController).States(timestep).Inflow * flowMultiplier) / pcuFactor)
                                Else
                                    Dim rate As VehicleFlowRate = New FlowRate(DirectCast(source.UpstreamLink, GivewayController).InputData.Stopline._saturationFlow, pcuFactor).veh
                                    rootStopline.CurrentState.CarryOverDelay += ((rate.second * flowMultiplier) / Me._approachLinks.Count)
                                End If
                            Next
                        Next
                    Next
                    ' Divides by the number of steps in the window. Example: start 5 and now 9
                    ' give 5 steps, so a total of 2.5 becomes 0.5, then scaled by ScaleFactor.
                    ' When the window is a single step, no division or scaling is done.
                    If Clock.CurrentTime > startTime Then
                        rootStopline.CurrentState.CarryOverDelay /= ((Clock.CurrentTime - startTime) + 1)
                        rootStopline.CurrentState.CarryOverDelay *= Me.ScaleFactor
                    End If
                Else
                    rootStopline.CurrentState.CarryOverDelay = 0.0
                End If
            ElseIf Not ((flare.Downstreams Is Nothing)) Then
                For Each innerFlare As VbFlareInternal In flare.Downstreams
                    Dim innerStopline As StoplineModel = innerFlare.RootStoplinePdm
                    If innerStopline.InputData._isSignalControlled Then
                        If (innerStopline.CurrentFlow.ResultGoFlow < 0.000001) Then
                            innerStopline.CurrentState.CarryOverDelay = 0.0
                            Dim startTime As Integer = Math.Max(innerStopline.CurrentState.RecordedTime - CInt(innerStopline.InputData.AverageCruiseTime.second), 0)
                            For Each approachLink As StoplineBase In innerStopline.links
                                For Each source As LinkSourceBase In approachLink.UpstreamSources
                                    Dim reduceFrom As Double = source.InputData.FlowMultiplier
                                    For Each upstreamSource As LinkSourceBase In source.UpstreamLink.UpstreamSources
                                        Dim flowMultiplier2 As Double = upstreamSource.InputData.FlowMultiplier
                                        Dim pcuFactor2 As Double = upstreamSource.UpstreamLink.Stopline.InputData.PcuFactor
                                        For j As Integer = startTime To Clock.CurrentTime
                                            Dim timestep As Integer = ModuloWrapper.WrapIntoRange(j, _network.InputData.TimeSteps)
                                            ' At this level, recorded inflow is used only when
                                            ' ScaleFactor is also at least 1, and saturation flow
                                            ' is not split over the approach links.
                                            If ModuloWrapper.WrapIntoRange(Clock.CurrentTime - startTime, _network.InputData.TimeSteps) >= Me._queueDischargeTime And (Me.ScaleFactor >= 1) Then
                                                innerStopline.CurrentState.CarryOverDelay += (((DirectCast(upstreamSource.UpstreamLink, GivewayController).States(timestep).Inflow * reduceFrom) * flowMultiplier2) / pcuFactor2)
                                            Else
                                                Dim rate As VehicleFlowRate = New FlowRate(DirectCast(upstreamSource.UpstreamLink, GivewayController).InputData.Stopline._saturationFlow, pcuFactor2).veh
                                                innerStopline.CurrentState.CarryOverDelay += ((rate.second * reduceFrom) * flowMultiplier2)
                                            End If
                                        Next
                                    Next
                                Next
                            Next
                            If Clock.CurrentTime > startTime Then
                                innerStopline.CurrentState.CarryOverDelay /= ((Clock.CurrentTime - startTime) + 1)
                                innerStopline.CurrentState.CarryOverDelay *= Me.ScaleFactor
                            End If
                        Else
                            innerStopline.CurrentState.CarryOverDelay = 0.0
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only the base class is set up here. SetCpdmFlare must still be called before ApplyFlowLimit.
    ''' </summary>
    Public Sub New(ByVal networkIn As NetworkSimulator, ByVal inputDataIn As CtmLink)
        MyBase.New(networkIn, inputDataIn)
    End Sub

    ''' <summary>
    ''' Each timestep gets one SimpleResults object, and _timesteps, Timesteps2 and Timesteps all
    ''' reference it. A write through one array is therefore seen through the others.
    ''' </summary>
    Public Overrides Sub InitializeRun()
        MyBase.InitializeRun()
        Me._accumulatedQueue = 0.0
        Me._timesteps = New SimpleResults(_network.InputData.TimeSteps - 1) {}
        Me.Timesteps2 = New SimulationResults(_network.InputData.TimeSteps - 1) {}
        Me.Timesteps = New FlowStateBase(_network.InputData.TimeSteps - 1) {}
        For stepIndex As Integer = 0 To _network.InputData.TimeSteps - 1
            Me._timesteps(stepIndex) = New SimpleResults(Me.InputData.Timesteps(stepIndex))
            Me.Timesteps2(stepIndex) = Me._timesteps(stepIndex)
            Me.Timesteps(stepIndex) = Me.Timesteps2(stepIndex)
        Next
        ' Each timestep gets a demand array covering the whole cycle, read from StartIndex 0.
        For stepIndex As Integer = 0 To _network.InputData.TimeSteps - 1
            Me.Timesteps2(stepIndex).StartIndex = 0
            Me.Timesteps2(stepIndex).Demands = New Double(_network.InputData.TimeSteps - 1) {}
            For valueIndex As Integer = 0 To _network.InputData.TimeSteps - 1
                Me.Timesteps2(stepIndex).Demands(valueIndex) = 0.0
            Next
        Next
    End Sub

    ''' <summary>
    ''' After the base run, the working state is dropped. Timesteps and Timesteps2 still reference
    ''' the per-step results.
    ''' </summary>
    Public Overrides Sub Run()
        MyBase.Run()
        Me._timesteps = Nothing
        Me._cachedState = Nothing
        Me._pendingState = Nothing
    End Sub

    ''' <summary>
    ''' Start of the current discharge window, as set by ApplyFlowLimit. ApplyDischarge measures
    ''' elapsed steps from this point.
    ''' </summary>
    Public Property InForceStartTime As Integer
        Get
            Return _inForceStartTime
        End Get
        Set(ByVal value As Integer)
            _inForceStartTime = value
        End Set
    End Property

    ''' <summary>
    ''' Number of steps after InForceStartTime during which discharge is capped at saturation flow.
    ''' </summary>
    Public Property QueueDischargeTime As Integer
        Get
            Return _queueDischargeTime
        End Get
        Set(ByVal value As Integer)
            _queueDischargeTime = value
        End Set
    End Property

    Protected _queueDischargeTime As Integer = 0
    ''' <summary>
    ''' −1 until ApplyFlowLimit first opens a window.
    ''' </summary>
    Protected _inForceStartTime As Integer = -1

    ''' <summary>
    ''' First demand index read by SumPositiveQueues.
    ''' </summary>
    Protected _resetIndex As Integer = 0

    ''' <summary>
    ''' Set from the window length when a window opens and cleared by free discharge. Zero allows
    ''' free discharge in ApplyDischarge.
    ''' </summary>
    Protected _accumulatedQueue As Double

    Public _timesteps As SimpleResults()
    Public _cachedState As SimpleResults
    Public _pendingState As SimpleResults

    ''' <summary>
    ''' Tables from BuildPowerTable, keyed by elapsed steps. Entries persist for the life of the
    ''' instance.
    ''' </summary>
    Private _powerTables As New Dictionary(Of Integer, Double(,))
End Class
End Namespace
