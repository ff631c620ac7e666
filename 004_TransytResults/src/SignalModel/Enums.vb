Namespace SignalModel

    Public Enum Rank
        ''' <summary>
        ''' Primary is 0, so an unset Rank reads as Primary.
        ''' </summary>
        Primary
        Secondary
    End Enum

    Public Enum Tier2
        Low
        Medium
        High
    End Enum

    Public Enum Flag
        Cleared
        Raised
    End Enum

End Namespace
