' Three path enums: conflict count kind, open or closed state with Closed as the default, and path
' type.
Namespace Control

    Public Enum PathKind
        Unopposed
        SingleConflict
        MultipleConflicts
    End Enum

    Public Enum PathState
        Closed
        Open
    End Enum

    Friend Enum PathType
        Uniform
        Staggered
        Exponential
        Immediate
    End Enum

End Namespace
