Imports Framework.GenericClasses.Geometry
Imports DiagramRendering

Namespace Flythrough
Friend Class PerspectiveCamera
    Inherits CameraControllerBase

    Private netconDataValue As NetconDataBase = Nothing

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return netconDataValue
        End Get
    End Property

    Public Overrides Property Position As Vector3D

    Public Overrides Property LookAt As Vector3D

    Public Sub New(netconDataIn As NetconDataBase)
        MyBase.New(netconDataIn)
        netconDataValue = netconDataIn
        ResetView()
    End Sub

    Public Overrides Sub ResetView()
        upVector = New Vector3D(0, 0, 1)
        LookAt = New Vector3D(0, 1, -1)
        Position = New Vector3D(0, -100, 100)
    End Sub

    Public Overrides Sub FitToBounds(corner1 As Vector3D, corner2 As Vector3D, factor As Double)
    End Sub
End Class
End Namespace
