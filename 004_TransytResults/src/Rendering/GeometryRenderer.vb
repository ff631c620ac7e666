' Collects shared geometry helpers for the diagram: corner points between consecutive segments,
' and thin wrappers that emit OpenGL immediate-mode primitives. The three interpolation functions
' differ only in which bend positions they pass to PathBuilder.ComputeCornerPoint. In each case
' that is the first segment's start bend, the bend the two segments share, and the next segment's
' end bend. Each draw helper opens and closes its own GLBegin/GLEnd pair. They must therefore be
' called while a GL context is current and not inside another GLBegin.
Namespace Rendering
Friend Class GeometryRenderer
    ''' <summary>
    ''' Works on plain Segment nodes and reads each bend's Position through its Value.
    ''' </summary>
    Public Shared Function InterpolateBendPosition(segment As DiagramNodes.Segment, nextSegment As DiagramNodes.Segment, parameter As Double) As Framework.GenericClasses.Geometry.Vector3D
        Return App.Geometry.PathBuilder.ComputeCornerPoint(segment.StartBend.Position.Value, segment.EndBend.Position.Value, nextSegment.EndBend.Position.Value, parameter)
    End Function
    ''' <summary>
    ''' Does the same as the corner helper above, using the drawn, offset positions of OffsetLineSegment
    ''' bends.
    ''' </summary>
    Public Shared Function InterpolatePosition(segment As DiagramNodes.OffsetLineSegment, nextSegment As DiagramNodes.OffsetLineSegment, parameter As Double) As Framework.GenericClasses.Geometry.Vector3D
        Return App.Geometry.PathBuilder.ComputeCornerPoint(segment.StartBend.Position, segment.EndBend.Position, nextSegment.EndBend.Position, parameter)
    End Function
    ''' <summary>
    ''' Uses internal positions, so the result does not depend on offsets already applied.
    ''' OffsetLineBend.UpdatePosition passes the line offset as the parameter.
    ''' </summary>
    Public Shared Function InterpolateInternalPosition(segment As DiagramNodes.OffsetLineSegment, nextSegment As DiagramNodes.OffsetLineSegment, parameter As Double) As Framework.GenericClasses.Geometry.Vector3D
        Return App.Geometry.PathBuilder.ComputeCornerPoint(segment.StartBend.PositionInternal.Value, segment.EndBend.PositionInternal.Value, nextSegment.EndBend.PositionInternal.Value, parameter)
    End Function
    ''' <summary>
    ''' The vertex order sets the triangle's winding, which OpenGL uses to decide front and back
    ''' faces.
    ''' </summary>
    Public Shared Sub DrawTriangle(v1 As Framework.GenericClasses.Geometry.Vector3D, v2 As Framework.GenericClasses.Geometry.Vector3D, v3 As Framework.GenericClasses.Geometry.Vector3D)
        OpenGL.GL.GLBegin(OpenGL.GL.gl_TRIANGLES)
        OpenGL.GL.GLVertex3d(v1.x, v1.y, v1.z)
        OpenGL.GL.GLVertex3d(v2.x, v2.y, v2.z)
        OpenGL.GL.GLVertex3d(v3.x, v3.y, v3.z)
        OpenGL.GL.GLEnd()
    End Sub
    ''' <summary>
    ''' Vertices are used in the order given, so they should go round the edge of the quad.
    ''' </summary>
    Public Shared Sub DrawQuad(v1 As Framework.GenericClasses.Geometry.Vector3D, v2 As Framework.GenericClasses.Geometry.Vector3D, v3 As Framework.GenericClasses.Geometry.Vector3D, v4 As Framework.GenericClasses.Geometry.Vector3D)
        OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
        OpenGL.GL.GLVertex3d(v1.x, v1.y, v1.z)
        OpenGL.GL.GLVertex3d(v2.x, v2.y, v2.z)
        OpenGL.GL.GLVertex3d(v3.x, v3.y, v3.z)
        OpenGL.GL.GLVertex3d(v4.x, v4.y, v4.z)
        OpenGL.GL.GLEnd()
    End Sub
    ''' <summary>
    ''' Draws only the outline and closes it from v4 back to v1.
    ''' </summary>
    Public Shared Sub DrawLineLoop(v1 As Framework.GenericClasses.Geometry.Vector3D, v2 As Framework.GenericClasses.Geometry.Vector3D, v3 As Framework.GenericClasses.Geometry.Vector3D, v4 As Framework.GenericClasses.Geometry.Vector3D)
        OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
        OpenGL.GL.GLVertex3d(v1.x, v1.y, v1.z)
        OpenGL.GL.GLVertex3d(v2.x, v2.y, v2.z)
        OpenGL.GL.GLVertex3d(v3.x, v3.y, v3.z)
        OpenGL.GL.GLVertex3d(v4.x, v4.y, v4.z)
        OpenGL.GL.GLEnd()
    End Sub
    ''' <summary>
    ''' GL_LINES pairs consecutive points into separate lines; with an odd count the last point is
    ''' ignored.
    ''' </summary>
    Public Shared Sub DrawLines(ParamArray points() As Framework.GenericClasses.Geometry.Vector3D)
        OpenGL.GL.GLBegin(OpenGL.GL.gl_LINES)
        For Each item As Framework.GenericClasses.Geometry.Vector3D In points
            OpenGL.GL.GLVertex3d(item.x, item.y, item.z)
        Next
        OpenGL.GL.GLEnd()
    End Sub

End Class
End Namespace
