' Evaluates a point on a three-dimensional cubic Bezier curve defined by four control points, at a
' given ratio along the curve.
Option Strict On
Option Explicit On

Imports Framework.GenericClasses.Geometry

Namespace App.Geometry

Friend Class BezierEvaluator

    ''' <summary>
    ''' Calculates a point on a cubic bezier curve.
    ''' </summary>
    ''' <param name="t">Ratio along bezier curve</param>
    Public Shared Function CubicBezierPoint(ByVal p0 As Vector3D, ByVal p1 As Vector3D,
                                       ByVal p2 As Vector3D, ByVal p3 As Vector3D, ByVal t As Double) As Vector3D
        ' At the end ratios the first or last control point is returned as given, and the
        ' arithmetic is skipped.
        If t = 0.0R Then
            Return p0
        ElseIf t = 1.0R Then
            Return p3
        End If

        ' The Bernstein weights (1-t)^3, 3t(1-t)^2, 3t^2(1-t) and t^3 always sum to 1. For
        ' example, at t = 0.5 they are 0.125, 0.375, 0.375 and 0.125.
        Dim newX = p0.x * Math.Pow(1 - t, 3) + p1.x * 3 * t * Math.Pow(1 - t, 2) + p2.x * 3 * Math.Pow(t, 2) * (1 - t) + p3.x * Math.Pow(t, 3)
        Dim newY = p0.y * Math.Pow(1 - t, 3) + p1.y * 3 * t * Math.Pow(1 - t, 2) + p2.y * 3 * Math.Pow(t, 2) * (1 - t) + p3.y * Math.Pow(t, 3)
        Dim newZ = p0.z * Math.Pow(1 - t, 3) + p1.z * 3 * t * Math.Pow(1 - t, 2) + p2.z * 3 * Math.Pow(t, 2) * (1 - t) + p3.z * Math.Pow(t, 3)

        Return New Vector3D(newX, newY, newZ)
    End Function

End Class

End Namespace
