Imports App.Geometry
Imports App.Graphics
Imports Framework.GenericClasses.Geometry

''' <summary>
''' Clicking the diagram casts a ray from the eye and picks the nearest triangle it crosses: the
''' hit distance is how far along the ray the triangle lies, and a miss reads as a negative value.
''' </summary>
Public Class PickingTests

    <Fact>
    Public Sub RayDownOntoTriangleHitsAtItsHeight()
        Dim pickRay As New Ray(New Vector3D(1, 1, 10), New Vector3D(0, 0, -1), Ray.RayType.FromDirection)
        Dim distance As Double = IntersectionTests.GetTriangleHitDistance(New Vector3D(0, 0, 0), New Vector3D(4, 0, 0), New Vector3D(0, 4, 0), pickRay)
        Assert.Equal(10.0, distance, 6)
    End Sub

    <Fact>
    Public Sub RayBesideTriangleMisses()
        Dim pickRay As New Ray(New Vector3D(3, 3, 10), New Vector3D(0, 0, -1), Ray.RayType.FromDirection)
        Dim distance As Double = IntersectionTests.GetTriangleHitDistance(New Vector3D(0, 0, 0), New Vector3D(4, 0, 0), New Vector3D(0, 4, 0), pickRay)
        Assert.True(distance < 0)
    End Sub

End Class
