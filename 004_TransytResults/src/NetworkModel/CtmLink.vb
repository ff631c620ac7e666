' Models signalised stoplines as per-timestep flow states, the feeds that carry traffic between
' approaches, and a set of networks run in sequence. A CtmLink is built first, approaches are
' attached with AddLink, and UpdateDerivedValues then fills its averages and upstream and
' downstream flags. UpdateSignalState copies the controller's green and clearance times into each
' timestep and, when anything changed, recomputes every step's capacity, adding flare releases
' during green. A LinkSource fixes its cruise time, speed and dispersion terms in its constructor,
' while its flow share and multiplier wait for UpdateFlowFactors, which needs every source's share
' to be final. ModelNetworkSet runs networks keyed 1 to Count, seeding each network's queues from
' the previous one.
Imports FrameworkModelUnits
Imports FrameworkModelUnits.Flow
Imports Cpdm.Units
Imports MeasureModel
Imports App.NetworkSimulation
Imports GapAnalysis
Imports NetworkModel
Imports SignalControl

Namespace NetworkModel
    ''' <summary>
    ''' A stopline built from input data: fixed flow and capacity settings plus an array of
    ''' per-timestep states whose enabled and locked flags follow the controller and whose default
    ''' flow holds that step's capacity.
    ''' </summary>
    Public Class CtmLink
        Public ReadOnly _network As SignalizedNetwork
        Public ReadOnly _id As String
        ''' <summary>
        ''' The constructor always overwrites this default with modelTypeIn; only SideKind.Mixed
        ''' changes how capacity is stored.
        ''' </summary>
        Public ReadOnly _modelType As SideKind = SideKind.Signal
        Public ReadOnly _isFlareComponent As Boolean = False
        Public ReadOnly _hasRestrictedFlow As Boolean = False
        Public ReadOnly _isSignalControlled As Boolean = False
        Public ReadOnly _isGiveway As Boolean = False
        Public ReadOnly _isPedestrian As Boolean = False
        Public ReadOnly _saturationFlow As UnitFlowPCU
        Public ReadOnly _cellSaturationFlow As UnitFlowPCU
        Public ReadOnly _length As UnitDistance
        Public ReadOnly _linkCapacity As Occupancy
        Public ReadOnly _initialQueue As Occupancy
        ''' <summary>
        ''' Set only for signal-controlled links, so Nothing marks a link without a controller and
        ''' sends UpdateSignalState down its uncontrolled branch.
        ''' </summary>
        Public ReadOnly _phase As CompositeController = Nothing
        Public ReadOnly _queueLimitPresent As Boolean = False
        Public ReadOnly _queueLimit As Occupancy
        Public ReadOnly _dosLimitPresent As Boolean = False
        Public ReadOnly _dosLimit As Double = -1.0
        Public ReadOnly _lr909IncludeVehicleInService As Boolean = False
        Public ReadOnly _lr909RandomParameterC As Double = -1.0
        ''' <summary>
        ''' Iterated without a null check in Dispose, ApplySignalState and GetTimestepCapacity, so
        ''' callers pass a list, even an empty one.
        ''' </summary>
        Public ReadOnly _flares As IList(Of StorageFlow)
        ''' <summary>
        ''' The data file gives no side for a stopline's links, so this stays None.
        ''' </summary>
        Public ReadOnly Arrangement As LinkArrangement = LinkArrangement.None

        ''' <summary>
        ''' Holds one state per network timestep, index n being step n; RotateTimesteps replaces the
        ''' array through the backing field.
        ''' </summary>
        Public Property Timesteps As ResettableFlowState()
            Get
                Return _timesteps
            End Get
            Private Set(value As ResettableFlowState())
                _timesteps = value
            End Set
        End Property

        Public ReadOnly Property Links As IEnumerable(Of Approach)
            Get
                Return _links
            End Get
        End Property

        Public ReadOnly Property SignalsChanged As Boolean
            Get
                Return _signalsChanged
            End Get
        End Property

        Public ReadOnly Property GivewayData As VisibilityRestriction
            Get
                Return _givewayData
            End Get
        End Property

        Public ReadOnly Property WalkOnRedData As PedestrianCrossingInfo
            Get
                Return _walkOnRedData
            End Get
        End Property

        Public ReadOnly Property AverageCruiseTime As Duration
            Get
                Return _averageCruiseTime
            End Get
        End Property

        Public ReadOnly Property AverageCruiseSpeed As Speed
            Get
                Return _averageCruiseSpeed
            End Get
        End Property

        Public ReadOnly Property AverageRoadLength As UnitDistance
            Get
                Return _averageRoadLength
            End Get
        End Property

        Public ReadOnly Property PcuFactor As Double
            Get
                Return _pcuFactor
            End Get
        End Property

        Public ReadOnly Property CtmParameters As StoplineQueueModel
            Get
                Return _ctmParameters
            End Get
        End Property

        Private _timesteps As ResettableFlowState()
        Private _givewayData As VisibilityRestriction = Nothing
        Private _walkOnRedData As PedestrianCrossingInfo
        Private _links As New List(Of Approach)
        Private _signalsChanged As Boolean = False
        Private _indices As List(Of Integer)
        Private _averageCruiseTime As Duration
        Private _averageCruiseSpeed As Speed
        Private _averageRoadLength As UnitDistance
        ''' <summary>
        ''' Stays 1.0 until UpdateDerivedValues asks ApproachMetrics for the real factor.
        ''' </summary>
        Private _pcuFactor As Double = 1.0
        Private _ctmParameters As StoplineQueueModel = Nothing

        Public ReadOnly Property HasUpstreams As Boolean
            Get
                Return _hasUpstreams
            End Get
        End Property

        Public ReadOnly Property HasDownstreams As Boolean
            Get
                Return _hasDownstreams
            End Get
        End Property

        Public ReadOnly Property IsRightTurnOnRed As Boolean
            Get
                Return _isRightTurnOnRed
            End Get
        End Property

        Public ReadOnly Property RightTurnTrafficFlow As UnitFlowPCU
            Get
                Return _rightTurnTrafficFlow
            End Get
        End Property

        Private _hasUpstreams As Boolean = False
        Private _hasDownstreams As Boolean = False
        Private _isRightTurnOnRed As Boolean
        Private _rightTurnTrafficFlow As UnitFlowPCU

        ''' <summary>
        ''' Needs _network.TimeSteps to be set already, because the timestep array is sized from it
        ''' here; phaseIn is dropped unless isSignalControlledIn is True.
        ''' </summary>
        Public Sub New(networkIn As SignalizedNetwork, idIn As String, hasRestrictedFlowIn As Boolean, isSignalControlledIn As Boolean, isGivewayIn As Boolean, isPedestrianIn As Boolean, linkCapacityIn As Occupancy, lengthIn As UnitDistance, initialQueueIn As Occupancy, saturationFlowIn As UnitFlowPCU, cellSaturationFlowIn As UnitFlowPCU, phaseIn As CompositeController, queueLimitPresentIn As Boolean, queueLimitLimitIn As Occupancy, dosLimitPresentIn As Boolean, dosLimitLimitIn As Double, flaresIn As List(Of StorageFlow), lr909IncludeVehicleInServiceIn As Boolean, lr909RandomParameterCIn As Double, modelTypeIn As SideKind, flareComponentIn As Boolean, isRightTurnOnRed As Boolean, rightTurnTrafficFlow As UnitFlowPCU)
            _network = networkIn
            _id = idIn
            _hasRestrictedFlow = hasRestrictedFlowIn
            _isSignalControlled = isSignalControlledIn
            _isGiveway = isGivewayIn
            _isPedestrian = isPedestrianIn
            _linkCapacity = linkCapacityIn
            _length = lengthIn
            _initialQueue = initialQueueIn
            _saturationFlow = saturationFlowIn
            _cellSaturationFlow = cellSaturationFlowIn
            If _isSignalControlled Then
                _phase = phaseIn
            End If

            _queueLimitPresent = queueLimitPresentIn
            _queueLimit = queueLimitLimitIn
            _dosLimitPresent = dosLimitPresentIn
            _dosLimit = dosLimitLimitIn
            _flares = flaresIn
            _lr909IncludeVehicleInService = lr909IncludeVehicleInServiceIn
            _lr909RandomParameterC = lr909RandomParameterCIn
            _modelType = modelTypeIn
            _isFlareComponent = flareComponentIn
            ' Cell transmission links keep a whole-number capacity. Math.Round rounds to even here, so 2.5
            ' becomes 2.
            If _modelType = SideKind.Mixed Then
                _linkCapacity = New Occupancy(Math.Round(_linkCapacity.value, 0))
            End If

            ' Each step gets its own state object, so later loops can index any step without null
            ' checks.
            ReDim Timesteps(_network.TimeSteps - 1)
            For n = 0 To _network.TimeSteps - 1
                Timesteps(n) = New ResettableFlowState()
            Next

            _isRightTurnOnRed = isRightTurnOnRed
            _rightTurnTrafficFlow = rightTurnTrafficFlow
        End Sub

        Public Sub SetGiveway(givewayData As VisibilityRestriction)
            _givewayData = givewayData
        End Sub

        Public Sub SetWalkOnRed(walkOnRedData As PedestrianCrossingInfo)
            _walkOnRedData = walkOnRedData
        End Sub

        Friend Sub AddLink(link As Approach)
            _links.Add(link)
        End Sub

        Friend Sub RemoveLink(link As Approach)
            _links.Remove(link)
        End Sub

        ''' <summary>
        ''' Call after every AddLink and RemoveLink, since each average and both flags are read from
        ''' the attached approaches. The queue model is built last, after the four averages are
        ''' stored on Me.
        ''' </summary>
        Public Sub UpdateDerivedValues()
            _averageCruiseTime = ApproachMetrics.GetAverageCruiseTime(Me)
            _averageCruiseSpeed = ApproachMetrics.GetAverageCruiseSpeed(Me)
            _averageRoadLength = ApproachMetrics.GetAverageRoadLength(Me)
            _pcuFactor = ApproachMetrics.GetPcuFactor(Me)
            _ctmParameters = New StoplineQueueModel(Me)

            ' Cleared before the scan so a repeat call reflects approaches removed since the last
            ' one; the flag becomes True if any approach has at least one upstream source.
            _hasUpstreams = False
            For Each toLink In _links
                If toLink.UpstreamSources.Count > 0 Then
                    _hasUpstreams = True
                End If
            Next
            ' Same rule for the downstream side: True if any approach has at least one downstream
            ' source.
            _hasDownstreams = False
            For Each toLink In _links
                If toLink.DownstreamSources.Count > 0 Then
                    _hasDownstreams = True
                End If
            Next
        End Sub

        ''' <summary>
        ''' Disposes each attached approach and flare, then drops the list; afterwards Links returns
        ''' Nothing and AddLink or UpdateDerivedValues would throw.
        ''' </summary>
        Public Sub Dispose()
            If _links IsNot Nothing Then
                For Each link In _links
                    link.Dispose()
                Next
            End If

            For Each flare In _flares
                flare.Dispose()
            Next

            _links = Nothing
            _givewayData = Nothing
            _walkOnRedData = Nothing
        End Sub

        ''' <summary>
        ''' Rewrites the timestep flags only when needed and records in SignalsChanged whether
        ''' capacities were recomputed. A controlled link reacts only if its controller stream is in
        ''' the changed list; otherwise its flags stay as they were and SignalsChanged is False.
        ''' </summary>
        Public Sub UpdateSignalState(changedControllers As List(Of ControllerStreamModel))
            _signalsChanged = False
            If _phase IsNot Nothing Then
                If changedControllers.Contains(_phase.ControllerStream) Then
                    _signalsChanged = True
                    For n = 0 To _network.TimeSteps - 1
                        ' Maps a step to a whole second of the cycle. With StepsPerSecond 2: n=0
                        ' gives -0.4 and n=1 gives 0.1, both 0; n=2 gives 0.6 and n=3 gives 1.1,
                        ' both 1. With one step per second, second equals n.
                        Dim second = CInt(n / _network.StepsPerSecond - 0.4)
                        Dim isClearance As Boolean = _phase.IsClearanceAt(second)
                        ' Locked marks clearance time and enabled marks green, each taken from the
                        ' controller at that second.
                        Timesteps(n)._isLocked = isClearance
                        Dim isGreen As Boolean = _phase.IsGreenAt(second)
                        Timesteps(n)._isEnabled = isGreen
                    Next
                End If
            Else
                ' A link without a controller is enabled and locked at every step. The change flag
                ' rises only if some step was not already both, so a repeat call finds nothing to
                ' change and skips the recompute.
                For n = 0 To _network.TimeSteps - 1
                    If Not Timesteps(n)._isEnabled Then
                        _signalsChanged = True
                    End If

                    If Not Timesteps(n)._isLocked Then
                        _signalsChanged = True
                    End If

                    Timesteps(n)._isEnabled = True
                    Timesteps(n)._isLocked = True
                Next
            End If

            ' Capacities are recomputed only after a flag change, because the recompute resets
            ' flare storage and calls each flare's ReleaseFlow once per green step.
            If _signalsChanged Then
                ApplySignalState()
            End If
        End Sub

        ''' <summary>
        ''' Empties every flare, then walks the steps in time order so each flare's releases follow
        ''' the green sequence from the start. A red step gets zero flow. A link without restricted
        ''' flow gets the largest Single value per hour, so it never limits flow.
        ''' </summary>
        Private Sub ApplySignalState()
            For Each flare In _flares
                flare.ResetStorage()
            Next

            For n = 0 To _network.TimeSteps - 1
                Dim timestep = Timesteps(n)
                timestep._defaultFlow = GetTimestepCapacity(n)
                If Not timestep._isEnabled Then
                    timestep._defaultFlow = UnitFlowPCU.Zero
                End If

                If Not _hasRestrictedFlow Then
                    timestep._defaultFlow = New UnitFlowPCU(3.4028234663852886E+38, Kind.Hours)
                End If
            Next

            For n = 0 To _network.TimeSteps - 1
                Dim timestep = Timesteps(n)
                timestep._defaultFlow = GetTimestepCapacity(n)
                If Not timestep._isEnabled Then
                    timestep._defaultFlow = UnitFlowPCU.Zero
                End If

                If Not _hasRestrictedFlow Then
                    timestep._defaultFlow = New UnitFlowPCU(3.4028234663852886E+38, Kind.Hours)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Starts from the stopline's saturation flow. At a green step it adds each flare's
        ''' release. At a red step it empties every flare and returns the bare saturation flow,
        ''' which the caller replaces with zero. Example: 1800 pcu/h with flares releasing 200 and
        ''' 100 gives 2100 pcu/h.
        ''' </summary>
        Private Function GetTimestepCapacity(index As Integer) As UnitFlowPCU
            Dim timestep = Timesteps(index)
            Dim capacity = _saturationFlow
            If Not timestep._isEnabled Then
                For Each flare In _flares
                    flare.ResetStorage()
                Next
            Else
                For Each flare In _flares
                    capacity = UnitFlowPCU.Add(capacity, flare.ReleaseFlow())
                Next
            End If

            Return capacity
        End Function

        ''' <summary>
        ''' Rotates left, so the new first step is the old step at offset. With five steps, offset 2
        ''' gives order 2,3,4,0,1 and offset -1 becomes 4, giving 4,0,1,2,3. An offset of Count or
        ''' more leaves the order unchanged, because Skip yields nothing and Take yields all.
        ''' </summary>
        Public Sub RotateTimesteps(offset As Integer)
            If offset < 0 Then
                offset = _timesteps.Count + offset
            End If

            _timesteps = _timesteps.Skip(offset).Concat(_timesteps.Take(offset)).ToArray()
        End Sub
    End Class

    ''' <summary>
    ''' One feed from an upstream approach into a downstream approach. It holds travel time, speed
    ''' and dispersion terms fixed at construction, plus a flow share and multiplier that scale the
    ''' upstream flow into the part this feed delivers.
    ''' </summary>
    Public Class LinkSource
        ''' <summary>
        ''' Upstream flow in pcu times the multiplier, or zero when there is no upstream approach.
        ''' The multiplier holds -1.0 until UpdateFlowFactors runs.
        ''' </summary>
        Public ReadOnly Property AverageFlow As UnitFlowPCU
            Get
                Dim flow As UnitFlowPCU
                If _upstreamLink IsNot Nothing Then
                    flow = UnitFlowPCU.Multiply(_upstreamLink.Flow.pcu, _flowMultiplier)
                Else
                    flow = UnitFlowPCU.Zero
                End If

                Return flow
            End Get
        End Property

        Public ReadOnly Property FlowMultiplier As Double
            Get
                Return _flowMultiplier
            End Get
        End Property

        Public ReadOnly Property FlowProportion As Double
            Get
                Return _flowProportion
            End Get
        End Property

        Public ReadOnly Property FlowSudoProportion As Double
            Get
                Return _flowSudoProportion
            End Get
        End Property

        ''' <summary>
        ''' downstreamLinkIn must be set, since its length is read here. Steps run in order: cruise
        ''' time first, then cruise speed derived from it (replacing cruiseSpeedIn), then effective
        ''' speed, which reads that speed for normal and pedestrian traffic, then dispersion with
        ''' factor 1.0. A NaN or infinite dispersion value stops construction with an exception.
        ''' </summary>
        Public Sub New(networkIn As SignalizedNetwork, flowSudoProportionIn As Double, cruiseTimeIn As Duration, cruiseSpeedIn As Speed, stationaryTimeIn As Duration, freeRunningSpeedIn As Speed, pdmDispersalCoefficientIn As Double, pdmTravelTimeCoefficientIn As Double, BusParamsIn As DispersionParameters, TramParamsIn As DispersionParameters, trafficTypeIn As TrafficKind, upstreamLinkIn As Approach, downstreamLinkIn As Approach)
            _network = networkIn
            _upstreamLink = upstreamLinkIn
            _downstreamLink = downstreamLinkIn
            ' A feed with no upstream approach starts with no share of the downstream flow.
            If upstreamLinkIn Is Nothing Then
                _flowSudoProportion = 0.0
            Else
                _flowSudoProportion = flowSudoProportionIn
            End If
            _cruiseTime = cruiseTimeIn
            _cruiseSpeed = cruiseSpeedIn
            _stationaryTime = stationaryTimeIn
            _freeRunningSpeed = freeRunningSpeedIn
            _pdmDispersalCoefficient = pdmDispersalCoefficientIn
            _pdmTravelTimeCoefficient = pdmTravelTimeCoefficientIn
            _busParams = BusParamsIn
            _tramParams = TramParamsIn
            _trafficType = trafficTypeIn
            _cruiseTime = ComputeCruiseTime()
            ' Length in km over cruise time in hours: a 0.5 km link with a 36 s (0.01 h) cruise
            ' time gives 50 km/h.
            _cruiseSpeed = New Speed(_downstreamLink.Length.kilometre / _cruiseTime.hour, SpeedUnit.KilometresPerHour)
            _effectiveSpeed = ComputeEffectiveSpeed()
            _dispersionStart = ComputeDispersionStart(1.0)
            _dispersionFactor = ComputeDispersionFactor(1.0)
            If Double.IsNaN(_dispersionStart.second) Or Double.IsInfinity(_dispersionStart.second) Then
                Throw New Exception("ERROR: Dispersion Start is odd")
            End If

            If Double.IsNaN(_dispersionFactor) Or Double.IsInfinity(_dispersionFactor) Then
                Throw New Exception("ERROR: Dispersion Factor is odd")
            End If
        End Sub

        Public Sub Dispose()

        End Sub

        ''' <summary>
        ''' Merges another feed's share into this one; the other feed keeps its value, and
        ''' FlowProportion only changes at the next UpdateFlowFactors.
        ''' </summary>
        Public Sub AddSudoProportion(source As LinkSource)
            _flowSudoProportion += source.FlowSudoProportion
        End Sub

        ''' <summary>
        ''' Proportion comes first because the multiplier reads FlowProportion. Run it once every
        ''' feed into the downstream approach has its final share, since the proportion sums them
        ''' all.
        ''' </summary>
        Public Sub UpdateFlowFactors()
            _flowProportion = ComputeFlowProportion()
            _flowMultiplier = ComputeFlowMultiplier()
            If Double.IsNaN(_flowProportion) Or Double.IsInfinity(_flowProportion) Then
                Throw New Exception("ERROR: Flow proportion is odd")
            End If

            If Double.IsNaN(_flowMultiplier) Or Double.IsInfinity(_flowMultiplier) Then
                Throw New Exception("ERROR: Flow multiplier is odd")
            End If
        End Sub

        ''' <summary>
        ''' Divides this feed's share by the total share of every source feeding the downstream
        ''' approach: 0.3 of a 0.9 total gives about 0.333. A zero total gives 1.0 when this share
        ''' is also zero, and 0.0 otherwise, so the division never runs on zero.
        ''' </summary>
        Private Function ComputeFlowProportion() As Double
            Dim total As Double = 0.0
            For Each source In _downstreamLink.UpstreamSources
                total += source.FlowSudoProportion
            Next

            Dim ownProportion = FlowSudoProportion
            If total = 0.0 And ownProportion = 0.0 Then
                Return 1.0
            ElseIf total = 0.0 Then
                Return 0.0
            Else
                Return ownProportion / total
            End If
        End Function

        ''' <summary>
        ''' Takes the downstream flow minus its uniform part, gives this feed its proportion of
        ''' that, and divides by the upstream flow. Example: 900 minus 100 pcu/h, proportion 0.5,
        ''' upstream 800 pcu/h gives 0.5. A zero upstream flow gives 1.0. _upstreamLink is read with
        ''' no null check, so a feed without one cannot reach this method.
        ''' </summary>
        Private Function ComputeFlowMultiplier() As Double
            Dim hour As Double = _downstreamLink.Flow.pcu.hour
            Dim hour2 As Double = _downstreamLink.UniformFlow.hour
            Dim hour3 As Double = _upstreamLink.Flow.pcu.hour
            If hour3 = 0.0 Then
                Return 1.0
            Else
                Return FlowProportion * (hour - hour2) / hour3
            End If
        End Function

        ''' <summary>
        ''' Delay before the platoon starts to spread, scaled by factor. Buses and trams weight
        ''' their stationary and moving times by two coefficients; other traffic scales cruise time
        ''' by the travel-time coefficient. With UseChileanPdm a positive start is capped at the
        ''' base time plus 1 s minus one timestep: cruise 20 s, coefficient 1.2 and 1 s steps gives
        ''' 24 s, capped to 20 s.
        ''' </summary>
        Public Function ComputeDispersionStart(factor As Double) As Duration
            Select Case _trafficType
                Case TrafficKind.Bus
                    Dim stoppedTime As Duration = ComputeStoppedTime(_downstreamLink.Length, _freeRunningSpeed, _stationaryTime, _busParams.Acceleration)
                    Dim start = Duration.Add(Duration.Multiply(Duration.Multiply(_stationaryTime, factor), _busParams.TravelTimeCoefficient1), Duration.Multiply(Duration.Multiply(stoppedTime, factor), _busParams.TravelTimeCoefficient2))
                    If _network.UseChileanPdm Then
                        ' The cap uses only the moving time, not the stationary time, as its base.
                        Dim limit As New Duration(stoppedTime.second + 1.0 - _network.TimestepLength.second, Kind.Seconds)
                        If start.second > 0.0 And Duration.IsGreaterThan(start, limit) Then
                            start = limit
                        End If
                    End If
                    Return start
                Case TrafficKind.Tram
                    Dim stoppedTime As Duration = ComputeStoppedTime(_downstreamLink.Length, _freeRunningSpeed, _stationaryTime, _tramParams.Acceleration)
                    Dim start = Duration.Add(Duration.Multiply(Duration.Multiply(_stationaryTime, factor), _tramParams.TravelTimeCoefficient1), Duration.Multiply(Duration.Multiply(stoppedTime, factor), _tramParams.TravelTimeCoefficient2))
                    If _network.UseChileanPdm Then
                        Dim limit As New Duration(stoppedTime.second + 1.0 - _network.TimestepLength.second, Kind.Seconds)
                        If start.second > 0.0 And Duration.IsGreaterThan(start, limit) Then
                            start = limit
                        End If
                    End If
                    Return start
                Case TrafficKind.Normal
                    Dim start = Duration.Multiply(Duration.Multiply(_cruiseTime, _pdmTravelTimeCoefficient), factor)
                    If _network.UseChileanPdm Then
                        Dim limit As New Duration(_cruiseTime.second + 1.0 - _network.TimestepLength.second, Kind.Seconds)
                        If start.second > 0.0 And Duration.IsGreaterThan(start, limit) Then
                            start = limit
                        End If
                    End If
                    Return start
                Case TrafficKind.Pedestrian
                    Dim start = Duration.Multiply(Duration.Multiply(_cruiseTime, _pdmTravelTimeCoefficient), factor)
                    If _network.UseChileanPdm Then
                        Dim limit As New Duration(_cruiseTime.second + 1.0 - _network.TimestepLength.second, Kind.Seconds)
                        If start.second > 0.0 And Duration.IsGreaterThan(start, limit) Then
                            start = limit
                        End If
                    End If
                    Return start
                Case Else
                    Throw New NotImplementedException("Unknown Source Type")
            End Select
        End Function

        ''' <summary>
        ''' Returns 1/(1+d), where d is a spread measured in timesteps, so zero spread gives 1.0 and
        ''' more spread gives a smaller factor.
        ''' </summary>
        Public Function ComputeDispersionFactor(factor As Double) As Double
            Select Case _trafficType
                Case TrafficKind.Bus
                    Dim stoppedTime As Duration = ComputeStoppedTime(_downstreamLink.Length, _freeRunningSpeed, _stationaryTime, _busParams.Acceleration)
                    Dim dispersion As Double = _stationaryTime.hour * _network.StepsPerHour * factor * _busParams.DispersionCoefficient1 + stoppedTime.hour * _network.StepsPerHour * factor * _busParams.DispersionCoefficient2
                    If _network.UseChileanPdm Then
                        ' Unlike the start cap, this is a floor: a positive spread below the
                        ' moving time in steps, plus 1, minus one step (all scaled by factor) is
                        ' raised to that level.
                        Dim limit = stoppedTime.hour * _network.StepsPerHour * factor + 1.0 - _network.TimestepLength.hour * _network.StepsPerHour * factor
                        If dispersion > 0.0 And dispersion < limit Then
                            dispersion = limit
                        End If
                    End If
                    Return 1.0 / (1.0 + dispersion)
                Case TrafficKind.Tram
                    Dim stoppedTime As Duration = ComputeStoppedTime(_downstreamLink.Length, _freeRunningSpeed, _stationaryTime, _tramParams.Acceleration)
                    Dim dispersion As Double = _stationaryTime.hour * _network.StepsPerHour * factor * _tramParams.DispersionCoefficient1 + stoppedTime.hour * _network.StepsPerHour * factor * _tramParams.DispersionCoefficient2
                    If _network.UseChileanPdm Then
                        Dim limit = stoppedTime.hour * _network.StepsPerHour * factor + 1.0 - _network.TimestepLength.hour * _network.StepsPerHour * factor
                        If dispersion > 0.0 And dispersion < limit Then
                            dispersion = limit
                        End If
                    End If
                    Return 1.0 / (1.0 + dispersion)
                Case TrafficKind.Normal, TrafficKind.Pedestrian
                    ' Built on the capped start. With a 16 s start, one step per second and
                    ' coefficient 0.35, d is 5.6 and the factor is 1/6.6, about 0.152.
                    Dim start As Duration = ComputeDispersionStart(factor)
                    Return 1.0 / (1.0 + start.hour * _network.StepsPerHour * _pdmDispersalCoefficient)
                Case Else
                    Throw New NotImplementedException("Unknown Source Type")
            End Select
        End Function

        ''' <summary>
        ''' Buses and trams get stationary time plus the moving time over the link; other traffic
        ''' keeps the cruise time passed to the constructor.
        ''' </summary>
        Private Function ComputeCruiseTime() As Duration
            Select Case _trafficType
                Case TrafficKind.Bus
                    Dim stoppedTime As Duration = ComputeStoppedTime(_downstreamLink.Length, _freeRunningSpeed, _stationaryTime, _busParams.Acceleration)
                    Dim cruiseTime = Duration.Add(_stationaryTime, stoppedTime)
                    Return cruiseTime
                Case TrafficKind.Tram
                    Dim stoppedTime As Duration = ComputeStoppedTime(_downstreamLink.Length, _freeRunningSpeed, _stationaryTime, _tramParams.Acceleration)
                    Dim cruiseTime = Duration.Add(_stationaryTime, stoppedTime)
                    Return cruiseTime
                Case TrafficKind.Normal, TrafficKind.Pedestrian
                    Return _cruiseTime
                Case Else
                    Throw New NotImplementedException("Unknown Source Type")
            End Select
        End Function

        ''' <summary>
        ''' Buses and trams use the speed reached by the end of a link too short to reach free
        ''' speed, or free speed otherwise; other traffic uses the cruise speed the constructor
        ''' derived.
        ''' </summary>
        Private Function ComputeEffectiveSpeed() As Speed
            Select Case _trafficType
                Case TrafficKind.Bus
                    Return ComputeAccelerationSpeed(_downstreamLink.Length, _freeRunningSpeed, _stationaryTime, _busParams.Acceleration)
                Case TrafficKind.Tram
                    Return ComputeAccelerationSpeed(_downstreamLink.Length, _freeRunningSpeed, _stationaryTime, _tramParams.Acceleration)
                Case TrafficKind.Normal, TrafficKind.Pedestrian
                    Return _cruiseSpeed
                Case Else
                    Throw New NotImplementedException("Unknown Source Type")
            End Select
        End Function

        ''' <summary>
        ''' Time to cover distance. With at most 0.5 s stationary, the vehicle runs at free speed
        ''' throughout: 500 m at 50 km/h gives 3.6*500/50 = 36 s. Otherwise it accelerates first. At
        ''' 10 m/s (36 km/h) and acceleration 1, the acceleration distance is 100 m, taking 20 s,
        ''' and a 300 m link adds 3.6*200/36 = 20 s, giving 40 s.
        ''' </summary>
        Public Shared Function ComputeStoppedTime(distance As UnitDistance, freeSpeed As Speed, stationaryTime As Duration, acceleration As Double) As Duration
            Dim accelerationDistance As New UnitDistance(ComputeAccelerationDistance(freeSpeed, acceleration).metre, Phase.Metre)
            If stationaryTime.second <= 0.5 Then
                Return New Duration(3.6 * distance.metre / freeSpeed.kph, Kind.Seconds)
            Else
                If distance.metre <= accelerationDistance.metre Then
                    Return New Duration(ComputeBrakingTime(distance, acceleration).second, Kind.Seconds)
                Else
                    Dim accelerationTime As New Duration(ComputeBrakingTime(accelerationDistance, acceleration).second, Kind.Seconds)
                    Return New Duration(accelerationTime.second + 3.6 * UnitDistance.Subtract(distance, accelerationDistance).metre / freeSpeed.kph, Kind.Seconds)
                End If
            End If
        End Function

        ''' <summary>
        ''' With stationary time above zero and a link shorter than the acceleration distance,
        ''' returns 3.6*a*t km/h at the end of the link: a=1 over 25 m gives t=10 s and 36 km/h.
        ''' Otherwise it returns free speed.
        ''' </summary>
        Private Shared Function ComputeAccelerationSpeed(distance As UnitDistance, freeSpeed As Speed, stationaryTime As Duration, acceleration As Double) As Speed
            Dim accelerationDistance As New UnitDistance(ComputeAccelerationDistance(freeSpeed, acceleration).metre, Phase.Metre)
            Dim result = freeSpeed
            If stationaryTime.second > 0 AndAlso distance.metre < accelerationDistance.metre Then
                Dim second = ComputeBrakingTime(distance, acceleration).second
                result = New Speed(3.6 * acceleration * second, SpeedUnit.KilometresPerHour)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Free speed in m/s squared over acceleration, so 10 m/s at 2 gives 50 m. A non-positive
        ''' acceleration gives zero, so ComputeStoppedTime then charges the whole link at free
        ''' speed.
        ''' </summary>
        Private Shared Function ComputeAccelerationDistance(freeSpeed As Speed, acceleration As Double) As UnitDistance
            If acceleration > 0.0 Then
                Return New UnitDistance(freeSpeed.mps ^ 2 / acceleration, Phase.Metre)
            Else
                Return New UnitDistance(0.0, Phase.Metre)
            End If
        End Function

        ''' <summary>
        ''' Square root of 4*distance/acceleration: 50 m at 2 gives 10 s. A non-positive
        ''' acceleration gives zero time.
        ''' </summary>
        Public Shared Function ComputeBrakingTime(distance As UnitDistance, acceleration As Double) As Duration
            If acceleration > 0.0 Then
                Return New Duration(Math.Sqrt(4.0 / acceleration * distance.metre), Kind.Seconds)
            Else
                Return New Duration(0.0, Kind.Seconds)
            End If
        End Function

        Public ReadOnly _network As SignalizedNetwork
        Public ReadOnly _upstreamLink As Approach
        Public ReadOnly _downstreamLink As Approach
        Public ReadOnly _stationaryTime As Duration
        Public ReadOnly _freeRunningSpeed As Speed
        Public ReadOnly _effectiveSpeed As Speed
        Public ReadOnly _cruiseTime As Duration
        Public ReadOnly _cruiseSpeed As Speed
        Public ReadOnly _trafficType As TrafficKind = TrafficKind.Normal
        Public ReadOnly _pdmDispersalCoefficient As Double = -1.0
        Public ReadOnly _pdmTravelTimeCoefficient As Double = -1.0
        ''' <summary>
        ''' The -1.0 defaults here and below are placeholders; the constructor sets the dispersion
        ''' values, and UpdateFlowFactors sets the proportion and multiplier.
        ''' </summary>
        Public ReadOnly _dispersionFactor As Double = -1.0
        Public ReadOnly _dispersionStart As Duration
        ''' <summary>
        ''' Only the bus branches read _busParams and only the tram branches read _tramParams, so
        ''' the unused one can stay Nothing.
        ''' </summary>
        Public ReadOnly _busParams As DispersionParameters = Nothing
        Public ReadOnly _tramParams As DispersionParameters = Nothing
        Private _flowSudoProportion As Double
        Private _flowProportion As Double = -1.0
        Private _flowMultiplier As Double = -1.0
    End Class
End Namespace

Namespace ModelNetworks
    ''' <summary>
    ''' Ordered collection of simulation runners. It evaluates them in key order and passes each
    ''' one's end queues to the next.
    ''' </summary>
    Public Class ModelNetworkSet
        Default Public ReadOnly Property ModelNetworks(index As Integer) As ISimulationRunner
            Get
                Return _modelNetworks(index)
            End Get
        End Property

        ''' <summary>
        ''' Keys must run 1 to Count without gaps, because every loop indexes by that range.
        ''' </summary>
        Public Sub New(modelNetworksIn As Dictionary(Of Integer, ISimulationRunner))
            _modelNetworks = modelNetworksIn
        End Sub

        ''' <summary>
        ''' Sums each runner's value in key order. Queues are carried over just before each runner
        ''' computes, so runner k starts from the queue runner k-1 left in this same pass.
        ''' </summary>
        Public Function ComputeTotalFlow(value As Double, flag As Boolean) As Double
            Dim total = 0.0
            For index = 1 To _modelNetworks.Count
                CarryOverQueues(index)
                total += _modelNetworks(index).ComputeValue(value, flag)
            Next

            Return total
        End Function

        ''' <summary>
        ''' Only INetwork runners take part. The first is seeded from each stopline's input initial
        ''' queue and pcu factor. Each later one matches stoplines to the previous network by _id
        ''' and copies the end-of-timestep queue, but only when both sides are Cpdm approaches. If
        ''' the previous runner is not an INetwork, queues are left unchanged.
        ''' </summary>
        Private Sub CarryOverQueues(index As Integer)
            If TypeOf _modelNetworks(index) Is INetwork Then
                Dim network As INetwork = DirectCast(_modelNetworks(index), INetwork)
                If index = 1 Then
                    For Each stopline In network.InputData.stoplines
                        Dim modelStopline As IStopline = network.Stoplines(stopline)
                        If TypeOf modelStopline Is Cpdm.Stoplines.Approach Then
                            Dim approach As Cpdm.Stoplines.Approach = DirectCast(modelStopline, Cpdm.Stoplines.Approach)
                            approach.SetQueueState(New QueueState(approach.InputData._initialQueue, stopline.PcuFactor))
                        End If
                    Next
                Else
                    If TypeOf _modelNetworks(index - 1) Is INetwork Then
                        Dim previousNetwork As INetwork = DirectCast(_modelNetworks(index - 1), INetwork)
                        For Each stopline In network.InputData.stoplines
                            Dim previousStopline As CtmLink = previousNetwork.InputData.stoplinesByID(stopline._id)
                            Dim modelStopline As IStopline = network.Stoplines(stopline)
                            Dim previousModelStopline As IStopline = previousNetwork.Stoplines(previousStopline)
                            If TypeOf modelStopline Is Cpdm.Stoplines.Approach And TypeOf previousModelStopline Is Cpdm.Stoplines.Approach Then
                                Dim approach As Cpdm.Stoplines.Approach = DirectCast(modelStopline, Cpdm.Stoplines.Approach)
                                Dim previousApproach As Cpdm.Stoplines.Approach = DirectCast(previousModelStopline, Cpdm.Stoplines.Approach)
                                approach.SetQueueState(previousApproach.GetEndOfTimestepQueue())
                            End If
                        Next
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Calls Execute on every runner in key order.
        ''' </summary>
        Public Sub ResetAll()
            For index = 1 To _modelNetworks.Count
                _modelNetworks(index).Execute()
            Next
        End Sub

        ''' <summary>
        ''' After this the dictionary is gone, so the indexer and every loop here would throw.
        ''' </summary>
        Public Sub Dispose()
            For index = 1 To _modelNetworks.Count
                _modelNetworks(index).Dispose()
            Next
            _modelNetworks = Nothing
        End Sub

        Private _modelNetworks As Dictionary(Of Integer, ISimulationRunner)
    End Class
End Namespace

Namespace Aimsun.Session
    ''' <summary>
    ''' Exception carrying only a message, raised for model errors.
    ''' </summary>
    Friend Class ModelException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
