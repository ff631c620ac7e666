' A lane's traffic source in the lane simulation: it reports total flow and flow per traffic
' stream pair, and can be paused and unpaused at a simulation step. Paths are added and removed at
' a given step, and delays and queues are applied to a vehicle or a removal event. Listeners hear
' of flow changes and of upstream pauses and unpauses, each with the simulation context and the
' step.
Namespace LaneSimulationModel.Vehicles
    Public Interface IFlowSource
        Event FlowChanged As FlowChangedHandler
        ReadOnly Property TotalFlow As Cpdm.Units.FlowRate
        ''' <summary>
        ''' currentTime is optional and defaults to Nothing, so callers may ask for a flow without
        ''' giving a step.
        ''' </summary>
        ReadOnly Property Flow(ByVal movement As Global.Control.TrafficStreamPair, Optional ByVal currentTime As SimulationStep = Nothing) As Cpdm.Units.FlowRate
        Sub Pause(ByVal context As LaneSimulation.Context.SimulationContext, ByVal currentTime As SimulationStep)
        Sub Unpause(ByVal context As LaneSimulation.Context.SimulationContext, ByVal currentTime As SimulationStep)
        ReadOnly Property Paused As Boolean
        ReadOnly Property Lane As LaneSimulationModel.Layout.Lane
        Event UpstreamFlowPaused As UpstreamPausedHandler
        Event UpstreamFlowUnpaused As UpstreamUnpausedHandler
        Sub AddPath(ByVal currentTime As SimulationStep, ByVal path As Global.Control.OdMatrixPath)
        Sub RemovePath(ByVal currentTime As SimulationStep, ByVal path As Global.Control.OdMatrixPath)
        Sub ApplyDelay(ByVal context As LaneSimulation.Context.SimulationContext, ByVal currentTime As SimulationStep, ByVal vehicle As Vehicle)
        Sub ApplyQueue(ByVal context As LaneSimulation.Context.SimulationContext, ByVal currentTime As SimulationStep, ByVal removeEvent As Events.RemoveFromWindowEvent)
        Delegate Sub FlowChangedHandler(ByVal runItems As LaneSimulation.Context.SimulationContext, ByVal currentTime As SimulationStep, ByVal reason As String)
        Delegate Sub UpstreamPausedHandler(ByVal runItems As LaneSimulation.Context.SimulationContext, ByVal currentTime As SimulationStep, ByVal paths As ICollection(Of Global.Control.OdMatrixPath))
        Delegate Sub UpstreamUnpausedHandler(ByVal runItems As LaneSimulation.Context.SimulationContext, ByVal currentTime As SimulationStep, ByVal paths As ICollection(Of Global.Control.OdMatrixPath))
    End Interface
End Namespace
