' Three directions; Upstream is 0, so an unset value reads as Upstream.
Namespace LaneSimulationModel.Vehicles
    Friend Enum FlowDirection2
        Upstream
        Downstream
        Forward
    End Enum
End Namespace
