Namespace SignalControl

    Friend Enum TypeA
        None
        Fixed
        Variable
        ''' <summary>
        ''' When a phase green period is active: only inside its window, at no time, or at all
        ''' times.
        ''' </summary>
        Normal
        NeverActive
        AlwaysActive
    End Enum

    Friend Enum TypeB
        None
        Minimum
        Maximum
    End Enum

    Public Enum TypeC
        ''' <summary>
        ''' TypeC is Public, while TypeA and TypeB stay Friend to this assembly.
        ''' </summary>
        Cycle
        Offset2
        Splits
        ''' <summary>
        ''' A controller stream that is not optimised.
        ''' </summary>
        None
    End Enum

End Namespace
