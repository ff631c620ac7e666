' DisplayMode starts at 0 (Hidden); Priority and Direction start at 1, so an unset value of either
' matches no member.
Namespace CyopRecommendations

    Friend Enum DisplayMode
        Hidden
        Summary
        Detailed
        Full
    End Enum

    Friend Enum Priority
        Current = 1
        Proposed = 2
        Recommended = 3
    End Enum

    Friend Enum Direction
        North = 1
        East = 2
        South = 3
        West = 4
    End Enum

End Namespace
