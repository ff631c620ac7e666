Namespace App.SignalStages
    Friend Enum Polarity
        ''' <summary>
        ''' Positive is 0, so it is the default for an unset Polarity.
        ''' </summary>
        Positive
        Negative
    End Enum
End Namespace
