' Hidden and Red are 0, the defaults for unset values.
Namespace TransytVissimLink

    Public Enum Visibility
        Hidden
        Visible
    End Enum

    Public Enum SignalAspect
        Red
        Amber
        Green
    End Enum

End Namespace
