' Disabled is 0, so an unset ToggleState reads as disabled.
Namespace DefaultBehaviour
    Public Enum ToggleState
        Disabled
        Enabled
    End Enum
End Namespace
