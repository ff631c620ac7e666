Namespace TransytDiagram
    ''' <summary>
    ''' How a traffic node is controlled, judged from its upstream links and streams.
    ''' </summary>
    Public Enum NodeKind
        Signalised
        Priority
    End Enum
End Namespace
