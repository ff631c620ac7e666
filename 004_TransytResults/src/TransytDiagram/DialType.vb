Namespace TransytDiagram
    ''' <summary>
    ''' The kind of radial line on a timing wheel: a stage start, a stage end, or the reference line
    ''' that follows the animation time.
    ''' </summary>
    Public Enum DialType
        StageStart
        StageEnd
        Reference
    End Enum
End Namespace
