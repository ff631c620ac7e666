Namespace App.PedestrianValidation
''' <summary>
''' Has no members and adds no checks.
''' </summary>
Friend Class NullValidator

End Class
End Namespace
