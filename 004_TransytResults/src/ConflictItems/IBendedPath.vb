' A path given by its bend points; GetDistanceTo measures to another path within a tolerance and
' returns a nullable distance, so no value is a possible answer.
Namespace ConflictItems
    Public Interface IBendedPath
        ReadOnly Property Bends As IEnumerable(Of Framework.GenericClasses.Geometry.Vector3D)
        Function GetDistanceTo(ByVal other As IBendedPath, ByVal tolerance As Double) As FrameworkModelUnits.UnitDistance?
    End Interface
End Namespace
