' Unit selectors: Phase lists distances, Kind durations, SpeedUnit speeds and Mode2 absolute or
' relative; the first member of each is 0 and so its default.
Namespace Cpdm.Units

    Public Enum Phase
        Metre
        Kilometre
        Mile
    End Enum

    Public Enum Mode2
        Absolute
        Relative
    End Enum

    Public Enum Kind
        Minutes
        Hours
        Seconds
    End Enum

    Public Enum SpeedUnit
        KilometresPerHour
        MilesPerHour
    End Enum

End Namespace
