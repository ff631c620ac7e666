' Normal is 0, so an unset DrawStyle reads as Normal.
Namespace PhaseTimingsViews
    Friend Enum DrawStyle
        Normal
        Highlighted
    End Enum
End Namespace
