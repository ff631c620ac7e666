' Works out how far to move one point set so it sits beside another without overlapping, on a
' chosen side in x and in y.
Imports Framework.GenericClasses.Geometry
Imports TRANSYT_GUI.Forms

Namespace App.Startup
Friend Class OffsetCalculator

    Public Shared Function CalculateOffset(ByVal pointsToPlace As IEnumerable(Of Vector3D), ByVal existingPoints As IEnumerable(Of Vector3D), ByVal xDirection As Integer, ByVal yDirection As Integer) As Vector3D
        ' The target centre puts the placed set's min corner 10 units past the existing max
        ' corner. Example: existing x 0..100 and placed x 0..20 give target.x = 50 + 50 + 10 + 10
        ' = 120, so the displacement is 110 and the set spans 110..130; with xDirection -1,
        ' target.x becomes -20 and the set spans -30..-10.
        Dim target As Vector3D = Vector3DBounds.BoundsCenter(existingPoints) + (Vector3DBounds.MaxCorner(existingPoints) - Vector3DBounds.BoundsCenter(existingPoints)) + (Vector3DBounds.BoundsCenter(pointsToPlace) - Vector3DBounds.MinCorner(pointsToPlace)) + New Vector3D(10, 10, 0)
        ' The directions scale the target's offset from the existing centre, so -1 places it
        ' beside the existing set's min edge on that axis.
        Dim existingCenter As Vector3D = Vector3DBounds.BoundsCenter(existingPoints)
        target.x = existingCenter.x + (target.x - existingCenter.x) * xDirection
        target.y = existingCenter.y + (target.y - existingCenter.y) * yDirection
        Return ComputeDisplacement(pointsToPlace, target)
    End Function

    ''' <summary>
    ''' Returns the vector that moves the bounds centre of the points onto target.
    ''' </summary>
    Public Shared Function ComputeDisplacement(ByVal points As IEnumerable(Of Vector3D), ByVal target As Vector3D) As Vector3D
        Return target - Vector3DBounds.BoundsCenter(points)
    End Function

End Class
End Namespace
