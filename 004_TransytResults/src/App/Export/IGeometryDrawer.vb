' Declares a drawing target that takes geometry one primitive at a time: triangular faces, edges,
' points and text labels, each placed by Vector3D positions.
Namespace App.Export

    Friend Interface IGeometryDrawer
        ''' <summary>
        ''' DrawFace takes a colour for each of its three vertices and DrawEdge one for each end, so
        ''' an implementer can shade along the shape.
        ''' </summary>
        Sub DrawFace(v0 As Framework.GenericClasses.Geometry.Vector3D, v1 As Framework.GenericClasses.Geometry.Vector3D, v2 As Framework.GenericClasses.Geometry.Vector3D, color1 As App.Utilities.Colour, color2 As App.Utilities.Colour, color3 As App.Utilities.Colour, lineAndFillOption As Integer, font As App.Textures.TextureCache)
        Sub DrawEdge(v0 As Framework.GenericClasses.Geometry.Vector3D, v1 As Framework.GenericClasses.Geometry.Vector3D, color1 As App.Utilities.Colour, color2 As App.Utilities.Colour)
        Sub DrawPoint(v0 As Framework.GenericClasses.Geometry.Vector3D, color1 As App.Utilities.Colour)
        Sub DrawLabel(v0 As Framework.GenericClasses.Geometry.Vector3D, v1 As Framework.GenericClasses.Geometry.Vector3D, color1 As App.Utilities.Colour, stringer As String, font As Font, lineAndFillOption As Integer)
    End Interface

End Namespace
