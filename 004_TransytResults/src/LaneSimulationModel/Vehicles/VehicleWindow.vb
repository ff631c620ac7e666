Imports FrameworkModelUnits.Flow
Imports Cpdm.Units
Imports MeasureModel
Imports Events
Imports Control
Imports LaneSimulation.Context

Namespace LaneSimulationModel.Vehicles

    ''' <summary>
    ''' Holds the flow window of a lane: the paths through it, the state of each path and the capacity of each movement.
    ''' </summary>
    Friend Class VehicleWindow
        Implements IFlowSource

#Region "Events"
        ''' <summary>
        '''     Records of actions to enable tracing of window queries being used.
        ''' </summary>
        Public Event FlowChanged As IFlowSource.FlowChangedHandler Implements IFlowSource.FlowChanged

        Public Event UpstreamFlowPaused As IFlowSource.UpstreamPausedHandler Implements IFlowSource.UpstreamFlowPaused

        Public Event UpstreamFlowUnpaused As IFlowSource.UpstreamUnpausedHandler Implements IFlowSource.UpstreamFlowUnpaused

#End Region 'Events


#Region "Properties"
        Public ReadOnly Property Lane As LaneSimulationModel.Layout.Lane Implements IFlowSource.Lane

        Private ReadOnly strName As String
        Private ReadOnly windowSize As Duration = Nothing
        Private windowPaused As Boolean = False
        Private ReadOnly paths As ICollection(Of OdMatrixPath)
        Private ReadOnly Pauses As Dictionary(Of OdMatrixPath, PathState)
        Private ReadOnly pathsByMovement As Dictionary(Of TrafficStreamPair, List(Of OdMatrixPath))
        Private ReadOnly movementCapacities As Dictionary(Of TrafficStreamPair, UnitFlowPCU)
        Private ReadOnly movementByPath As Dictionary(Of OdMatrixPath, TrafficStreamPair)


        Public ReadOnly Property Paused As Boolean Implements IFlowSource.Paused
            Get
                Return windowPaused
            End Get
        End Property

        Public ReadOnly Property Paused(ByVal movement As TrafficStreamPair) As Boolean
            Get
                ' A movement with no entry in the window is reported as not paused.
                If Not Me.pathsByMovement.ContainsKey(movement) Then Return False
                ' The movement counts as paused only when every one of its paths is paused; a
                ' movement with an empty path list counts as paused.
                Dim flag As Boolean = True

                For Each path As OdMatrixPath In Me.pathsByMovement(movement)
                    If Not Me.Pauses(path).IsPaused Then flag = False
                Next
                Return (flag)

            End Get
        End Property

        Public ReadOnly Property Flow(ByVal movement As TrafficStreamPair, Optional ByVal simulationStep As SimulationStep = Nothing) As FlowRate Implements IFlowSource.Flow
            Get
                Return FlowInternal(movement, simulationStep, FlowSelection.Adjusted)
            End Get
        End Property

        ''' <summary>
        ''' Adds up the path flows of the movement and caps the total at the movement capacity. With
        ''' paths at 300 and 500 pcu/h and a capacity of 600, Raw gives 800 and Adjusted gives 600.
        ''' </summary>
        Public ReadOnly Property FlowInternal(ByVal movement As TrafficStreamPair, Optional ByVal simulationStep As SimulationStep = Nothing, Optional ByVal selection As FlowSelection = FlowSelection.Adjusted) As FlowRate
            Get
                Dim result As FlowRate
                If Not pathsByMovement.ContainsKey(movement) Then
                    result = FlowRate.Zero
                Else
                    Dim rawFlow As FlowRate = FlowRate.Zero
                    Dim adjustedFlow As FlowRate = FlowRate.Zero
                    Dim allPaused As Boolean = True
                    ' Every movement in pathsByMovement must also have been passed in movementsIn,
                    ' or this lookup throws.
                    Dim capacity As UnitFlowPCU = movementCapacities(movement)
                    Dim pathFlow As Tuple(Of FlowRate, Boolean)

                    ' The selection is passed down, so Raw leaves each path flow uncapped as well.
                    For Each path As OdMatrixPath In pathsByMovement(movement)
                        pathFlow = GetPathFlow(path, capacity, simulationStep, selection)
                        rawFlow = FlowRate.Add(rawFlow, pathFlow.Item1)
                        If Not pathFlow.Item2 Then allPaused = False
                    Next

                    ' Paths with no elapsed time report themselves as not paused, so one such path
                    ' keeps the capacity.
                    If allPaused Then capacity = UnitFlowPCU.Zero

                    ' With an empty path list the adjusted flow stays zero.
                    If pathsByMovement(movement).Count > 0 Then
                        If UnitFlowPCU.IsGreaterThan(rawFlow.pcu, capacity) Then
                            adjustedFlow = New FlowRate(capacity, rawFlow.PcuFactor)
                        Else
                            adjustedFlow = rawFlow
                        End If
                    End If

                    Select Case selection
                        Case FlowSelection.Raw
                            result = rawFlow
                        Case FlowSelection.Capped
                            result = New FlowRate(capacity, rawFlow.PcuFactor)
                        Case FlowSelection.Adjusted
                            result = adjustedFlow
                    End Select
                End If
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Uses the adjusted flow and passes no step, so the stored elapsed times are used
        ''' unchanged.
        ''' </summary>
        Public ReadOnly Property TotalFlow As FlowRate Implements IFlowSource.TotalFlow
            Get
                Dim total As FlowRate = FlowRate.Zero
                For Each movement As TrafficStreamPair In pathsByMovement.Keys
                    total = FlowRate.Add(total, Flow(movement, Nothing))
                Next
                Return total
            End Get
        End Property
#End Region 'Properties

#Region "Constructors"
        ''' <summary>
        ''' Dictionary.Add throws if a path is listed under two movements or a movement appears
        ''' twice in movementsIn.
        ''' </summary>
        Public Sub New(ByVal movementsIn As ICollection(Of TrafficStreamPair), ByVal optionsIn As SimulationOptions, ByVal windowSizeIn As Duration, ByVal nameIn As String, ByVal laneIn As LaneSimulationModel.Layout.Lane, ByVal pathsIn As ICollection(Of OdMatrixPath), ByVal pathsByMovementIn As Dictionary(Of TrafficStreamPair, List(Of OdMatrixPath)))

            Me.windowSize = windowSizeIn
            Me.strName = nameIn

            Me.Lane = laneIn
            Me.Pauses = New Dictionary(Of OdMatrixPath, PathState)

            Me.paths = pathsIn
            Me.pathsByMovement = pathsByMovementIn

            Me.movementByPath = New Dictionary(Of OdMatrixPath, TrafficStreamPair)
            For Each m In pathsByMovementIn
                For Each p In m.Value
                    Pauses.Add(p, New PathState())
                    movementByPath.Add(p, m.Key)
                Next
            Next

            Me.movementCapacities = New Dictionary(Of TrafficStreamPair, UnitFlowPCU)
            For Each ms1 In movementsIn
                ' Every movement starts with the same default capacity until SetMovementFlow or
                ' SetPathFlow replaces it.
                movementCapacities.Add(ms1, New UnitFlowPCU(9999, Kind.Hours))
            Next
        End Sub
#End Region 'Constructors

#Region "Methods"
        ''' <summary>
        ''' Works out the flow on one path of the window, optionally updating its elapsed time first.
        ''' </summary>
        ''' <returns>The flow and whether the path is paused.</returns>
        Private Function GetPathFlow(ByVal path As OdMatrixPath, ByVal capacity As UnitFlowPCU, Optional ByVal simulationStep As SimulationStep = Nothing, Optional ByVal selection As FlowSelection = FlowSelection.Adjusted) As Tuple(Of FlowRate, Boolean)
            Dim result As Tuple(Of FlowRate, Boolean)
            Dim state As PathState = Pauses(path)
            ' Only with a step is the elapsed time recomputed and stored; without one the last
            ' stored value is used.
            If simulationStep IsNot Nothing Then
                simulationStep.ShouldStop()
                Pauses(path).Elapsed = GetElapsed(simulationStep, Pauses(path).StartTime)
            End If
            Dim elapsed As Duration = Pauses(path).Elapsed
            ' A path with no elapsed time, such as one just restarted by RemovePath, returns its
            ' stored paused flow.
            If Duration.IsAtMost(elapsed, Duration.Zero) Then
                result = New Tuple(Of FlowRate, Boolean)(state.PausedFlow, False)
            Else
                ' The elapsed time never exceeds windowSize, because GetElapsed caps it.
                Dim rawFlow As FlowRate = QueueState.ToFlow(state.Queue, elapsed)
                Dim isPaused As Boolean = False
                ' A paused path has zero capacity, so its adjusted and capped flows are zero.
                If state.IsPaused Then
                    capacity = UnitFlowPCU.Zero
                    isPaused = True
                End If
                Dim adjustedFlow As FlowRate
                If UnitFlowPCU.IsAtMost(rawFlow.pcu, capacity) Then
                    adjustedFlow = rawFlow
                Else
                    adjustedFlow = New FlowRate(capacity, rawFlow.PcuFactor)
                End If
                Select Case selection
                    Case FlowSelection.Raw
                        result = New Tuple(Of FlowRate, Boolean)(rawFlow, isPaused)
                    Case FlowSelection.Capped
                        result = New Tuple(Of FlowRate, Boolean)(New FlowRate(capacity, rawFlow.PcuFactor), isPaused)
                    Case FlowSelection.Adjusted
                        result = New Tuple(Of FlowRate, Boolean)(adjustedFlow, isPaused)
                    Case Else
                        Throw New Exception("whichFlow not specified")
                End Select
            End If
            Return result
        End Function

        ''' <summary>
        ''' Freezes the window: stores the current flow of each path and marks every path as paused.
        ''' </summary>
        ''' <param name="sender">The parent simulation model that produced this event</param>
        ''' <param name="simulationStep">The current step of the lane simulation model</param>
        Public Sub Unpause(ByVal sender As SimulationContext, ByVal simulationStep As SimulationStep) Implements IFlowSource.Unpause

            'As the flow window is adjusted to match the current movement, store its current value here.
            If Me.windowPaused Then Exit Sub 'Already paused, do nothing

            ' The flow must be stored before AddPath marks the path paused, because after that the
            ' path's capacity is zero and its adjusted flow would read as zero.
            For Each p In Pauses.Keys
                Pauses(p).PausedFlow = GetPathFlow(p, movementCapacities(movementByPath(p)), Nothing, FlowSelection.Adjusted).Item1
                AddPath(simulationStep, p)
            Next

            ' The flag is set before the events are raised, so handlers already see the window as
            ' paused.
            Me.windowPaused = True
            RaiseEvent FlowChanged(sender, simulationStep, "Pausing Window on " & Lane.ToString)
            RaiseEvent UpstreamFlowPaused(sender, simulationStep, paths)
        End Sub


        Public Sub AddPath(ByVal simulationStep As SimulationStep, ByVal path As OdMatrixPath) Implements IFlowSource.AddPath
            ' Paths that do not belong to this window are ignored.
            If Me.Pauses.ContainsKey(path) Then Pauses(path).IsPaused = True
        End Sub

        ''' <summary>
        ''' Releases the window: every path is restarted from the current time.
        ''' </summary>
        ''' <param name="sender">The parent simulation model that produced this event</param>
        ''' <param name="simulationStep">The current step of the lane simulation model</param>
        Public Sub Pause(ByVal sender As SimulationContext, ByVal simulationStep As SimulationStep) Implements IFlowSource.Pause
            ' Does nothing unless the window is currently paused.
            If Not Me.windowPaused Then Exit Sub
            For Each p In Pauses.Keys
                RemovePath(simulationStep, p)
            Next
            Me.windowPaused = False

            RaiseEvent FlowChanged(sender, simulationStep, "*** UnPausing Window on " & Lane.ToString)
            RaiseEvent UpstreamFlowUnpaused(sender, simulationStep, paths)
        End Sub


        ''' <summary>
        ''' Releases one path in the window and restarts it from the current time
        ''' </summary>
        ''' <param name="simulationStep">The current step of the lane simulation model</param>
        ''' <param name="path">The path being released in this window</param>
        Public Sub RemovePath(ByVal simulationStep As SimulationStep, ByVal path As OdMatrixPath) Implements IFlowSource.RemovePath
            If Me.Pauses.ContainsKey(path) Then
                Pauses(path).IsPaused = False
                ' simulationStep must not be Nothing here. After this the elapsed time is zero, so
                ' the path reports its stored paused flow until time moves on.
                Pauses(path).StartTime = simulationStep.Time
                Pauses(path).Elapsed = GetElapsed(simulationStep, Pauses(path).StartTime)
                Pauses(path).Queue = QueueState.Zero
            End If
        End Sub

        ''' <summary>
        ''' Elapsed time is capped above at windowSize but not below, so a step earlier than the
        ''' start gives a negative value. With the start at 100 s, the step at 250 s and a 120 s
        ''' window, the result is 120 s.
        ''' </summary>
        Private Function GetElapsed(ByVal simulationStep As SimulationStep, ByVal startTime As Duration) As Duration
            'progress of simulator through timeline minus start of window
            Dim progress = Duration.Subtract(simulationStep.Time, startTime)
            'The end is the minimum of the progress through the window and the window length
            If Duration.IsGreaterThan(progress, windowSize) Then
                Return windowSize
            End If
            Return progress
        End Function


        ''' <summary>
        ''' Adds a vehicle to the window and schedules its removal at the end of the window
        ''' </summary>
        ''' <param name="sender">The parent simulation model that produced this event</param>
        ''' <param name="simulationStep">The current step of the lane simulation model</param>
        ''' <param name="vehicle">The vehicle to be added to the window.</param>
        Public Sub ApplyDelay(ByVal sender As SimulationContext, ByVal simulationStep As SimulationStep, ByVal vehicle As Vehicle) Implements IFlowSource.ApplyDelay
            ' A vehicle on a path outside this window is an error, not something to ignore.
            If Not Pauses.ContainsKey(vehicle.Traverser.Path) Then
                Throw (New WindowException("Attempt to add vehicle making invalid movement for this window."))
            End If
            Dim pause = Pauses(vehicle.Traverser.Path)

            'Don't amend paused flows as they are frozen.
            If pause.IsPaused Then Return

            ' The elapsed time is brought up to date before the queue changes, so later reads
            ' without a step stay current.
            pause.Elapsed = GetElapsed(simulationStep, pause.StartTime)

            Dim req = New VehicleRequest(vehicle.Id, vehicle.DesiredMovement, vehicle.QueueLength, simulationStep.Time, vehicle.Traverser.Path)

            Dim unitWindow As Fraction = New Fraction(1)
            ' Each vehicle adds its pcu value with a unit fraction; ApplyQueue later takes off the
            ' same amount.
            Dim windowValue = New QueueState(unitWindow, req.PcuValue.value)

            'Add the pcu value of the vehicle to the window's value
            pause.Queue = QueueState.Add(pause.Queue, windowValue)

            Dim ev As RemoveFromWindowEvent
            ' The removal is scheduled one window length later. A vehicle added at 300 s with a 60
            ' s window is removed at 360 s.
            ev = New RemoveFromWindowEvent(simulationStep.Time, Duration.Add(simulationStep.Time, windowSize), Me, req)
            sender.Results.AddEvent(ev)

            RaiseEvent FlowChanged(sender, simulationStep, "AddVehicletoCurrentWindow on " & req.Movement.ToString)

        End Sub

        Public Sub ApplyQueue(ByVal sender As SimulationContext, ByVal simulationStep As SimulationStep, ByVal requestIn As RemoveFromWindowEvent) Implements IFlowSource.ApplyQueue
            If Not Pauses.ContainsKey(requestIn._vehicle.Path) Then
                Throw New WindowException("Attempt to add vehicle making invalid movement for this window.")
            End If
            Dim pause = Pauses(requestIn._vehicle.Path)

            'Don't amend paused flows as they are frozen.
            If pause.IsPaused Then Return

            ' Removals of vehicles added before the path's current start time leave the queue unchanged.
            ' RemovePath empties the queue when it moves the start time.
            If Duration.IsBefore(requestIn._timeOfGeneration, pause.StartTime) Then Exit Sub

            Dim unitWindow As Fraction = New Fraction(1)
            Dim windowValue = New QueueState(unitWindow, requestIn._vehicle.PcuValue.value)

            'Remove the pcu value of the vehicle from the window's value
            pause.Queue = QueueState.Subtract(pause.Queue, windowValue)

            RaiseEvent FlowChanged(sender, simulationStep, "RemoveVehicleFromWindow on " & requestIn._vehicle.Movement.ToString)

        End Sub

        Public Sub SetMovementFlow(ByVal flowInput As UnitFlowPCU, ByVal movementIn As TrafficStreamPair)
            ' Only movements that have paths in this window can be given a capacity.
            If Not pathsByMovement.ContainsKey(movementIn) Then
                Throw (New WindowException("Attempt to update flow for non-existent movement."))
            End If

            movementCapacities(movementIn) = flowInput
        End Sub

        Public Sub SetPathFlow(ByVal flowInput As UnitFlowPCU, ByVal pathIn As OdMatrixPath)

            If Not paths.Contains(pathIn) Then
                Throw (New WindowException("Attempt to update flow for non-existent path."))
            End If

            ' Capacity is held per movement, so this changes it for every path on the same
            ' movement.
            movementCapacities(Me.movementByPath(pathIn)) = flowInput
        End Sub

        Public Overrides Function ToString() As String
            Return "Vehicle Window: " & Me.strName
        End Function
#End Region 'Methods

#Region "Nested types"
        ''' <summary>
        ''' State of one path: when its current run began, how much of the window has elapsed, the
        ''' pcu queued, and the flow frozen when the window paused.
        ''' </summary>
        Private Class PathState
            Public IsPaused As Boolean = False
            Public StartTime As Duration = Duration.Zero
            Public Elapsed As Duration = Duration.Zero
            Public Capacity As UnitFlowPCU = New UnitFlowPCU(9999, Kind.Hours)
            Public Queue As QueueState = QueueState.Zero
            Public PausedFlow As FlowRate = FlowRate.Zero
        End Class
#End Region 'Nested types

#Region "Enumerations"
        ''' <summary>
        ''' Raw is the uncapped flow, Capped is the capacity itself, and Adjusted is the raw flow
        ''' limited to the capacity.
        ''' </summary>
        Public Enum FlowSelection
            Raw
            Capped
            Adjusted
        End Enum
#End Region 'Enumerations

    End Class

End Namespace
