Namespace Control

    Public Enum PathKind
        Entry
        Through
        Leaving
    End Enum

    Public Enum PathState
        ''' <summary>
        ''' Closed is 0, so a new PathState defaults to Closed.
        ''' </summary>
        Closed
        Open
    End Enum

    Friend Enum PathType
        None
        Vehicle
        Pedestrian
        Bus
    End Enum

End Namespace
