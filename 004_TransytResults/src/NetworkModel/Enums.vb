Namespace NetworkModel

    Public Enum SignalState
        Red
        Green
        ''' <summary>
        ''' The direction of the traffic a pedestrian crossing meets.
        ''' </summary>
        IntoJunction
        OutOfJunction
    End Enum

    Public Enum LinkKind
        Normal
        Bus
        Pedestrian
        ''' <summary>
        ''' The way pedestrians look for traffic at a crossing.
        ''' </summary>
        LookLeft
        LookRight
        LookBoth
    End Enum

    Public Enum StoplineKind
        Normal
        Flared
        Bottleneck
        ''' <summary>
        ''' The shape of a pedestrian crossing.
        ''' </summary>
        PavementToPavement
        PavementToIsland
        IslandToPavement
    End Enum

    ''' <summary>
    ''' Which side of a stopline its links leave from.
    ''' </summary>
    Public Enum LinkArrangement
        None
        LHSLinks
        Offside
    End Enum

    Public Enum TrafficKind
        Normal
        Bus
        Tram
        Pedestrian
    End Enum

    Public Enum SideKind
        ''' <summary>
        ''' None is 0, so an unset side reads as None, not Entry.
        ''' </summary>
        None
        Entry
        Leaving
        ''' <summary>
        ''' The traffic model a stopline is simulated with: Signal the platoon dispersion model,
        ''' Mixed the cell transmission model and Uncontrolled the cyclic platoon dispersion model.
        ''' </summary>
        Signal
        Mixed
        Uncontrolled
    End Enum

End Namespace
