Namespace Animation
    Friend Enum [Option]
        ''' <summary>
        ''' Paused is 0, so the default option is Paused.
        ''' </summary>
        Paused
        Playing
    End Enum
End Namespace
