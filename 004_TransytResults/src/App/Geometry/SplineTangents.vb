' Builds a control point beyond the end of a spline segment for SampleCatmullRomSegment, for use
' where the point list runs out.
Namespace App.Geometry
Friend Class SplineTangents
    Public Shared Function ComputeControlPoint(ByVal previous As Framework.GenericClasses.Geometry.Vector3D, ByVal current As Framework.GenericClasses.Geometry.Vector3D, ByVal following As Framework.GenericClasses.Geometry.Vector3D) As Framework.GenericClasses.Geometry.Vector3D
        Dim controlPoint As Framework.GenericClasses.Geometry.Vector3D
        If (previous Is Nothing) Then
            ' With no previous point, the result lies one unit beyond following, along the
            ' direction from current to following.
            controlPoint = following + (following - current).Normalized()
        Else
            Dim incoming As Framework.GenericClasses.Geometry.Vector3D = current - previous
            Dim outgoing As Framework.GenericClasses.Geometry.Vector3D = following - current
            Dim incomingLength As Double = incoming.Length()
            Dim outgoingLength As Double = outgoing.Length()
            Dim outgoingDirection As Framework.GenericClasses.Geometry.Vector3D = outgoing.Normalized()
            Dim incomingDirection As Framework.GenericClasses.Geometry.Vector3D = incoming.Normalized()
            ' Otherwise the result is following plus 10 times the outgoing unit direction minus
            ' the incoming one, scaled by the outgoing share of both lengths; (0,0),(10,0),(20,0)
            ' gives 5, so (25,0).
            controlPoint = following + (outgoingDirection * 1 - incomingDirection * (outgoingLength / (incomingLength + outgoingLength))) * 10
        End If
        Return controlPoint
    End Function
End Class
End Namespace
