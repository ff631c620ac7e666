' Three ordered grades; Low is 0, the value of an unset Grade.
Namespace App.Interaction
    Public Enum Grade
        Low
        Medium
        High
    End Enum
End Namespace
