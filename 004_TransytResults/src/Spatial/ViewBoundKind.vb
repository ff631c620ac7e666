Namespace Spatial
    ''' <summary>
    ''' One side of the box round everything in the octree.
    ''' </summary>
    Public Enum ViewBoundKind
        MinX
        MaxX
        MinY
        MaxY
    End Enum
End Namespace
