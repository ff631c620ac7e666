Namespace Events

    Friend Enum StateA
        Waiting
        Done
    End Enum

    Friend Enum StateB
        Closed
        Open
    End Enum

    Friend Enum StateC
        None
        Entering
        Moving
        Leaving
    End Enum

    Friend Enum StateD
        Idle
        Queued
        Moving
        Departed
    End Enum

    Friend Enum StateE
        ''' <summary>
        ''' Red is 0, so a default StateE is Red.
        ''' </summary>
        Red
        Amber
        Green
    End Enum

    Friend Enum StateF
        None
        Start
        Running
        Stopping
        Finished
    End Enum

    Friend Enum StateG
        ''' <summary>
        ''' Unknown is 0, so an unset StateG reads as Unknown.
        ''' </summary>
        Unknown
        Front
        Middle
        Back
    End Enum

End Namespace
