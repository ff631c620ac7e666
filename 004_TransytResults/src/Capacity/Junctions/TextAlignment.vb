Namespace Capacity.Junctions
    Friend Enum TextAlignment
        Left
        Centre
        Right
        Top
        Middle
        Bottom
        TopLeft
        TopCentre
        TopRight
        MiddleLeft
        MiddleCentre
        MiddleRight
        BottomLeft
        BottomCentre
        BottomRight
        Justified
        Rotated90
        Rotated180
        Rotated270
        Vertical
        Horizontal
        ''' <summary>
        ''' None is last, with value 21, so a zero TextAlignment means Left, not None.
        ''' </summary>
        None
    End Enum
End Namespace
