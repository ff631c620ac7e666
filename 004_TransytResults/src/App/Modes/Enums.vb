Namespace App.Modes

    ''' <summary>
    ''' How a mode's buttons act: Standard is the plain default, Point2 creates an item at a click,
    ''' Segment becomes the current mode (or checks within its category), Drag starts a drag,
    ''' Toggle flips the checked state and Cycle steps through its settings.
    ''' </summary>
    Public Enum Level
        Standard
        Point2
        Segment
        Link
        Network
        Drag
        Toggle
        Cycle
    End Enum

    ''' <summary>
    ''' Segment modes sharing a category other than General act as one radio group.
    ''' </summary>
    Public Enum ModeCategory
        General
        Arrows
    End Enum

End Namespace
