Namespace DiagramNodes
    ''' <summary>
    ''' What a segment gives for a position on or beyond one of its ends: Exact gives a frame only
    ''' for positions inside the segment (and for the two ends of the whole line); the Extend modes
    ''' give the start and/or end vertex instead.
    ''' </summary>
    Public Enum PositionMode
        Exact
        ExtendStart
        ExtendEnd
        ExtendBoth
    End Enum
End Namespace
