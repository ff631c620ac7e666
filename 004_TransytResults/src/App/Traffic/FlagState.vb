Namespace App.Traffic
    Public Enum FlagState
        ''' <summary>
        ''' PCU is 0: the traffic input and results flow unit.
        ''' </summary>
        PCU
        Vehicle
    End Enum
End Namespace
