Namespace TransytDiagram
    ''' <summary>
    ''' The turn a link's traffic makes at its stop line; None when no turn can be told.
    ''' </summary>
    Public Enum MovementDirection
        Left
        Ahead
        Right
        None
    End Enum
End Namespace
