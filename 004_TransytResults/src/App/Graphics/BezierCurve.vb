Imports Framework.GenericClasses.Geometry
Imports App.Geometry

Namespace App.Graphics
    ''' <summary>
    ''' Cubic Bezier curve between two end points. Its two control points are fixed when it is
    ''' built.
    ''' </summary>
    Friend Class BezierCurve
        Public Enum BezierControlType As Integer
            'Generated from one direction
            Automatic = 0
            'Directly set
            Explicit = 1
            'Curvature based on speed
            Mirrored = 2
        End Enum

        Public ReadOnly UpstreamPoint As Vector3D
        Public ReadOnly UpstreamControl As Vector3D
        Public ReadOnly DownstreamControl As Vector3D
        Public ReadOnly DownstreamPoint As Vector3D

        ''' <summary>
        ''' What the two direction arguments mean depends on controlType. For Automatic they are
        ''' directions, for Explicit they are the control points themselves, and for Mirrored they
        ''' are directions that get replaced by projected points.
        ''' </summary>
        Public Sub New(ByVal upstreamPointIn As Vector3D, ByVal upstreamDirectionIn As Vector3D, ByVal downstreamPointIn As Vector3D,
                       ByVal downstreamDirectionIn As Vector3D, Optional ByVal controlType As BezierControlType = BezierControlType.Automatic)
            UpstreamPoint = upstreamPointIn
            DownstreamPoint = downstreamPointIn
            Select Case controlType
                Case BezierControlType.Automatic
                    'Calculate control points based on 1/2 distance between end points
                    Dim distance = (UpstreamPoint - DownstreamPoint).Length()
                    ' With unit directions and end points 100 apart, each control point sits 50
                    ' from its end. The downstream control is behind the downstream point, so the
                    ' curve arrives travelling along downstreamDirectionIn.
                    UpstreamControl = UpstreamPoint + upstreamDirectionIn * (0.5 * distance)
                    DownstreamControl = DownstreamPoint - downstreamDirectionIn * (0.5 * distance)
                Case BezierControlType.Explicit
                    UpstreamControl = upstreamDirectionIn
                    DownstreamControl = downstreamDirectionIn
                ' Both direction parameters are overwritten here. The upstream half reads the new
                ' downstreamDirectionIn, so the downstream half must run first.
                Case BezierControlType.Mirrored
                    '1. find a point on the downstream side from the projection onto the direction of the upstream
                    downstreamDirectionIn = SplineTangents.ComputeControlPoint(upstreamDirectionIn, upstreamPointIn,
                                                                                downstreamPointIn)
                    '2. midpoint between upstream point and downstream point
                    Dim upstreamToDownstreamMidpoint As Vector3D = upstreamPointIn + (downstreamPointIn - upstreamPointIn) / 2
                    '2. midpoint between downstream point and projected point
                    Dim downstreamToDownstreamMidpoint As Vector3D = downstreamPointIn + (downstreamDirectionIn - downstreamPointIn) / 2
                    '3. Distance between upstream point and downstream point
                    Dim distUp As Double = (downstreamPointIn - upstreamPointIn).Length()
                    'Distance between downstream point and projected point
                    Dim distDown As Double = (downstreamDirectionIn - downstreamPointIn).Length()
                    'now calculate the offset towards the centre
                    Dim normalLineToCircleCentre = (downstreamToDownstreamMidpoint - upstreamToDownstreamMidpoint) *
                                                                  (distUp / (distUp + distDown))
                    ' The offset is the gap between the two midpoints, weighted by distUp /
                    ' (distUp + distDown). For example, with distUp 100 and distDown 50 it is two
                    ' thirds of that gap.
                    DownstreamControl = downstreamPointIn - normalLineToCircleCentre

                    'Repeat for upstream
                    '1. find a point on the upstream side from the projection onto the direction of the downstream
                    upstreamDirectionIn = SplineTangents.ComputeControlPoint(downstreamDirectionIn, downstreamPointIn,
                                                                              upstreamPointIn)

                    '2. midpoint between projected point and upstream point
                    Dim upstreamToUpstreamMidpoint As Vector3D = upstreamDirectionIn + (upstreamPointIn - upstreamDirectionIn) / 2
                    '2. midpoint between upstream point and downstream point
                    Dim downstreamToUpstreamMidpoint As Vector3D = upstreamPointIn + (downstreamPointIn - upstreamPointIn) / 2
                    '3. Distance between upstream point and projected point
                    Dim distDownstream As Double = (upstreamPointIn - upstreamDirectionIn).Length()
                    'Distance between upstream point and downstream point
                    Dim distUpstream As Double = (downstreamPointIn - upstreamPointIn).Length()
                    'now calculate the offset towards the centre
                    Dim normalLineToCircleCentreUp = (downstreamToUpstreamMidpoint - upstreamToUpstreamMidpoint) *
                                                                    (distUpstream / (distDownstream + distUpstream))
                    UpstreamControl = upstreamPointIn + normalLineToCircleCentreUp

                Case Else
                    ' Reached only if an integer outside the defined enum values is cast to
                    ' BezierControlType.
                    Throw New Exception("Unknown Bezier Type")
            End Select
        End Sub

        ''' <summary>
        ''' Returns subdivisions + 1 points, including both ends, so subdivisions must be positive.
        ''' For example, 0 to 1 with 4 subdivisions samples u = 0, 0.25, 0.5, 0.75 and 1.
        ''' </summary>
        Public Function SamplePoints(ByVal startU As Double, ByVal endU As Double, ByVal subdivisions As Integer) _
            As List(Of Vector3D)
            Dim points As New List(Of Vector3D)
            For i = 0 To subdivisions
                Dim u = startU + (endU - startU) / subdivisions * i
                points.Add(PointAt(u))
            Next
            Return points
        End Function

        Public Function PointAt(ByVal u As Double) As Vector3D
            Return BezierEvaluator.CubicBezierPoint(UpstreamPoint, UpstreamControl, DownstreamControl, DownstreamPoint, u)
        End Function

        ''' <summary>
        ''' Estimates arc length from 100 straight chords and returns the first u, in steps of 0.01,
        ''' where the running length passes distance. A distance of zero or less gives 0.01, and a
        ''' distance at or beyond the total length gives 1.
        ''' </summary>
        Public Function ParameterAtLength(ByVal distance As Double) As Double
            Dim sum As Double = 0
            Dim prevP As Vector3D = PointAt(0)
            For u = 0.01 To 1 Step 0.01
                Dim p As Vector3D = PointAt(u)
                Dim magnitude As Double = (p - prevP).Length()
                prevP = p
                sum += magnitude
                If sum > distance Then
                    Return u
                End If
            Next
            Return 1
        End Function
    End Class
End Namespace
