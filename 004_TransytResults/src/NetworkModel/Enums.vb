Namespace NetworkModel

    Public Enum SignalState
        Red
        Green
    End Enum

    Public Enum LinkKind
        Normal
        Bus
        Pedestrian
    End Enum

    Public Enum StoplineKind
        Normal
        Flared
        Bottleneck
    End Enum

    Public Enum FlowType2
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
