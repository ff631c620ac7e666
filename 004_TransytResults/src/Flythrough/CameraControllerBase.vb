' Provides the shared camera logic for flythrough views. Derived classes hold Position and LookAt
' and decide how to reset and fit, while this base turns them into a GLU view matrix, fits the
' camera to a point set or to the octree's view bounds, and measures heading against +y. LookAt is
' used as a direction relative to Position, not as a target point. ApplyCamera raises
' FlythroughTick before building the matrix, so tick handlers may move the camera for the frame
' being drawn.
Imports Framework.GenericClasses.Geometry
Imports DiagramRendering
Imports Spatial

Namespace Flythrough
Public MustInherit Class CameraControllerBase
    Inherits InteractionBase
    Implements ICameraHost

    ''' <summary>
    ''' Default up direction is -z; a derived ResetView may replace it, and AngleFromVertical and
    ''' ApplyCamera read whatever value it holds.
    ''' </summary>
    Protected upVector As New Vector3D(0.0, 0.0, -1.0)
    Public KeyboardEnabled As Boolean = True
    Private is3DValue As Boolean
    Private alwaysSyncValue As Boolean

    Public MustOverride Property Position As Vector3D Implements ICameraHost.Position
    Public MustOverride Property LookAt As Vector3D Implements ICameraHost.LookAt
    Public MustOverride Sub ResetView()
    Public MustOverride Sub FitToBounds(corner1 As Vector3D, corner2 As Vector3D, factor As Double)

    Public ReadOnly Property NormalLineWidth As Double Implements ICameraHost.NormalLineWidth
        Get
            Return 0.5
        End Get
    End Property

    Public ReadOnly Property AngleFromVertical As Double
        Get
            ' Adding the up vector to the view direction and dropping z gives a heading in the x-y
            ' plane; its signed angle to +y is the result.
            Dim vector As Vector3D = Me.LookAt + Me.upVector
            vector.z = 0
            Return vector.Normalized().SignedAngleX(New Vector3D(0, 1, 0))
        End Get
    End Property


    Public Property Is3D As Boolean Implements ICameraHost.Is3D
        Get
            Return is3DValue
        End Get
        Set(value As Boolean)
            is3DValue = value
        End Set
    End Property

    Public Property AlwaysSyncWithSelectedDataItem As Boolean Implements ICameraHost.AlwaysSyncWithSelectedDataItem
        Get
            Return alwaysSyncValue
        End Get
        Set(value As Boolean)
            alwaysSyncValue = value
        End Set
    End Property

    Protected Sub New(netconDataIn As NetconDataBase)

    End Sub

    Public Event FlythroughTick As FlythroughTickHandler Implements ICameraHost.FlythroughTick

    Public Overridable Sub OnFlythroughTick()
        RaiseEvent FlythroughTick()
    End Sub

    Public Sub ApplyCamera()
        OnFlythroughTick()
        ' The eye is Position and the target is Position + LookAt, so a LookAt of (0,0,-1) from
        ' (0,0,1) aims at the origin.
        OpenGL.GLU.GLULookAt(Position.x, Position.y, Position.z, (Position + LookAt).x, (Position + LookAt).y, (Position + LookAt).z, upVector.x, upVector.y, upVector.z)

    End Sub

    Sub FitToPoints(points As List(Of Vector3D), factor As Double)
        ' An empty list leaves the camera unchanged; otherwise the axis-aligned box of the points
        ' is found and handed to FitToBounds.
        If points.Count <> 0 Then
            Dim minimum As Vector3D = New Vector3D(points(0))
            Dim maximum As Vector3D = New Vector3D(points(0))
            For Each point As Vector3D In points
                If point.x < minimum.x Then
                    minimum.x = point.x
                End If
                If point.y < minimum.y Then
                    minimum.y = point.y
                End If
                If point.z < minimum.z Then
                    minimum.z = point.z
                End If
                If point.x > maximum.x Then
                    maximum.x = point.x
                End If
                If point.y > maximum.y Then
                    maximum.y = point.y
                End If
                If point.z > maximum.z Then
                    maximum.z = point.z
                End If
            Next
            Me.FitToBounds(minimum, maximum, factor)
        End If
    End Sub

    Public Sub FitToViewBounds()
        ' Only x and y of the octree's view bounds are used; both corners sit at z 0 and the fit
        ' uses factor 1.
        Dim minimum As New Vector3D(NetconData.Octree.GetBound(ViewBoundKind.MinX), NetconData.Octree.GetBound(ViewBoundKind.MinY), 0.0)
        Dim maximum As New Vector3D(NetconData.Octree.GetBound(ViewBoundKind.MaxX), NetconData.Octree.GetBound(ViewBoundKind.MaxY), 0.0)
        Me.FitToBounds(minimum, maximum, 1.0)
    End Sub

    Public Function IsFacing(direction As Vector3D) As Boolean
        Dim angleFromVertical As Double = Me.AngleFromVertical
        Dim directionAngle As Double = direction.SignedAngleX(New Vector3D(0, 1, 0))
        ' The difference is wrapped once by 2π toward the range -π..π, and the camera counts as
        ' facing the direction when it lies between 0 and π; for example 0.5 - 0.2 = 0.3 gives
        ' True, while 0.2 - 0.5 = -0.3 gives False.
        Dim angleDifference As Double = angleFromVertical - directionAngle
        If angleDifference < -Math.PI Then
            angleDifference = 6.283185307179586 + angleDifference
        End If
        If angleDifference > Math.PI Then
            angleDifference -= 6.283185307179586
        End If
        If angleDifference > Math.PI Or angleDifference < 0.0 Then
            Return False
        End If
        Return True
    End Function

    Public Delegate Sub FlythroughTickHandler()
End Class
End Namespace
