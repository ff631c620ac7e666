' Holds the four corners of one ribbon quad, stored in order around its edge as
' BuildRibbonSegments supplies them.
Imports Framework.GenericClasses.Geometry

Namespace App.Geometry
Friend Class RibbonSegment
    Public ReadOnly PointA As Vector3D

    Public ReadOnly PointB As Vector3D

    Public ReadOnly PointC As Vector3D

    Public ReadOnly PointD As Vector3D

    Public Sub New(ByVal AIn As Vector3D, ByVal BIn As Vector3D, ByVal CIn As Vector3D, ByVal DIn As Vector3D)
        PointA = AIn
        PointB = BIn
        PointC = CIn
        PointD = DIn
    End Sub
End Class
End Namespace
