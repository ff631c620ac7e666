' Handler signature for position change events, given the sender and PositionChangedEventArgs.
Namespace LaneSimulationUi
    Friend Delegate Sub EventHandlerCustom(ByVal sender As Object, ByVal e As PositionChangedEventArgs)
End Namespace
