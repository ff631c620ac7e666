Namespace TransytDiagram
    ''' <summary>
    ''' Whether a connection of an OD location feeds traffic into the network or takes it out.
    ''' </summary>
    Public Enum ConnectionDirection
        Entry
        [Exit]
    End Enum
End Namespace
