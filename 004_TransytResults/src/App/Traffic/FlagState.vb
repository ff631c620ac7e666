Namespace App.Traffic
    Public Enum FlagState
        ''' <summary>
        ''' Cleared is 0, which matches the numbering of SignalModel.Flag.
        ''' </summary>
        Cleared
        Raised
    End Enum
End Namespace
