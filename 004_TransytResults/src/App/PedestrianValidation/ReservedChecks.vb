Namespace App.PedestrianValidation
''' <summary>
''' Declares no members, so it performs no checks.
''' </summary>
Friend Class ReservedChecks
End Class
End Namespace
