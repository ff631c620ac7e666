Namespace Licensing

    Friend Enum Tier
        ''' <summary>
        ''' Basic is 0, so an unset Tier reads as Basic.
        ''' </summary>
        Basic
        Standard
        Full
    End Enum

    Friend Enum Scope
        Local
        Network
    End Enum

End Namespace
