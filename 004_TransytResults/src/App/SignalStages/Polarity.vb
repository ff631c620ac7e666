Namespace App.SignalStages
    Friend Enum Polarity
        ''' <summary>
        ''' Rising is 0, so it is the default for an unset Polarity.
        ''' </summary>
        Rising
        Falling
    End Enum
End Namespace
