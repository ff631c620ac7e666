' Works out how pedestrian crossings on a link reduce vehicle entry capacity, and gives entry and
' blocking factors as fractions of vehicle demand. CrossingBase holds the pedestrian flow list,
' the factors and the capacity results, and turns crossing width into a saturation flow. A caller
' builds a crossing with timings, occupancies and width, then calls CalculateEntry with an index
' into the flow list; that call zeroes the capacities, recomputes both factors and leaves the
' results in the read-only properties. PedestrianCrossingBase combines a blocked time from a
' subclass ComputeBlocking with a flow term, and ZebraCrossing uses queue formulas for entry and a
' table lookup for exit blocking. Until CalculateEntry runs, both factors read 1.0.
Imports FrameworkModelUnits
Imports ConfigFlags
Imports Cpdm.Units
Imports MeasureModel

Namespace PedestrianCrossings
''' <summary>
''' Base class for transmodel vGaps, which represent pedestrian crossings in a link
''' </summary>
''' <remarks></remarks>
Friend MustInherit Class CrossingBase

#Region "Members"

    ''' <summary>
    ''' Both factors start at 1.0, meaning no reduction, and every CalculateEntry overwrites them.
    ''' </summary>
    Protected EntryFactorValue As Double = 1.0
    Protected BlockingFactorValue As Double = 1.0
    ''' <summary>
    ''' Indexed by the PedPhase argument of CalculateEntry; the list-taking constructor stores the
    ''' caller's own list reference in place of this default, so later edits by the caller show
    ''' here.
    ''' </summary>
    Protected PedFlowList As New List(Of FlowValue)
    ''' <summary>
    ''' Entry capacity in the demand's PCU factor; CalculateEntry zeroes it first and sets it again
    ''' only when demand is non-zero.
    ''' </summary>
    Protected vEntryCapacitySystem As FlowRate
    Protected EntryCrossingDominatesValue As Boolean = False
    Protected StraightPropValue As Double = 0.0
    ''' <summary>
    ''' Gap occupancy; CalculateEntry converts it to a vehicle fraction through QueueState using the
    ''' demand's PCU factor.
    ''' </summary>
    Protected vGapValue As Occupancy = Nothing
    Protected CrossingLeftPropValue As Double = 0.0
    Protected vCrossingCapacityReal As New FlowRate(VehicleFlowRate.Zero, 1.0)

#End Region 'Members

#Region "Properties"

    ''' <summary>
    ''' Reads the same backing value as StraightProp.
    ''' </summary>
    Public ReadOnly Property CrossingStraightProp() As Double
        Get
            Return Me.StraightPropValue
        End Get
    End Property

    Public ReadOnly Property CrossingCapacitySystem() As FlowRate
        Get
            Return Me.vEntryCapacitySystem
        End Get
    End Property

    Public ReadOnly Property vgap() As Occupancy
        Get
            Return Me.vGapValue
        End Get
    End Property 'vgap

    ''' <summary>
    ''' Returns the live list, not a copy.
    ''' </summary>
    Public ReadOnly Property PedFlows() As IList(Of FlowValue)
        Get

            Return Me.PedFlowList
        End Get
    End Property

    Public ReadOnly Property EntryFactor() As Double
        Get
            Return Me.EntryFactorValue
        End Get
    End Property

    Public ReadOnly Property BlockingFactor() As Double
        Get
            Return Me.BlockingFactorValue
        End Get
    End Property

    Public Property StraightProp() As Double
        Get
            Return Me.StraightPropValue
        End Get
        Set(value As Double)
            Me.StraightPropValue = value
        End Set
    End Property

    Public Property CrossingLeftProp() As Double
        Get
            Return Me.CrossingLeftPropValue
        End Get
        Set(value As Double)
            Me.CrossingLeftPropValue = value
        End Set
    End Property

    Public ReadOnly Property CrossingCapacityReal() As FlowRate
        Get
            Return Me.vCrossingCapacityReal
        End Get
    End Property
#End Region 'Properties

    Protected Sub New()

    End Sub

    Public MustOverride Sub CalculateEntry(ByVal PedPhase As Integer, ByVal demand As FlowRate, ByVal Saturation As VehicleFlowRate, ByVal arrivaltime As Duration, ByVal Subtype1conflictflow As FlowRate, ByVal LocalTurnLimits As Fraction, ByVal GlobalTurnLimits As Fraction, ByVal RefugeCrossing As Double)

    Public Sub New(ByVal pedFlowsIn As List(Of FlowValue))
        Me.PedFlowList = pedFlowsIn
    End Sub

    Public ReadOnly Property EntryCrossingDominates As Boolean
        Get
            EntryCrossingDominates = Me.EntryCrossingDominatesValue
        End Get
    End Property

    ''' <summary>
    ''' Saturation flow rate of the vGap in unblocked conditions, given the width of the crossing
    ''' </summary>
    ''' <param name="widthIn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SatFlowForWidth(ByVal widthIn As FrameworkModelUnits.UnitDistance) As Flow.UnitFlowPCU

        ' Each index k stands for a width of 2.5 + k/2 metres, so the six entries cover 2.5 m to
        ' 5.0 m.
        Dim vFlowValues As New List(Of Double)

        vFlowValues.Add(0.508)
        vFlowValues.Add(0.512)
        vFlowValues.Add(0.524)
        vFlowValues.Add(0.546)
        vFlowValues.Add(0.614)
        vFlowValues.Add(0.711)

        ' From 5 m upward the flow grows linearly as 525·w per 3600 s; for example 6 m gives
        ' 3150/3600 = 0.875. Sending exactly 5.0 m down this branch also keeps the table branch
        ' from reading index 6.
        If widthIn.metre >= 5.0 Then
            Dim dbFlow As New Flow.UnitFlowPCU(1 / (3600 / (525 * widthIn.metre)), Kind.Seconds)
            SatFlowForWidth = dbFlow
        Else
            ' Maps the width to a table position: 3.0 m gives 1.0 and 4.25 m gives 3.5. A width at
            ' or below 2.5 m would give zero or less, so it is clamped to 0.001, which reads
            ' almost exactly the first entry.
            Dim CrossingWidthDouble As Double = 2 * (widthIn.metre - 2.5)
            CrossingWidthDouble = Math.Max(0.001, CrossingWidthDouble)

            Dim dbIntegerPart As Integer = Int(CrossingWidthDouble)
            Dim dbFractionPart As Double = CrossingWidthDouble - dbIntegerPart

            Dim lowerVal As Double = vFlowValues(dbIntegerPart)
            Dim higherVal As Double = vFlowValues(dbIntegerPart + 1)
            ' Interpolates linearly between neighbouring entries: 4.25 m gives index 3 with
            ' fraction 0.5, so 0.546 + 0.5·(0.614 − 0.546) = 0.58.
            Dim dbFinalFlowTot As Double = lowerVal + (dbFractionPart * (higherVal - lowerVal))

            Dim dbFlow As New Flow.UnitFlowPCU(dbFinalFlowTot, Kind.Seconds)
            SatFlowForWidth = dbFlow
        End If

    End Function

End Class

''' <summary>
''' Gets the entry factor by splitting time into a blocked part, from the subclass's
''' ComputeBlocking, and a flow part, from ComputeFlowTerm; its blocking factor is always 1.
''' </summary>
Friend MustInherit Class PedestrianCrossingBase
    Inherits CrossingBase

    ''' <summary>
    ''' These timings are set only by the long constructor, and both ComputeFlowTerm and
    ''' ComputeBlocking read them.
    ''' </summary>
    Protected vA As Duration = Nothing
    Protected vA1 As Duration = Nothing
    Protected vB As Duration = Nothing
    Protected vC As Duration = Nothing
    Protected vDe As Duration = Nothing
    Protected vF As Duration = Nothing
    ''' <summary>
    ''' Fixed at construction from the crossing width.
    ''' </summary>
    Private _entrySatflow As FrameworkModelUnits.Flow.UnitFlowPCU = Nothing

    Public MustOverride Function ComputeBlocking(ByVal ped As FlowValue, ByVal events As VehicleFlowRate) As Duration

    Public ReadOnly Property EntrySatFlow As FrameworkModelUnits.Flow.UnitFlowPCU
        Get
            Return Me._entrySatflow
        End Get
    End Property

    Protected Sub New(ByVal flowsIn As List(Of FlowValue), ByVal aIn As Duration, ByVal a1In As Duration, ByVal BIn As Duration, ByVal cIn As Duration, ByVal DeIn As Duration, ByVal Fin As Duration, ByVal vgapIn As Occupancy, WidthForSatFlow As FrameworkModelUnits.UnitDistance)
        ' Chains to the public constructor first, so the flow list, gap occupancy and saturation
        ' flow are in place before the timings are set.
        Me.New(flowsIn, vgapIn, WidthForSatFlow)
        vA = aIn
        vA1 = a1In
        vB = BIn
        vC = cIn
        vDe = DeIn
        vF = Fin
    End Sub

    Public Sub New(ByVal flowsIn As List(Of FlowValue), ByVal vgapIn As Occupancy, ByVal widthForSatFlow As FrameworkModelUnits.UnitDistance)

        MyBase.New(flowsIn)
        vGapValue = vgapIn

        _entrySatflow = SatFlowForWidth(widthForSatFlow)
    End Sub

    Public Overrides Sub CalculateEntry(ByVal PedPhase As Integer, ByVal demand As FlowRate, ByVal Saturation As VehicleFlowRate, ByVal arrivaltime As Duration, ByVal Subtype1conflictflow As FlowRate, ByVal LocalTurnLimits As Fraction, ByVal GlobalTurnLimits As Fraction, ByVal RefugeCrossing As Double)

        ' Converts the gap occupancy and the width-based saturation flow into vehicles with the
        ' demand's PCU factor, so every term below is in vehicles.
        Dim EvmaxTurn As QueueState = New QueueState(vgap, demand.PcuFactor)
        Dim evmaxTurnveh As Fraction = EvmaxTurn.veh
        Dim linkveh As VehicleFlowRate = demand.veh
        Dim b As FlowRate = New FlowRate(EntrySatFlow, demand.PcuFactor)
        Dim CrossingSaturationveh As VehicleFlowRate = b.veh
        ' PedPhase must be a valid index; otherwise the List(Of T) indexer throws
        ' ArgumentOutOfRangeException.
        Dim arr As FlowValue = PedFlowList(PedPhase)
        ' The capacities are zeroed here because ComputeEntryFactor writes them only when demand
        ' is non-zero; zero demand therefore leaves zero capacities and a factor of 1.
        vEntryCapacitySystem = New FlowRate(FrameworkModelUnits.Flow.UnitFlowPCU.Zero, demand.PcuFactor)
        vCrossingCapacityReal = New FlowRate(FrameworkModelUnits.Flow.UnitFlowPCU.Zero, demand.PcuFactor)
        EntryCrossingDominatesValue = False
        Dim c As Duration = ComputeFlowTerm(arr)
        ' The vehicle saturation goes in as the second argument; only the logarithmic form reads
        ' it.
        Dim MajorCrossingFlowPropDetail As Duration = Me.ComputeBlocking(arr, Saturation)
        Me.EntryFactorValue = ComputeEntryFactor(MajorCrossingFlowPropDetail, c, evmaxTurnveh, CrossingSaturationveh, demand, LocalTurnLimits, GlobalTurnLimits, Saturation, RefugeCrossing)
        ' This family models no blocking, so the blocking factor is fixed at 1.
        BlockingFactorValue = 1.0

        ' In debug mode a NaN factor stops the run here instead of spreading into later results.
        If ConfigFlags.StartupOptions.DebugMode Then
            If Double.IsNaN(Me.EntryFactorValue) Then Throw New Exception("Undefined Pedestrian Crossing Entry Factor")
            If Double.IsNaN(Me.BlockingFactorValue) Then Throw New Exception("Undefined Pedestrian Crossing Entry Factor")
        End If
    End Sub

    ''' <summary>
    ''' Flow part of the time: A − A1 + B + 2C − (1 − e^(−qC))/q, where q is the pedestrian rate per
    ''' second. With q = 0.1 and C = 5 the last term is (1 − e^−0.5)/0.1 = 3.93 s. Zero flow returns
    ''' 0 s, which also avoids dividing by q.
    ''' </summary>
    Public Function ComputeFlowTerm(ByVal pedFlow As FlowValue) As Duration

        If pedFlow.second = 0 Then Return New Duration(0, Kind.Seconds)

        Dim stage1 As Double = vC.second
        Dim stage2 As Double = vA.second
        Dim stage3 As Double = vA1.second
        Dim stage4 As Double = vDe.second
        Dim stage5 As Double = vF.second
        Dim stage6 As Double = vB.second
        Dim demandrate As Double = pedFlow.second
        Dim value As Double = (stage2 - stage3 + stage6 + 2 * stage1 - (1 - Math.Exp(-(demandrate * stage1))) / demandrate)

        Return New Duration(value, Kind.Seconds)
    End Function

    ''' <summary>
    ''' Returns entry flow over demand, in vehicles. Capacity is the blocked share of the total
    ''' time, times the crossing saturation, times attemptProp. The free share takes away from 1 the
    ''' part of the flow time left after (the smaller of maxTurnVeh and the mean of the two turn
    ''' limits) divided by the demand rate, as a fraction of the total time.
    ''' </summary>
    Protected Function ComputeEntryFactor(ByVal detailTime As Duration, ByVal flowTime As Duration, ByVal maxTurnVeh As Fraction,
                              ByVal CrossSaturationVeh As VehicleFlowRate, ByVal Demand As FlowRate, ByVal turnlimits As Fraction, ByVal Globalturnlimits As Fraction,
                              ByVal SaturationPCU As VehicleFlowRate, ByVal attemptProp As Double) As Double

        Dim VehEntryFactor As Double

        ' Zero demand returns 1, leaves the capacities as CalculateEntry reset them and avoids
        ' dividing by the demand below.
        If Demand.veh.second = 0.0 Then
            VehEntryFactor = 1.0
        Else
            Dim totalTime As Double = detailTime.second + flowTime.second
            Dim meanTurnLimit As Double = 0.5 * (turnlimits.value + Globalturnlimits.value)
            Dim crossingCapacity As New VehicleFlowRate(detailTime.second / totalTime * CrossSaturationVeh.second * attemptProp, Kind.Seconds)
            ' Example: detail 20 s and flow 10 s give a total of 30 s, so capacity is 20/30 · 0.5
            ' · 1 = 0.333. Turn limits 2 and 4 give a mean of 3, and min(2, 3)/0.2 = 10 s, so
            ' freeProp = 1 − max(0, 10 − 10)/30 = 1.
            Dim freeProp As Double = 1.0 - Math.Max(0.0, flowTime.second - Math.Min(maxTurnVeh.value, meanTurnLimit) / Demand.veh.second) / totalTime
            Dim entryFlow As New VehicleFlowRate(freeProp * Demand.veh.second, Kind.Seconds)

            ' With demand 0.5 in the same example, freeProp = 1 − (10 − 4)/30 = 0.8 and the flow
            ' is 0.4. That exceeds 0.333, so the flow is capped and the factor becomes 0.667.
            If entryFlow.second > crossingCapacity.second Then
                entryFlow = crossingCapacity
            End If

            vEntryCapacitySystem = New FlowRate(entryFlow, Demand.PcuFactor)
            vCrossingCapacityReal = New FlowRate(crossingCapacity, Demand.PcuFactor)
            VehEntryFactor = entryFlow.second / Demand.veh.second
        End If

        Return VehEntryFactor

    End Function

End Class


Friend Class ExponentialCrossing
    Inherits PedestrianCrossingBase

    Public Sub New(ByVal flowsIn As List(Of FlowValue), ByVal aIn As Duration, ByVal a1In As Duration, ByVal BIn As Duration, ByVal cIn As Duration, ByVal DeIn As Duration, ByVal Fin As Duration, ByVal vgapIn As Occupancy, WidthForSatFlow As FrameworkModelUnits.UnitDistance)
        MyBase.New(flowsIn, aIn, a1In, BIn, cIn, DeIn, Fin, vgapIn, WidthForSatFlow)
    End Sub

    Public Overrides Function ComputeBlocking(ByVal ped As FlowValue, ByVal events As VehicleFlowRate) As Duration

        ' Returning 1 s rather than 0 makes the total time in ComputeEntryFactor 1 s, all of it
        ' blocked, so capacity equals saturation times attemptProp and freeProp is 1.
        If ped.second = 0 Then Return New Duration(1, Kind.Seconds)

        Dim stage1 As Double = vC.second
        Dim stage2 As Double = vA.second
        Dim stage3 As Double = vA1.second
        Dim stage4 As Double = vDe.second
        Dim stage5 As Double = vF.second

        ' stage8 is De + F.
        Dim stage8 As Double = stage4 + stage5
        Dim demandrate As Double = ped.second

        ' A1 + (De + F) − C + (1 − e^(−qC) + e^(−q(De+F)))/q, floored at zero on the next line so
        ' that no negative blocked time reaches ComputeEntryFactor.
        Dim value As Double = (stage3 + stage8 - stage1 + (1 - Math.Exp(-(demandrate * stage1)) + Math.Exp(-(demandrate * stage8))) / demandrate)
        If value < 0 Then value = 0
        Return New Duration(value, Kind.Seconds)
    End Function

End Class

Friend Class LogarithmicCrossing
    Inherits PedestrianCrossingBase

    Public Sub New(ByVal flowsIn As List(Of FlowValue), ByVal aIn As Duration, ByVal a1In As Duration, ByVal BIn As Duration, ByVal cIn As Duration, ByVal DeIn As Duration, ByVal Fin As Duration, ByVal vgapIn As Occupancy, WidthForSatFlow As FrameworkModelUnits.UnitDistance)
        MyBase.New(flowsIn, aIn, a1In, BIn, cIn, DeIn, Fin, vgapIn, WidthForSatFlow)
    End Sub

    Public Overrides Function ComputeBlocking(ByVal ped As FlowValue, ByVal events As VehicleFlowRate) As Duration

        ' Zero pedestrian flow gives the same 1 s result as the exponential form.
        If ped.second = 0 Then Return New Duration(1, Kind.Seconds)

        Dim stage1 As Double = vC.second
        Dim stage2 As Double = vA.second
        Dim stage3 As Double = vA1.second
        Dim stage4 As Double = vDe.second
        Dim stage5 As Double = vF.second

        'STEP 1
        Dim stage8 As Double = stage4 + stage5
        Dim demandrate As Double = ped.second
        ' With x = saturation·C, the step-2 term m = 1 − x·e^(1−x) lies in [0, 1), because
        ' x·e^(1−x) peaks at 1 when x = 1. At exactly x = 1, m is 0 and Math.Log returns negative
        ' infinity.
        Dim saturation As Double = events.second

        'STEP 2
        Dim m As Double = 1 - ((saturation * stage1) / (Math.Exp(saturation * stage1 - 1)))


        'STEP 3
        Dim n As Double = 1 - Math.Exp(-1 * saturation * stage1)

        'STEP 4
        Dim l As Double = ((demandrate * n) / (demandrate - (Math.Log(m) / stage1)))

        'STEP 5a
        Dim j As Double = Math.Exp(-1 * demandrate * stage1) - ((m ^ ((stage8 - stage1) / stage1)) * Math.Exp(-1 * stage8 * demandrate))

        'STEP 5b
        Dim p As Double = l * j - Math.Exp(-1 * demandrate * stage1) + 1
        ' Same shape as the exponential form, except that 2 − p − e^(−qC) takes the place of 1 −
        ' e^(−qC) + e^(−q(De+F)).
        Dim value As Double = stage3 + stage8 - stage1 + ((2 - p - Math.Exp(-(demandrate * stage1))) / demandrate)


        Return New Duration(value, Kind.Seconds)
    End Function


End Class

''' <summary>
''' Zebra crossing with an entry side and an exit side: the entry factor comes from a finite-queue
''' throughput formula, and the blocking factor from the table in LookupSatFactor.
''' </summary>
Friend Class ZebraCrossing
    Inherits CrossingBase
    ''' <summary>
    ''' Exit block occupancy; CalculateEntry converts it with the conflicting flow's PCU factor.
    ''' </summary>
    Private vBlock As Occupancy
    Private vA As Duration = Nothing
    Private vDe As Duration = Nothing
    ''' <summary>
    ''' Both saturation flows come from the same width in the constructor.
    ''' </summary>
    Private _entrykitcsatflow As FrameworkModelUnits.Flow.UnitFlowPCU = Nothing
    Private _exitkitcsatflow As FrameworkModelUnits.Flow.UnitFlowPCU = Nothing
    ''' <summary>
    ''' Ratio of conflicting flow to exit crossing capacity, set by ComputeBlockingFactor; it stays
    ''' −1 until that runs with non-zero pedestrian flow, so ExitLiableToLocking reads False before
    ''' then.
    ''' </summary>
    Private ExitzebraRemote As Double = -1
    Public ReadOnly Property ExitLiableToLocking As Boolean
        Get
            If ExitzebraRemote > 0.9 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' True when the last blocking factor cut exit flow by more than 10%; because the factor starts
    ''' at 1.0, this is False before CalculateEntry.
    ''' </summary>
    Public ReadOnly Property ExitBlockingPresent As Boolean
        Get
            If BlockingFactor < 0.9 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property CrossingCapacityVirtual As FlowRate
        Get
            Return vCrossingCapacityVirtual
        End Get
    End Property
    ''' <summary>
    ''' Entry capacity from the rate of CrossingFlowRate2, whereas CrossingCapacityReal uses
    ''' CrossingFlowBasic.
    ''' </summary>
    Private vCrossingCapacityVirtual As New FlowRate(VehicleFlowRate.Zero, 1.0)

    Protected Sub New()

    End Sub

    Public Sub New(ByVal flowsIn As List(Of FlowValue), ByVal vgapIn As Occupancy, ByVal vblockIn As Occupancy, ByVal TimeCrossingEntry As Duration, ByVal TimeCrossingExit As Duration, ByVal centralRefuge As Boolean, WidthForSatflow As FrameworkModelUnits.UnitDistance)
        MyBase.New(flowsIn)

        'zebra entry satflow
        _entrykitcsatflow = SatFlowForWidth(WidthForSatflow)
        _exitkitcsatflow = SatFlowForWidth(WidthForSatflow)
        vGapValue = vgapIn
        vBlock = vblockIn
        vA = TimeCrossingEntry
        vDe = TimeCrossingExit

        ' Without a central refuge both times become their average: entry 4 s and exit 6 s both
        ' become 5 s.
        If centralRefuge = False Then
            Dim crossingParamsTotal As Duration = Duration.Add(vA, vDe)
            vA = Duration.Divide(crossingParamsTotal, 2.0)
            vDe = Duration.Divide(crossingParamsTotal, 2.0)
        End If

    End Sub

    ''' <summary>
    ''' Vehicle rate given a pedestrian rate q (first argument), a crossing time and s seconds per
    ''' vehicle: q/(q·s + queue term). For q = 0.1, time 5 s and s = 2 s, the queue term is 0.118
    ''' and the rate is 0.1/0.318 = 0.315 per second, against 0.5 with no pedestrians. A q below
    ''' 1e−6 returns 1/s directly, which avoids 0/0.
    ''' </summary>
    Private Function CrossingFlowBasic(ByVal bGapEntryCrossingProp As Double, ByVal arrivaltime As Duration, ByVal SecondsPerEntrant As Double) As VehicleFlowRate
        If bGapEntryCrossingProp < 0.000001 Then Return New VehicleFlowRate(1 / SecondsPerEntrant, Kind.Seconds)

        Dim crossingBlockQueueProportion As Double = CrossingBlockQueueLengthFuncBasic(bGapEntryCrossingProp, arrivaltime.second, SecondsPerEntrant)

        Dim perHour As Double = bGapEntryCrossingProp / (bGapEntryCrossingProp * SecondsPerEntrant + crossingBlockQueueProportion)

        Return New VehicleFlowRate(perHour, Kind.Seconds)
    End Function


    ''' <summary>
    ''' Returns (e^(q·t) − 1)(1 − e^(−q·s)); callers pass the pedestrian rate, the crossing time in
    ''' seconds and the seconds per vehicle as the three arguments, in that order.
    ''' </summary>
    Private Function CrossingBlockQueueLengthFuncBasic(ByVal qResult As Double, ByVal qOpposingFlowPerHour As Double, ByVal intervalHours As Double) As Double

        Dim intervalExpiredProp As Double = 1 - Math.Exp(-1 * qResult * intervalHours)
        Dim CrossEntryQueueLength As Double = (Math.Exp(qResult * qOpposingFlowPerHour) - 1) * intervalExpiredProp
        Return CrossEntryQueueLength
    End Function

    Public Overrides Sub CalculateEntry(ByVal PedPhase As Integer, ByVal demand As FlowRate, ByVal Saturation As VehicleFlowRate, ByVal ArrivalTime As Duration, ByVal Subtype1conflictflow As FlowRate, ByVal LocalTurnLimits As Fraction, ByVal GlobalTurnLimits As Fraction, ByVal RefugeCrossing As Double)

        Dim linkveh2 As VehicleFlowRate = demand.veh
        Dim core As VehicleFlowRate = Saturation
        Dim maxTurnvehblock As Fraction
        Dim kerbdemandveh As VehicleFlowRate
        Dim CrossVeh As VehicleFlowRate
        Dim maxTurnveh2 As Fraction

        ' The exit side uses the conflicting flow's PCU factor and the entry side uses the
        ' demand's, so each side is counted in vehicles of its own traffic.
        Dim MaxTurnVehblock1 As New QueueState(vBlock, Subtype1conflictflow.PcuFactor)
        maxTurnvehblock = MaxTurnVehblock1.veh

        Dim Kerbsatflow As FlowRate = New FlowRate(_exitkitcsatflow, Subtype1conflictflow.PcuFactor)
        kerbdemandveh = Kerbsatflow.veh

        Dim B As FlowRate = New FlowRate(_entrykitcsatflow, demand.PcuFactor)
        CrossVeh = B.veh

        Dim evmaxTurn As QueueState = New QueueState(vGapValue, demand.PcuFactor)
        maxTurnveh2 = evmaxTurn.veh

        Dim conflictveh As VehicleFlowRate = Subtype1conflictflow.veh

        'reset
        vCrossingCapacityReal = New FlowRate(FrameworkModelUnits.Flow.UnitFlowPCU.Zero, demand.PcuFactor)
        ' All three capacities are zeroed because ComputeZebraEntry writes them only when demand
        ' is non-zero.
        vCrossingCapacityVirtual = New FlowRate(FrameworkModelUnits.Flow.UnitFlowPCU.Zero, demand.PcuFactor)
        vEntryCapacitySystem = New FlowRate(FrameworkModelUnits.Flow.UnitFlowPCU.Zero, demand.PcuFactor)
        Me.EntryCrossingDominatesValue = False

        ' When UseFixedGap is set (it starts equal to StartupOptions.EnableTracing), the raw
        ' occupancy values replace the QueueState conversions and the PCU factors are ignored.
        If ConfigFlags.FeatureFlags.UseFixedGap Then
            maxTurnvehblock = New Fraction(vBlock.value)
            maxTurnveh2 = New Fraction(vGapValue.value)
        End If

        ' PedPhase must index the flow list. ComputeBlockingFactor also sets ExitzebraRemote,
        ' which ExitLiableToLocking reads.
        Dim arr As FlowValue = PedFlowList(PedPhase)
        EntryFactorValue = ComputeZebraEntry(maxTurnveh2, CrossVeh, arr, core, demand, RefugeCrossing)
        BlockingFactorValue = ComputeBlockingFactor(maxTurnvehblock, kerbdemandveh, arr, conflictveh)

        If ConfigFlags.StartupOptions.DebugMode Then
            If Double.IsNaN(EntryFactorValue) Then Throw New Exception("Undefined Zebra Entry Factor")
            If Double.IsNaN(BlockingFactorValue) Then Throw New Exception("Undefined Zebra Blocking Factor")
        End If

    End Sub

    ''' <summary>
    ''' Finite-queue entry share: with r = blocked capacity / demand and N = gap fraction, the share
    ''' is r(r^(N+1) − 1)/(r^(N+2) − 1). For r = 2 and N = 2 that is 2·7/15 = 0.933, and r = 0.5
    ''' gives 0.467. bGapEntryCrossingProp, which CalculateEntry fills from RefugeCrossing, scales
    ''' both capacities.
    ''' </summary>
    Protected Function ComputeZebraEntry(ByVal vGapVeh As Fraction, ByVal CrossingFlowRateVeh As VehicleFlowRate, ByVal arrival As FlowValue, ByVal core As VehicleFlowRate, ByVal EntrDemand As FlowRate, ByVal bGapEntryCrossingProp As Double) As Double

        Dim m As Double

        If EntrDemand.veh.second = 0.0 Then
            m = 1.0
        Else
            Dim pedRate As Double = arrival.second
            Dim SecondsPerEntrant As Double = 1 / CrossingFlowRateVeh.second
            Dim demandveh As VehicleFlowRate = EntrDemand.veh
            ' Free capacity uses the basic rate with the entry time vA, and blocked capacity uses
            ' CrossingFlowRate2.
            Dim vCrossingCapacityFree As VehicleFlowRate = VehicleFlowRate.Multiply(CrossingFlowBasic(pedRate, vA, SecondsPerEntrant), bGapEntryCrossingProp)
            Dim vCrossingCapacityBlock As VehicleFlowRate = VehicleFlowRate.Multiply(CrossingFlowRate2(vGapVeh, vA, SecondsPerEntrant, pedRate, EntrDemand.veh), bGapEntryCrossingProp)
            Dim ratio As Double = vCrossingCapacityBlock.second / demandveh.second
            Dim entryProp As Double

            ' With no pedestrians nothing interrupts traffic, so all demand enters.
            If arrival.hour = 0.0 Then
                entryProp = 1.0
            ElseIf Math.Abs(ratio - 1.0) <= 0.001 Then
                entryProp = (vGapVeh.value + 1.0) / (vGapVeh.value + 2.0)
            Else
                Dim denominator As Double = Math.Pow(ratio, vGapVeh.value + 2.0) - 1.0
                ' A very large r makes the power overflow to infinity; the formula tends to 1
                ' there, so 1 is used.
                If Double.IsInfinity(denominator) Then
                    entryProp = 1.0
                Else
                    entryProp = ratio * (Math.Pow(ratio, vGapVeh.value + 1.0) - 1.0) / denominator
                End If
            End If

            Dim entryFlow As New VehicleFlowRate(entryProp * demandveh.second, Kind.Seconds)
            ' These are stored before the cap below, so CrossingCapacitySystem holds the uncapped
            ' entry flow while the returned factor uses the capped flow.
            vCrossingCapacityReal = New FlowRate(vCrossingCapacityFree, EntrDemand.PcuFactor)
            vCrossingCapacityVirtual = New FlowRate(vCrossingCapacityBlock, EntrDemand.PcuFactor)
            vEntryCapacitySystem = New FlowRate(entryFlow, EntrDemand.PcuFactor)

            If entryFlow.second > vCrossingCapacityFree.second Then
                entryFlow = vCrossingCapacityFree
            End If

            m = entryFlow.second / demandveh.second
        End If

        Return m

    End Function

    ''' <summary>
    ''' Works like CrossingFlowBasic, but scales the vehicle term by k = 1 − e^(−q(t + s)), where
    ''' ComputeZebraEntry passes the pedestrian rate as q. For q = 0.1, t = 5 and s = 2: k = 0.503,
    ''' the queue term is 0.118, and the rate is 0.1/(0.1007 + 0.118) = 0.458 per second, above the
    ''' basic 0.315.
    ''' </summary>
    Private Function CrossingFlowRate2(ByVal vGapVeh As Fraction, ByVal arrivaltime As Duration, ByVal SecondsPerEntrant As Double, ByVal BgapEntryCrossingProp As Double, ByVal core As VehicleFlowRate) As VehicleFlowRate

        If BgapEntryCrossingProp < 0.000001 Then Return New VehicleFlowRate(1 / SecondsPerEntrant, Kind.Seconds)

        Dim j As Double = CrossingBlockQueueLengthFuncBasic(BgapEntryCrossingProp, arrivaltime.second, SecondsPerEntrant)
        Dim k As Double = 1 - Math.Exp(-1 * BgapEntryCrossingProp * (arrivaltime.second + SecondsPerEntrant))
        Dim l As Double = BgapEntryCrossingProp / (BgapEntryCrossingProp * SecondsPerEntrant * k + j)

        Dim Crossingrate As New VehicleFlowRate(l, Kind.Seconds)

        Return Crossingrate

    End Function

    ''' <summary>
    ''' Arguments arrive in this order: block fraction, exit saturation flow, pedestrian flow and
    ''' conflicting flow. Exit capacity comes from CrossingFlowBasic with the exit time vDe and
    ''' 1/saturation seconds per vehicle. The conflicting flow over that capacity is stored in
    ''' ExitzebraRemote and goes on to ComputeBlockingRate.
    ''' </summary>
    Protected Function ComputeBlockingFactor(ByVal maxturnveh4h As Fraction, ByVal maxturnvehblock As VehicleFlowRate, ByVal arrivalrate As FlowValue, ByVal core As VehicleFlowRate) As Double

        Dim y As Double
        ' No pedestrians means no blocking, so the factor is 1 and ExitzebraRemote keeps its
        ' earlier value.
        If arrivalrate.second = 0.0 Then
            y = 1.0
        Else
            Dim demandspansec As Double = arrivalrate.second
            Dim timeinterval As Double = 1 / maxturnvehblock.second

            Dim vCrossingCapacityBlock As VehicleFlowRate = CrossingFlowBasic(demandspansec, vDe, timeinterval)
            ExitzebraRemote = core.minute / vCrossingCapacityBlock.minute

            y = ComputeBlockingRate(maxturnveh4h, vDe, maxturnvehblock, core, vCrossingCapacityBlock)
        End If

        Return y
    End Function

    ''' <summary>
    ''' Arguments arrive as (block fraction, exit time, exit saturation, conflicting flow, exit
    ''' capacity). So y0 is conflicting flow over exit capacity, the same ratio as ExitzebraRemote,
    ''' and Lt0 is exit time times exit saturation, a count of vehicles. The result is 1 minus the
    ''' looked-up value.
    ''' </summary>
    Protected Function ComputeBlockingRate(ByVal maxTurnVeh4 As Fraction, ByVal crossingTime As Duration, ByVal Saturation4 As VehicleFlowRate, ByVal maxturnvehblock As VehicleFlowRate, ByVal arrivalrate As VehicleFlowRate) As Double


        Dim y0 As Double = maxturnvehblock.second / arrivalrate.second
        Dim Lt0 As Double = crossingTime.second * Saturation4.second

        Return 1 - LookupSatFactor(Lt0, y0, maxTurnVeh4.value)
    End Function

    ''' <summary>
    ''' Bilinear lookup: VtL picks the column through TurnsUKTAG and alpha picks the row through
    ''' LtValsUKTAG. Each cell is an exponent of m = min(0.9, vty), and the powers are interpolated,
    ''' not the exponents. VtL = 1, alpha = 1 and vty = 0.5 hit the exact cell 2.635, giving
    ''' 0.5^2.635 = 0.161, so ComputeBlockingRate returns 0.839.
    ''' </summary>
    Protected Function LookupSatFactor(ByVal VtL As Double, ByVal vty As Double, ByVal alpha As Double) As Double

        Dim val As Double

        Dim LtValsUKTAG() As Double = New Double() {-1, 1, 2, 3, 4, 5, 6, 8, 10, 12, 14}
        Dim TurnsUKTAG() As Double = New Double() {-1, 1, 1.5, 2, 2.5, 3, 4, 5}
        Dim ValuesLtTurnsUKTAG(,) As Double =
      {
        {
            -1, -1, -1, -1, -1, -1, -1, -1
        },
        {
            -1, 2.635, 2.135, 1.728, 1.44, 1.224, 1.003, 0.851
        },
        {
            -1, 4.17, 3.48, 2.925, 2.518, 2.1, 1.701, 1.409
        },
        {
            -1, 5.715, 4.892, 4.067, 3.559, 2.992, 2.464, 2.044
        },
        {
            -1, 7.419, 6.289, 5.279, 4.96, 3.91, 3.217, 2.706
        },
        {
            -1, 9.079, 7.877, 6.658, 5.9, 4.899, 4.007, 3.403
        },
        {
            -1, 11.113, 9.539, 8.021, 7.231, 5.996, 4.899, 4.128
        },
        {
            -1, 16.061, 13.523, 11.504, 10.322, 8.571, 7.002, 5.846
        },
        {
            -1, 22.961, 19.563, 16.204, 14.458, 11.99, 9.698, 8.169
        },
        {
            -1, 43.91, 28.625, 22.961, 19.563, 16.204, 13.337, 10.863
        },
        {
            -1, 99.999, 99.999, 43.91, 28.625, 21.95, 17.169, 13.781
        }
    }
        'The first element of each table is -1 and is skipped by the index searches below

        If alpha > 14 Then
            ' A block fraction above 14 returns 0, which makes the blocking factor 1.
            val = 0
            Return val
        End If

        ' VtL is clamped to [1, 5], the span of the real columns.
        VtL = Math.Max(1, VtL)
        VtL = Math.Min(5, VtL)
        Dim horiz As Integer = 1
        Dim i As Integer = 0
        ' The search leaves horiz at the last column whose value is at or below VtL: VtL = 2.2
        ' ends with horiz = 3 (2.0) and horizPlusOne = 4 (2.5). At VtL = 5 it stops at i = 7 with
        ' horiz = 6, and weight 1 lands exactly on column 7.
        Do
            horiz = i
            i = i + 1
            If i >= 7 Then Exit Do
            If VtL < TurnsUKTAG(i) Then Exit Do
        Loop
        horiz = Math.Max(horiz, 1)
        Dim horizPlusOne As Integer = horiz + 1
        ' An exact hit on a column value collapses the pair, so no interpolation happens in that
        ' direction; VtL = 1 uses column 1 alone.
        If System.Math.Abs(VtL - TurnsUKTAG(horiz)) <= 0.001 Then
            horizPlusOne = horiz
        End If

        'Vertical 
        Dim vert As Integer = 1
        i = 0
        ' The row search mirrors the column search, but alpha is not clamped. It stops by i = 10,
        ' so the highest pair is rows 9 and 10 (12 and 14). An alpha below 1 keeps rows 1 and 2
        ' with a negative weight and extrapolates.
        Do
            vert = i
            i = i + 1
            If i >= 10 Then Exit Do
            If alpha < LtValsUKTAG(i) Then Exit Do
        Loop
        vert = Math.Max(vert, 1)
        Dim vertPlusOne As Integer = vert + 1
        If System.Math.Abs(alpha - LtValsUKTAG(vert)) <= 0.001 Then
            vertPlusOne = vert
        End If

        ' With m at most 0.9, each power of m (m > 0) stays below 1 for the positive table
        ' exponents; a negative vty would make Math.Pow return NaN for the non-integer exponents.
        Dim m As Double = Math.Min(0.9, vty)

        Dim intFinalProbNotLocking As Double = System.Math.Pow(m, ValuesLtTurnsUKTAG(vert, horiz))
        Dim intOtherpowerLowerVert As Double = 0
        Dim intOtherpowerHigherVert As Double = 0
        Dim intLevel As Double = 0

        'doesn't happen if the real value is already a boundary value

        If horiz <> horizPlusOne Then
            ' Interpolates across columns in the lower row; intLevel is kept for the upper row.
            ' VtL = 2.2 gives intLevel 0.4.
            intOtherpowerLowerVert = System.Math.Pow(m, ValuesLtTurnsUKTAG(vert, horizPlusOne))

            intLevel = (VtL - TurnsUKTAG(horiz)) / (TurnsUKTAG(horizPlusOne) - TurnsUKTAG(horiz))
            intFinalProbNotLocking = intFinalProbNotLocking + intLevel * (intOtherpowerLowerVert - intFinalProbNotLocking)
        End If


        If vert <> vertPlusOne Then
            ' The upper row gets the same column interpolation with intLevel, then vertLevel
            ' blends the two rows; alpha = 2.5 gives vertLevel 0.5 between rows 2 and 3.
            intOtherpowerLowerVert = System.Math.Pow(m, ValuesLtTurnsUKTAG(vertPlusOne, horiz))
            If (horiz <> horizPlusOne) Then
                intOtherpowerHigherVert = System.Math.Pow(m, ValuesLtTurnsUKTAG(vertPlusOne, horizPlusOne))
                intOtherpowerLowerVert = intOtherpowerLowerVert + intLevel * (intOtherpowerHigherVert - intOtherpowerLowerVert)
            End If

            Dim vertLevel As Double = (alpha - LtValsUKTAG(vert)) / (LtValsUKTAG(vertPlusOne) - LtValsUKTAG(vert))
            intFinalProbNotLocking = intFinalProbNotLocking + vertLevel * (intOtherpowerLowerVert - intFinalProbNotLocking)
        End If
        val = intFinalProbNotLocking

        Return val

    End Function
End Class

End Namespace
