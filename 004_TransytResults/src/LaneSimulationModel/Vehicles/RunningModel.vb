' Defines the network layout that the lane simulation walks, along with the origin logic that
' feeds vehicles into it. SimulationStep stamps work with a trial number, a time and a time
' segment. Network holds the streams, OD locations, controllers and crossings, points each of them
' back at itself and indexes streams by name. An OdMatrixLocation picks one of its paths at
' random, weighted by that segment's flow, then chooses a starting lane and schedules both the
' vehicle's arrival and its own next generation, so generation keeps going by rescheduling itself.
' SignalApproach switches a lane or crossing between active and inactive and between blocked and
' unblocked, updating the lane queue's cycle statistics and logging animation events.
Imports Animation
Imports Control
Imports Cpdm.Units
Imports DelayCalculation
Imports Events
Imports LaneSimulation.Context
Imports LaneSimulation.Support
Imports LaneSimulationModel.Layout
Imports LaneSimulationModel.Vehicles


Namespace LaneSimulationModel.Vehicles
    ''' <summary>
    ''' An immutable stamp of trial, simulated time and time segment, passed through event handling.
    ''' </summary>
    Public Class SimulationStep

        ''' <summary>
        ''' Dynamic Run Number
        ''' </summary>
        Public ReadOnly Trial As Integer

        Public ReadOnly Time As Duration

        Public ReadOnly TimeSegment As Integer


        Public Sub New(runItems As SimulationContext, trialIn As Integer, timeIn As Duration)

            ' The segment is the whole number of segment lengths elapsed. With a 900 s
            ' segment length, a time of 1000 s falls in segment 1.
            Me.New(trialIn, timeIn, CInt(Math.Floor(timeIn.second / runItems.Options.timesegmentLength.second)))

        End Sub


        Public Sub New(trialIn As Integer, timeIn As Duration, timeSegmentIn As Integer)

            Trial = trialIn
            Time = timeIn
            TimeSegment = timeSegmentIn

        End Sub


        ''' <summary>
        ''' Always returns False.
        ''' </summary>
        Public Function ShouldStop() As Boolean

            Return False

        End Function

    End Class
End Namespace

Namespace LaneSimulationModel.Layout
    Public Class Network


        Private _trafficStreams As List(Of TrafficStream)

        Private _locations As List(Of OdMatrixLocation)

        Private _controllers As List(Of SignalsController)

        Private _crossings As List(Of Crossing)

        ''' <summary>
        ''' Each stream, controller, location and crossing is given a back reference to this
        ''' network. ToDictionary throws on duplicate or null stream names, so names must be unique.
        ''' </summary>
        Public Sub New(trafficStreamsIn As List(Of TrafficStream), locationsIn As List(Of OdMatrixLocation), controllerStreamsIn As List(Of SignalsController), crossingsIn As List(Of Crossing))

            Me._trafficStreams = trafficStreamsIn
            Me._locations = locationsIn
            Me._controllers = controllerStreamsIn
            Me._crossings = crossingsIn

            For Each stream In Me._trafficStreams
                stream.OwningNetwork = Me
            Next

            For Each controller_stream In Me._controllers
                controller_stream.OwningNetwork = Me
            Next

            For Each location In Me._locations
                location.ParentNetwork = Me
            Next

            For Each crossing In Me._crossings
                crossing.ParentNetwork = Me
            Next

            ' The lookup is built once, so streams added to the list later cannot be found by
            ' name.
            Me._streamLookup = Me._trafficStreams.ToDictionary(Function(ts) ts.Name)

        End Sub

        Public ReadOnly Property TrafficStreams() As List(Of TrafficStream)
            Get
                Return Me._trafficStreams

            End Get

        End Property


        Public ReadOnly Property ControllerStreams() As List(Of SignalsController)
            Get
                Return Me._controllers

            End Get

        End Property

        Public ReadOnly Property Locations() As List(Of OdMatrixLocation)
            Get
                Return Me._locations
            End Get
        End Property

        Public ReadOnly Property Crossings() As List(Of Crossing)
            Get
                Return Me._crossings
            End Get
        End Property

        Private _streamLookup As Dictionary(Of String, TrafficStream)

        ''' <summary>
        ''' As the default property, network(name) returns Nothing for an unknown name instead of
        ''' throwing.
        ''' </summary>
        Default Public ReadOnly Property TrafficStreamLookup(streamName As String) As TrafficStream
            Get
                If Me._streamLookup.ContainsKey(streamName) Then
                    Return Me._streamLookup(streamName)
                Else
                    Return Nothing
                End If
            End Get
        End Property

    End Class
End Namespace

Namespace LaneSimulationModel.Layout
    Public Class Crossing
        Inherits ItemWithSignals

        Public Name As String

        Public ParentNetwork As Network

    End Class
End Namespace


Namespace LaneSimulationModel.Layout
    Public MustInherit Class ItemWithSignals

        Private _signals As SignalApproach

        Public Property Signals() As SignalApproach
            Get
                Return Me._signals
            End Get
            Set(value As SignalApproach)
                Me._signals = value
            End Set
        End Property

    End Class
End Namespace


Namespace Control
    Public Class OdMatrixLocation

        Public Name As String

        Public MatrixName As String

        Public Paths As List(Of OdMatrixPath)

        Public Colour As System.Drawing.Color

        ''' <summary>
        ''' When False, GenerateVehicles returns at once and the location only receives vehicles
        ''' passed on through RouteIncomingVehicle.
        ''' </summary>
        Public GenerateTraffic As Boolean = True


        Public ParentNetwork As Network


        ''' <summary>
        ''' Counts the vehicles generated here. Counts 0, 10, 20 and so on produce marker vehicles.
        ''' </summary>
        Private _vehicleCount As Integer = 0

        Public Sub New()

            Me.Paths = New List(Of OdMatrixPath)

        End Sub


        ''' <summary>
        ''' Each call creates at most one vehicle and schedules the next call at that vehicle's
        ''' arrival time, so a chain of LocationEvents drives generation for the whole run.
        ''' </summary>
        Public Sub GenerateVehicles(runItems As SimulationContext, currentTime As SimulationStep, pcuTimeSegmentBegin As Boolean)


            If Me.GenerateTraffic = False Then Exit Sub

            'Sum the total arriving traffic for the current timeSegment
            Dim totalTraffic As VehicleFlowRate = Nothing

            For Each odPath In Me.Paths

                totalTraffic += odPath.Flows(currentTime.TimeSegment)

            Next

            ' Draws a point between 0 and the total flow in vehicles per hour.
            Dim countDownRandom = runItems.RandomSource.NextDoubleClosed * totalTraffic.hour

            Dim Count = 0.0

            Dim chosenOD As OdMatrixPath = Nothing

            For Each odPath In Me.Paths

                Dim count_increase As Double = odPath.Flows(currentTime.TimeSegment).hour

                ' Each path owns the interval (Count, Count + flow]. With flows of 100 and 300 and
                ' a draw of 0.5, the point is 200, which falls in (100, 400], so the second path
                ' is chosen. A path with zero flow has an empty interval and is never chosen.
                If countDownRandom > Count AndAlso countDownRandom <= Count + count_increase Then

                    chosenOD = odPath

                End If

                Count += count_increase

            Next


            'Add desired path to vehicle
            Dim path As New PathTraverser(chosenOD)

            'This path is not valid. Don't generate the vehicle!
            If Count = 0 Then Exit Sub


            Dim v As New Vehicle(Me._vehicleCount Mod 10 = 0, path)
            _vehicleCount += 1

            ' With uniform arrivals the gap is 1 / flow; for example, 1800 veh/h is 0.5 veh/s,
            ' which gives a 2 s gap. Otherwise the gap is sampled from an exponential distribution
            ' using the per-second flow.
            Dim arrivalDelay As Duration
            If runItems.Options.UniformArrivals Then
                arrivalDelay = New Duration(1 / totalTraffic.second, Kind.Seconds)
            Else
                arrivalDelay = New Duration(RandomVariates.SampleExponential(runItems.RandomSource, totalTraffic.second), Kind.Seconds)

                ' At the start of a segment the gap is scaled by a random fraction, so the first
                ' arrival does not wait a full gap.
                If pcuTimeSegmentBegin Then arrivalDelay = arrivalDelay * runItems.RandomSource.NextDoubleClosed()

            End If


            'Create the vehicle
            Dim firstStream As TrafficStream = chosenOD.Streams.FirstOrDefault

            If firstStream Is Nothing Then

                Throw New SimulationException(String.Format(Localisation.Translator.Translate("Cannot find any traffic streams for vehicles entering the network at Location {0}."), Me.Name))

            End If


            ' The lane is chosen now, at generation time. Nothing means no lane of the first
            ' stream could take the vehicle, which is reported as an error.
            Dim startingLane As Lane = DownstreamLaneSelector.SelectDownstreamLane(runItems.RandomSource, v, firstStream.Lanes, currentTime, runItems)


            If startingLane Is Nothing Then

                Throw New SimulationException(String.Format(Localisation.Translator.Translate("Some vehicles are unable to enter the network.{0}{0}Location: {1}{0}Desired Traffic Sream: {2}{0}Path: {4}{0}Time: {3:0.00} minutes{0}{0}This may occur if the demand is too high or if the network locks up."), vbNewLine, Me.Name, firstStream.Name, currentTime.Time.minute, path.Path.Name))

            End If

            ' The vehicle arrival and the location's next generation share one time, so arrivals
            ' form a chain of gaps.
            runItems.Results.AddEvent(New VehicleEvent(currentTime.Time + arrivalDelay, StateE.arrive, startingLane, v))

            runItems.Results.AddEvent(New LocationEvent(currentTime.Time + arrivalDelay, StateA.generateVehicles, Me))

        End Sub

        ''' <summary>
        ''' Hands a vehicle arriving from an upstream OD matrix a new path from this location, using
        ''' the same flow-weighted draw as GenerateVehicles. The chosen lane is returned without
        ''' scheduling any event.
        ''' </summary>
        Public Function RouteIncomingVehicle(runItems As SimulationContext, vehicle As Vehicle, currentTime As SimulationStep) As Lane


            If Me.GenerateTraffic Then
                Throw New WindowException("Vehicle is being fed to OD location but location has GenerateTraffic=true")
            End If


            'TRAFFIC ASSIGNMENT INTERFACE:

            'If there are no paths at all then the vehicle cannot be routed.
            If Me.Paths.Count = 0 Then
                Throw New SimulationException(String.Format("At time {2:0.00} minutes, vehicles from an upstream OD matrix that enter OD matrix {0} at location {1} do not have any valid paths in OD matrix {0}.", Me.MatrixName, Me.Name, currentTime.Time.minute))
            End If

            'Select OD path at random proportional to arriving traffic for current timeSegment
            Dim totalTraffic As VehicleFlowRate = Nothing

            For Each c In Me.Paths

                totalTraffic += c.Flows(currentTime.TimeSegment)

            Next

            Dim countDownRandom = runItems.RandomSource.NextDoubleClosed() * totalTraffic.hour


            Dim factor = 0.0

            Dim OD_Path As OdMatrixPath = Nothing

            For Each c In Me.Paths

                Dim factor_increase = c.Flows(currentTime.TimeSegment).hour

                If countDownRandom > factor AndAlso countDownRandom <= factor + factor_increase Then

                    OD_Path = c

                End If

                factor += factor_increase

            Next

            ' When every path has zero flow, the first path is used so the vehicle can still be
            ' routed.
            If factor = 0 Then
                OD_Path = Me.Paths.First
            End If

            Dim firstStream As TrafficStream = OD_Path.Streams.First


            ' Must run before the traverser is replaced, because it reads the old current stream.
            ' The new traverser starts at position -1, so DesiredMovement returns this movement
            ' until Advance is called.
            vehicle.PreviousMovement = vehicle.Traverser.CurrentStream.Movements.First
            vehicle.Traverser = New PathTraverser(OD_Path)

            Dim newLane As Lane = DownstreamLaneSelector.SelectDownstreamLane(runItems.RandomSource, vehicle, firstStream.Lanes, currentTime, runItems)

            Return newLane

        End Function

    End Class
End Namespace


Namespace Control
    Public Class OdMatrixPath
        Public Name As String

        Public Flows() As VehicleFlowRate

        Public Streams As List(Of TrafficStream)

        Public StartLocation As OdMatrixLocation
        Public EndLocation As OdMatrixLocation

        Public Label As String

        Public Sub New()

            Me.Streams = New List(Of TrafficStream)

        End Sub


        ''' <summary>
        ''' Linear search using Equals. Returns the first matching index, or -1 if the stream is not
        ''' found.
        ''' </summary>
        Public Function IndexOfStream(stream As TrafficStream) As Integer

            For i As Integer = 0 To Me.Streams.Count - 1

                If stream.Equals(Me.Streams(i)) Then Return i

            Next

            Return -1

        End Function

        ''' <summary>
        ''' Returns the stream after the first occurrence of the given stream that is not last in
        ''' the path. Returns Nothing if the stream is missing or only appears at the end.
        ''' </summary>
        Public Function NextStreamAfter(stream As TrafficStream) As TrafficStream
            For i As Integer = 0 To Me.Streams.Count - 1

                If stream.Equals(Me.Streams(i)) Then

                    If i < Me.Streams.Count - 1 Then Return Me.Streams(i + 1)

                End If

            Next

            Return Nothing
        End Function

    End Class
End Namespace

Namespace Control
    ''' <summary>
    ''' Position -1 means the vehicle has not entered the path yet. At that position CurrentStream
    ''' throws, and NextStream gives the first stream.
    ''' </summary>
    Public Class PathTraverser

        Public Path As OdMatrixPath

        Public _position As Integer

        Public Sub New(pathIn As OdMatrixPath)

            Me.Path = pathIn
            _position = -1

        End Sub

        Public ReadOnly Property CurrentStream() As TrafficStream

            Get

                Return Path.Streams(_position)

            End Get

        End Property

        Public ReadOnly Property NextStream() As TrafficStream

            Get

                ' For a path of three streams, position 1 gives the third stream and position 2
                ' gives Nothing.
                If _position < Path.Streams.Count - 1 Then
                    Return Path.Streams(_position + 1)
                Else
                    Return Nothing
                End If

            End Get

        End Property

        Public Sub Advance()

            _position += 1

        End Sub

    End Class
End Namespace


Namespace Control
    Public Class SignalApproach

        ''' <summary>
        ''' Distance from the start of the lane to the start of the signal area
        ''' </summary>
        ''' <remarks></remarks>
        Public StartDisplacement As Double
        ''' <summary>
        ''' Distance from the start of the lane to the stop line, which indicates the end of the signal area.
        ''' </summary>
        ''' <remarks></remarks>
        Public EndDisplacement As Double

        ''' <summary>
        ''' The item to which the signals apply
        ''' </summary>
        Public SignalisedItem As ItemWithSignals

        ''' <summary>
        ''' The signal ID (a.k.a. stage, phase group, stream group etc.)
        ''' </summary>
        Public PhaseId As String

        ''' <summary>
        ''' The SignalsController to which these signals belong to.
        ''' </summary>
        Public Controller As SignalsController


        ''' <summary>
        ''' Active and blocked are independent flags, and both are logged with each animation event.
        ''' </summary>
        Public IsActive As Boolean = False

        Private _isBlocked As Boolean = False

        Public Sub New(startDisplacementIn As Double, endDisplacementIn As Double, signalisedItemIn As ItemWithSignals, phaseIDin As String)

            StartDisplacement = startDisplacementIn

            EndDisplacement = endDisplacementIn

            SignalisedItem = signalisedItemIn

            PhaseId = phaseIDin

            IsActive = False

            _isBlocked = False
        End Sub


        Public Function IsBlocked(currentTime As SimulationStep, runItems As SimulationContext) As Boolean

            Return Me._isBlocked

        End Function


        ''' <summary>
        ''' Any non-null movement gets the same 1800 PCU per hour, and a null movement gets zero.
        ''' </summary>
        Public Function GetUnitFlow(movement As TrafficStreamPair) As FrameworkModelUnits.Flow.UnitFlowPCU

            If movement Is Nothing Then

                Return FrameworkModelUnits.Flow.UnitFlowPCU.Zero

            Else
                'FIXED SATURATION FLOW UNTIL FURTHER DEVELOPMENT

                Return New FrameworkModelUnits.Flow.UnitFlowPCU(1800, Kind.Hours)

            End If

        End Function


        ''' <summary>
        ''' For lanes, the end-of-red snapshot is taken before the flag changes. The controller then
        ''' applies stage signals with this approach already active.
        ''' </summary>
        Public Sub Activate(runItems As SimulationContext, currentTime As SimulationStep)
            Dim itemAsLane As Lane = TryCast(Me.SignalisedItem, Lane)

            If itemAsLane IsNot Nothing Then

                itemAsLane.Queue.RecordEndOfRed()

            End If

            Me.IsActive = True
            DisplaySignal(runItems, currentTime)
            Me.Controller.ApplyStageSignals(runItems, currentTime)

        End Sub


        ''' <summary>
        ''' Records no queue statistics, unlike Activate.
        ''' </summary>
        Public Sub Deactivate(runItems As SimulationContext, currentTime As SimulationStep)
            Me.IsActive = False
            DisplaySignal(runItems, currentTime)
            Me.Controller.ApplyStageSignals(runItems, currentTime)
        End Sub


        ''' <summary>
        ''' For lanes, queues a ready signalsGoGreen event at the current time with no vehicle and
        ''' refreshes the give-way controller. Crossings only get the flag change and the log entry.
        ''' </summary>
        Public Sub Block(runItems As SimulationContext, currentTime As SimulationStep)


            Me._isBlocked = True

            Dim itemAsLane As Lane = TryCast(Me.SignalisedItem, Lane)

            If itemAsLane IsNot Nothing Then
                runItems.Results.AddReadyEvent(New VehicleEvent(currentTime.Time, StateE.signalsGoGreen, itemAsLane, Nothing))

                GiveWayUtilities.UpdateGiveWayController(runItems, currentTime, Me)

            End If

            DisplaySignal(runItems, currentTime)

        End Sub

        ''' <summary>
        ''' For lanes, this refreshes give-way, closes the queue's cycle through RecordEndOfGreen
        ''' and logs the change. It then adds one to the delay count of each queued vehicle that
        ''' already has an entry. Crossings are only logged.
        ''' </summary>
        Public Sub Unblock(runItems As SimulationContext, currentTime As SimulationStep)


            Me._isBlocked = False

            Dim itemAsLane As Lane = TryCast(Me.SignalisedItem, Lane)

            If itemAsLane IsNot Nothing Then

                GiveWayUtilities.UpdateGiveWayController(runItems, currentTime, Me)

                itemAsLane.Queue.RecordEndOfGreen(runItems, currentTime)

                DisplaySignal(runItems, currentTime)

                For Each queuedVehicle As Vehicle In itemAsLane.Queue

                    ' Vehicles without an existing entry are skipped rather than added.
                    If itemAsLane._vehicleDelays.ContainsKey(queuedVehicle) Then
                        itemAsLane._vehicleDelays(queuedVehicle) += 1
                    End If

                Next

            Else

                DisplaySignal(runItems, currentTime)

            End If

        End Sub

        Public Overrides Function ToString() As String

            Return Me.SignalisedItem.ToString

        End Function

        ''' <summary>
        ''' Logs only when an animation log is present. Lane events carry the stream name, lane id
        ''' and queue; crossing events carry only the crossing name. Items that are neither a lane
        ''' nor a crossing are not logged.
        ''' </summary>
        Private Sub DisplaySignal(runItems As SimulationContext, currentTime As SimulationStep)

            If runItems.CurrentAnimationLog IsNot Nothing Then

                Dim asLane As Lane = TryCast(Me.SignalisedItem, Lane)

                If asLane IsNot Nothing Then

                    runItems.CurrentAnimationLog.Add(New GreenEvent(currentTime.Time, asLane.ParentStream.Name, asLane.Id, "", Me.IsActive, Me._isBlocked, asLane.Queue))

                End If

                Dim asCrossing As Crossing = TryCast(Me.SignalisedItem, Crossing)

                If asCrossing IsNot Nothing Then

                    runItems.CurrentAnimationLog.Add(New GreenEvent(currentTime.Time, "", "", asCrossing.Name, Me.IsActive, Me._isBlocked, Nothing))

                End If

            End If

        End Sub

    End Class
End Namespace
