Namespace Licensing

    Friend Enum Tier
        ''' <summary>
        ''' Basic is 0, so an unset Tier reads as Basic.
        ''' </summary>
        Basic
        Standard
        Full
        ''' <summary>
        ''' The product is not registered and runs in demonstration mode.
        ''' </summary>
        Demo
    End Enum

    ''' <summary>
    ''' Where a product's licence is looked for: on this machine, from the network licence server, or
    ''' not at all.
    ''' </summary>
    Friend Enum Scope
        Local
        Network
        Disabled
    End Enum

    ''' <summary>
    ''' Registration state of the main product.
    ''' </summary>
    Friend Enum RegisterState
        Unregistered
        Registered
        Trial
    End Enum

End Namespace
