' Vertex of a route strip: its position, blended direction and normal, and links to the segments
' on either side.
Imports Framework.GenericClasses.Geometry

Namespace RouteDrawing




    Public Class RouteNode
    Public Position As Vector3D
    Public Direction As Vector3D
    Public Normal As Vector3D
    Public IncomingSegment As RouteSegment
    Public OutgoingSegment As RouteSegment
    End Class
End Namespace
