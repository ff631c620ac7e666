' Two-state visibility flag; Hidden is 0, so an unset Toggle reads as hidden.
Namespace App.Presentation
    Friend Enum Toggle
        Hidden
        Shown
    End Enum
End Namespace
