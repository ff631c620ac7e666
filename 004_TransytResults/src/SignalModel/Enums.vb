Namespace SignalModel

    Public Enum Rank
        ''' <summary>
        ''' Losing is 0, so an unset Rank reads as Losing.
        ''' </summary>
        Losing
        Gaining
    End Enum

    Public Enum EffectiveGreenState
        Exists
        Zero
        FullCycle
    End Enum

    Public Enum Flag
        Absolute
        Relative
    End Enum

End Namespace
