Namespace App.Modes

    Public Enum Level
        Point2
        Segment
        Toggle
        Cycle
    End Enum

    Public Enum Category2
        General
        Arrows
    End Enum

End Namespace
