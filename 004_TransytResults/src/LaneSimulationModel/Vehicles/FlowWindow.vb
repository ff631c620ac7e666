' Measures each movement's flow on a lane as a sliding window over recent arrivals. ApplyDelay
' adds the arriving vehicle's PCU value divided by the window size to the flow of its movement,
' and it schedules a RemoveFromWindowEvent one window later through context.Results. When that
' event is applied, ApplyQueue subtracts the same amount, so each vehicle counts toward the flow
' for one window length. Both methods raise FlowChanged and the interface's FlowChanged event
' after each change. Pausing and path changes do nothing here, and Paused is always False.
Imports Control
Imports Cpdm.Units
Imports Events
Imports LaneSimulation.Context
Imports MeasureModel

Namespace LaneSimulationModel.Vehicles
    Public Class FlowWindow
        Implements IFlowSource

        Public ReadOnly Property Lane As LaneSimulationModel.Layout.Lane Implements IFlowSource.Lane
            Get
                Return _lane
            End Get
        End Property

        ''' <summary>
        ''' currentTime is ignored, and the value is the running window total. A movement that was
        ''' not passed to the constructor makes the dictionary lookup throw KeyNotFoundException.
        ''' </summary>
        Default Public ReadOnly Property Flow(ByVal movement As TrafficStreamPair, Optional ByVal currentTime As SimulationStep = Nothing) As FlowRate Implements IFlowSource.Flow
            Get
                Return _flows.Item(movement)
            End Get
        End Property

        Public ReadOnly Property TotalFlow() As FlowRate Implements IFlowSource.TotalFlow
            Get
                ' Sums the current flows of all movements this window was built with.
                Dim scalar As FlowRate = FlowRate.Zero
                For Each movement As TrafficStreamPair In _flows.Keys
                    scalar = scalar + Flow(movement)
                Next
                Return scalar
            End Get
        End Property

        Private _windowSize As Duration = New Duration()
        Private _flows As Dictionary(Of TrafficStreamPair, FlowRate) = New Dictionary(Of TrafficStreamPair, FlowRate)()
        Private _name As String
        Public Event FlowChanged As FlowChangedHandler
        Private Event IFlowSource_FlowChanged As IFlowSource.FlowChangedHandler Implements IFlowSource.FlowChanged
        Private _lane As LaneSimulationModel.Layout.Lane
        ''' <summary>
        ''' Removal events scheduled by ApplyDelay and not yet applied through ApplyQueue.
        ''' </summary>
        Private _pendingRemovals As List(Of RemoveFromWindowEvent) = New List(Of RemoveFromWindowEvent)()

        Public ReadOnly Property Paused As Boolean Implements IFlowSource.Paused
            Get
                Return False
            End Get
        End Property

        Public Event UpstreamFlowPaused As IFlowSource.UpstreamPausedHandler Implements IFlowSource.UpstreamFlowPaused
        Public Event UpstreamFlowUnpaused As IFlowSource.UpstreamUnpausedHandler Implements IFlowSource.UpstreamFlowUnpaused

        Public Sub New(movementsIn As ICollection(Of TrafficStreamPair), optionsIn As SimulationOptions, windowSizeIn As Duration, nameIn As String, laneIn As LaneSimulationModel.Layout.Lane)
            _windowSize = windowSizeIn
            _name = nameIn
            _lane = laneIn

            ' Each movement starts at zero flow, and a duplicate movement in movementsIn makes
            ' Dictionary.Add throw.
            _flows = New Dictionary(Of TrafficStreamPair, FlowRate)
            For Each movement In movementsIn
                _flows.Add(movement, FlowRate.Zero)
            Next
        End Sub

        Public Sub ApplyDelay(ByVal context As SimulationContext, ByVal currentTime As SimulationStep, ByVal arrivingVehicle As Vehicle) Implements IFlowSource.ApplyDelay
            Dim request As New VehicleRequest(arrivingVehicle.Id, arrivingVehicle.DesiredMovement, arrivingVehicle.QueueLength, currentTime.Time, arrivingVehicle.Traverser.Path)
            ' The share is the PCU value spread over the window; for example, a 1.5 PCU vehicle
            ' with a 300 s window adds 1.5 / 300 = 0.005 PCU per second.
            Dim vehicleFlow As FlowRate = New QueueState(New Fraction(1.0), request.PcuValue.value) / _windowSize
            ' The desired movement must be one given to the constructor, or the lookup throws.
            _flows(arrivingVehicle.DesiredMovement) += vehicleFlow

            ' The removal falls due at currentTime plus the window size and carries the same
            ' request, so ApplyQueue can undo exactly this addition.
            Dim removal As New RemoveFromWindowEvent(currentTime.Time, currentTime.Time + _windowSize, Me, request)

            context.Results.AddEvent(removal)

            _pendingRemovals.Add(removal)
            ' Both events are raised with an empty reason, so listeners on the class and listeners
            ' through IFlowSource are both told of the change.
            RaiseEvent FlowChanged(context, currentTime, "")
            RaiseEvent IFlowSource_FlowChanged(context, currentTime, "")
        End Sub

        Public Sub ApplyQueue(ByVal context As SimulationContext, ByVal currentTime As SimulationStep, ByVal removal As RemoveFromWindowEvent) Implements IFlowSource.ApplyQueue
            ' Recomputes the amount from the request held by the removal, so it matches what
            ' ApplyDelay added for that vehicle.
            Dim vehicleFlow As FlowRate = New QueueState(New Fraction(1.0), removal._vehicle.PcuValue.value) / _windowSize
            _flows(removal._vehicle.Movement) -= vehicleFlow
            ' List.Remove simply returns False if this removal was not pending.
            _pendingRemovals.Remove(removal)
            RaiseEvent FlowChanged(context, currentTime, "")
            RaiseEvent IFlowSource_FlowChanged(context, currentTime, "")
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("Vehicle Window: {0}", _name)
        End Function

        Private Class DepartureRecord
            Public ReadOnly ExpectedDepartTime As Duration
            Public ReadOnly HeldVehicle As VehicleRequest
            Public Sub New(ByVal expectedDepartTimeIn As Duration, vehicleIn As VehicleRequest)
                ExpectedDepartTime = expectedDepartTimeIn
                HeldVehicle = vehicleIn
            End Sub
        End Class

        Public Sub Pause(runItems As SimulationContext, currentTime As SimulationStep) Implements IFlowSource.Pause
        End Sub

        Public Sub Unpause(runItems As SimulationContext, currentTime As SimulationStep) Implements IFlowSource.Unpause
        End Sub

        Public Sub AddPath(currentTime As SimulationStep, movement As OdMatrixPath) Implements IFlowSource.AddPath
        End Sub

        Public Sub RemovePath(currentTime As SimulationStep, movement As OdMatrixPath) Implements IFlowSource.RemovePath
        End Sub

        ''' <summary>
        ''' Signature used by FlowChanged listeners; this class always passes an empty reason.
        ''' </summary>
        Public Delegate Sub FlowChangedHandler(ByVal runItems As SimulationContext, ByVal currentTime As SimulationStep, ByVal reason As String)

    End Class

End Namespace
