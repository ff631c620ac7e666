Imports Framework.GenericClasses.Geometry

Namespace TddPlotting
''' <summary>
''' A four-cornered band of the time-distance diagram, in graph units (x time, y distance), drawn
''' filled in its own colour. Point1 to Point4 run round the outline.
''' </summary>
Class ColouredQuad
    Inherits Graphing.GraphPoint

    Private _point3 As Vector3D
    Private _point4 As Vector3D

    Public ReadOnly Property Point3 As Vector3D
        Get
            Return _point3
        End Get
    End Property

    Public ReadOnly Property Point4 As Vector3D
        Get
            Return _point4
        End Get
    End Property

    ''' <summary>
    ''' A quad with validPoint False is not drawn.
    ''' </summary>
    Public Sub New(ByVal point1In As Vector3D, ByVal point2In As Vector3D, ByVal point3In As Vector3D, ByVal point4In As Vector3D, ByVal validPoint As Boolean, ByVal filled As Boolean)
        _point1 = point1In
        _point2 = point2In
        _point3 = point3In
        _point4 = point4In
        _isValid = validPoint
        _displayXLabel = ""
        _displayYLabel = ""
    End Sub

End Class
End Namespace
