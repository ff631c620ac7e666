Namespace Control

    Public Enum PathKind
        Unopposed
        SingleConflict
        ConflictByDestination
    End Enum

    Public Enum PathState
        TrafficStream
        TrafficStreamMovement
    End Enum

    Friend Enum PathType
        Uniform
        Staggered
        Exponential
        Immediate
    End Enum

End Namespace
