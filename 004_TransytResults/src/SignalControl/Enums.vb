Namespace SignalControl

    Friend Enum TypeA
        None
        Fixed
        Variable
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
    End Enum

End Namespace
