' Plotting options: alignment, traffic direction, corner orientation, and weight and density
' levels.
Namespace TddPlotting

    Friend Enum Alignment
        Left
        Right
    End Enum

    Friend Enum TddTrafficMode
        ''' <summary>
        ''' None is 0, so an unset TddTrafficMode has no direction.
        ''' </summary>
        None
        Up
        Down
        Left
        Right
    End Enum

    Friend Enum TddOrientation
        TopLeft
        TopRight
        BottomLeft
        BottomRight
    End Enum

    ''' <summary>
    ''' Weight and Density start at 1, so an unset value of either matches no member; Normal weight
    ''' is 3 and Medium density 2.
    ''' </summary>
    Friend Enum Weight
        Lightest = 1
        Light = 2
        Normal = 3
        Heavy = 4
        Heaviest = 5
    End Enum

    Friend Enum Density
        Sparse = 1
        Medium = 2
        Dense = 3
    End Enum

End Namespace
