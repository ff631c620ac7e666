Imports Framework.GenericClasses.Geometry

Namespace Flythrough
    ''' <summary>
    ''' A camera whose view can be stored and loaded by name: its position, look direction and 3D
    ''' flag, raising FlythroughTick before each frame is drawn.
    ''' </summary>
    Public Interface ICameraHost
        Property Position As Vector3D
        Property LookAt As Vector3D
        ReadOnly Property NormalLineWidth As Double
        Property Is3D As Boolean
        Property AlwaysSyncWithSelectedDataItem As Boolean
        Event FlythroughTick As Flythrough.CameraControllerBase.FlythroughTickHandler
    End Interface
End Namespace
