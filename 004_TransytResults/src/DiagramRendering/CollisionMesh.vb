' Loads a triangle mesh from a file through ColladaSceneLoader, groups its triangles by material
' and lays a transformed copy along a 2D edge for OpenGL drawing and collision tests. The
' constructor reads the triangles and texture bitmaps and records the bounding box of the
' untransformed vertices. AlignToEdge builds one matrix from that box and the edge, then writes
' the transformed points, the normals and four footprint corners. FillCollisionTriangles copies
' those points into bounding triangles, so it gives meaningful results only after AlignToEdge.
' Render uploads textures on its first call and then draws the materials for one pass, either
' opaque or transparent.
Imports Framework.GenericClasses.Geometry
Imports App.Common
Imports App.Graphics
Imports ArrowStyling
Imports App.Textures
Imports OpenGL
Imports OpenGL.GL

Namespace DiagramRendering
Friend Class CollisionMesh

    ''' <summary>
    ''' Triangles grouped by material. Render switches GL state once per key, and both the
    ''' constructor and FillCollisionTriangles walk it in the same order.
    ''' </summary>
    Private ReadOnly _materialTriangles As Dictionary(Of ColladaSceneLoader.TriangleMaterial, List(Of MeshTriangle)) = New Dictionary(Of ColladaSceneLoader.TriangleMaterial, List(Of MeshTriangle))()
    ''' <summary>
    ''' One bitmap per distinct texture file name, shared by every material that names that file.
    ''' </summary>
    Private ReadOnly _textureBitmaps As Dictionary(Of String, Bitmap) = New Dictionary(Of String, Bitmap)()
    ''' <summary>
    ''' Textures keyed like _textureBitmaps. Render fills this lazily because it needs the
    ''' TextureCache passed to it.
    ''' </summary>
    Private ReadOnly _textures As Dictionary(Of String, IImageItem) = New Dictionary(Of String, IImageItem)()
    ''' <summary>
    ''' One entry per mesh triangle, in the order _materialTriangles is iterated.
    ''' FillCollisionTriangles indexes it by that running position, so the two must keep the same
    ''' count.
    ''' </summary>
    Private ReadOnly _collisionTriangles As List(Of BoundingTriangle) = New List(Of BoundingTriangle)()
    ''' <summary>
    ''' Axis-aligned box of the untransformed vertices. It stays Nothing for a mesh with no
    ''' triangles, which makes AlignToEdge return at once.
    ''' </summary>
    Private _minOriginal As Vector3D
    Private _maxOriginal As Vector3D
    Public ReadOnly Property CollisionTriangles() As List(Of BoundingTriangle)
        Get
            Return _collisionTriangles
        End Get
    End Property

    Public ReadOnly Property MinOriginal() As Vector3D
        Get
            Return _minOriginal
        End Get
    End Property

    Public ReadOnly Property MaxOriginal() As Vector3D
        Get
            Return _maxOriginal
        End Get
    End Property

    ''' <summary>
    ''' Corners A to D of the aligned box footprint run round the rectangle: (minX,minY),
    ''' (minX,maxY), (maxX,maxY), (maxX,minY). They are Nothing until AlignToEdge has run.
    ''' </summary>
    Private _vertexA As Vector3D = Nothing
    Public ReadOnly Property VertexA() As Vector3D
        Get
            Return _vertexA
        End Get
    End Property

    Private _vertexB As Vector3D = Nothing
    Public ReadOnly Property VertexB() As Vector3D
        Get
            Return _vertexB
        End Get
    End Property

    Private _vertexC As Vector3D = Nothing
    Public ReadOnly Property VertexC() As Vector3D
        Get
            Return _vertexC
        End Get
    End Property

    Private _vertexD As Vector3D = Nothing
    Public ReadOnly Property VertexD() As Vector3D
        Get
            Return _vertexD
        End Get
    End Property

    ''' <summary>
    ''' The edge from the previous AlignToEdge call, kept so that a repeat of the same edge skips
    ''' recomputation.
    ''' </summary>
    Private _lastEdgeStart As Vector3D = Nothing
    Private _lastEdgeEnd As Vector3D = Nothing
    Public Sub New(f As IO.FileInfo)

        _materialTriangles = New Dictionary(Of ColladaSceneLoader.TriangleMaterial, List(Of MeshTriangle))()

        Try
            ' Each triangle's material is a dictionary key, so triangles that share a material
            ' land in one list and are drawn in one GLBegin block.
            For Each c As ColladaSceneLoader.Triangle In ColladaSceneLoader.LoadTriangles(f)
                If Not _materialTriangles.ContainsKey(c.Material) Then _materialTriangles.Add(c.Material, New List(Of MeshTriangle)())
                _materialTriangles(c.Material).Add(New MeshTriangle(c))
                If c.Material.HasTexture AndAlso Not _textureBitmaps.ContainsKey(c.Material.TextureFileName) Then
                    Dim img As Bitmap
                    If Not IO.File.Exists(c.Material.TextureFileName) Then
                        ' A missing texture file gives a 500 by 500 gray bitmap, so Render still
                        ' has something to bind for that material.
                        img = New Bitmap(500, 500)
                        Using g As Drawing.Graphics = Drawing.Graphics.FromImage(img)
                            g.Clear(Color.Gray)
                        End Using
                    Else
                        img = New Bitmap(c.Material.TextureFileName)
                    End If
                    _textureBitmaps.Add(c.Material.TextureFileName, img)
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try

        ' These are placeholders only. FillCollisionTriangles fills their points later.
        For Each r As List(Of MeshTriangle) In _materialTriangles.Values
            For Each t As MeshTriangle In r
                _collisionTriangles.Add(New BoundingTriangle())
            Next
        Next

        _minOriginal = Nothing
        _maxOriginal = Nothing
        For Each r As List(Of MeshTriangle) In _materialTriangles.Values
            For Each t As MeshTriangle In r
                ExpandBounds(t._source.Vertex1)
                ExpandBounds(t._source.Vertex2)
                ExpandBounds(t._source.Vertex3)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Widens the box component by component to include point. For example, box (0,0,0)-(2,2,2) and
    ''' point (3,-1,1) give (0,-1,0)-(3,2,2). The first call seeds both corners, because both start
    ''' as Nothing.
    ''' </summary>
    Private Sub ExpandBounds(point As Vector3D)
        If _minOriginal Is Nothing Then _minOriginal = point
        If _maxOriginal Is Nothing Then _maxOriginal = point
        _minOriginal = New Vector3D(Math.Min(_minOriginal.x, point.x), Math.Min(_minOriginal.y, point.y), Math.Min(_minOriginal.z, point.z))
        _maxOriginal = New Vector3D(Math.Max(_maxOriginal.x, point.x), Math.Max(_maxOriginal.y, point.y), Math.Max(_maxOriginal.z, point.z))
    End Sub

    Public Sub AlignToEdge(edgeStart As Vector3D, edgeEnd As Vector3D)
        ' Z is dropped so the alignment works in the XY plane. This writes into the caller's
        ' vectors.
        edgeStart.z = 0
        edgeEnd.z = 0
        If _minOriginal Is Nothing OrElse _maxOriginal Is Nothing Then Return
        ' The stored box is flattened for good, so center and the four corners lie at z = 0. The
        ' source vertices keep their own Z.
        _minOriginal.z = 0
        _maxOriginal.z = 0

        ' When the edge matches the last one coordinate by coordinate, the transformed points from
        ' that call are still current.
        If _lastEdgeEnd IsNot Nothing And _lastEdgeStart IsNot Nothing Then
            If _lastEdgeStart.x = edgeStart.x And _lastEdgeStart.y = edgeStart.y And _lastEdgeStart.z = edgeStart.z And _lastEdgeEnd.x = edgeEnd.x And _lastEdgeEnd.y = edgeEnd.y And _lastEdgeEnd.z = edgeEnd.z Then
                Return
            End If
        End If

        _lastEdgeStart = edgeStart
        _lastEdgeEnd = edgeEnd

        ' offset + center equals edgeMid, so the first translation below targets the edge
        ' midpoint.
        Dim center As Vector3D = (_maxOriginal - _minOriginal) / 2 + _minOriginal
        Dim width As Double = _maxOriginal.x - _minOriginal.x
        Dim edgeMid As Vector3D = (edgeEnd - edgeStart) / 2 + edgeStart
        Dim edgeLength As Double = (edgeEnd - edgeStart).Length()
        Dim offset As Vector3D = edgeMid - center
        ' Scale fits the box's X extent to the edge length: width 10 and an edge of length 20 give
        ' 2. A zero-width box gives infinity, a zero-length edge gives 0 and 0/0 gives NaN; all
        ' three fall back to 1.
        Dim scale As Double = edgeLength/width
        If scale = 0 Or Double.IsInfinity(scale) Or Double.IsNaN(scale) Then scale = 1
        Dim angle As Double = -(edgeEnd - edgeStart).SignedAngle(New Vector3D(1, 0, 0))
        ' Built as a translation to edgeMid, a rotation about Z, a uniform scale and a translation
        ' by -center. This one matrix is applied to the corners, the triangle points and the
        ' normals.
        Dim matrix As New Matrix4()
        matrix = matrix.Translate(offset + center)
        matrix = matrix.RotateAxis(New Vector3D(0, 0, 1), angle)
        matrix = matrix.Scale(New Vector3D(scale, scale, scale))
        matrix = matrix.Translate(New Vector3D(0, 0, 0) - center)
        _vertexA = New Vector3D(_minOriginal.x, _minOriginal.y, 0) * matrix
        _vertexB = New Vector3D(_minOriginal.x, _maxOriginal.y, 0) * matrix
        _vertexC = New Vector3D(_maxOriginal.x, _maxOriginal.y, 0) * matrix
        _vertexD = New Vector3D(_maxOriginal.x, _minOriginal.y, 0) * matrix

        For Each r As List(Of MeshTriangle) In _materialTriangles.Values
            For Each t As MeshTriangle In r
                t.Point1 = t._source.Vertex1 * matrix
                t.Point2 = t._source.Vertex2 * matrix
                t.Point3 = t._source.Vertex3 * matrix
                t.Normal1 = Matrix4.TransformDirection(t._source.Normal1, matrix)
                t.Normal2 = Matrix4.TransformDirection(t._source.Normal2, matrix)
                t.Normal3 = Matrix4.TransformDirection(t._source.Normal3, matrix)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Copies the current transformed points into the bounding triangles by running index. Before
    ''' any AlignToEdge call, the points are still the zero vectors that MeshTriangle starts with.
    ''' </summary>
    Public Sub FillCollisionTriangles()
        Dim num As Integer = 0
        For Each r As List(Of MeshTriangle) In _materialTriangles.Values
            For Each e As MeshTriangle In r
                Dim boundingTriangle As BoundingTriangle = _collisionTriangles(num)
                boundingTriangle.point0 = e.Point1
                boundingTriangle.point1 = e.Point2
                boundingTriangle.point2 = e.Point3
                num = num + 1
            Next
        Next
    End Sub

    Public Sub Render(textureCache As TextureCache, transparentPass As Boolean, drawEdges As Boolean)
        ' _textureBitmaps is fixed after construction and _textures starts empty, so this uploads
        ' every bitmap on the first Render and is skipped afterwards.
        If _textures.Count <> _textureBitmaps.Count Then
            For Each pair As KeyValuePair(Of String, Bitmap) In _textureBitmaps
                _textures.Add(pair.Key, textureCache.LoadTexture(pair.Key, pair.Value))
            Next
        End If

        GL.GLEnable(gl_DEPTH_TEST)
        For Each pair As KeyValuePair(Of ColladaSceneLoader.TriangleMaterial, List(Of MeshTriangle)) In _materialTriangles
            Dim key As ColladaSceneLoader.TriangleMaterial = pair.Key
            ' Each call draws only the materials whose Transparent flag matches transparentPass,
            ' so drawing everything takes one call with each value.
            If transparentPass <> key.Transparent Then Continue For
            If key.HasTexture Then
                GL.GLEnable(gl_TEXTURE_2D)
                GL.GLBindTexture(gl_TEXTURE_2D, _textures(key.TextureFileName).Id)
            End If
            ' Transparent materials use standard alpha blending. Blending and texturing are
            ' switched off after the material's triangles, so the next material starts without
            ' them.
            If key.Transparent Then
                GL.GLEnable(gl_BLEND)
                GL.GLBlendFunc(gl_SRC_ALPHA, gl_ONE_MINUS_SRC_ALPHA)
            End If
            GL.GLColor4d(key.Colour.RedOpenGL, key.Colour.GreenOpenGL, key.Colour.BlueOpenGL, key.Colour.AlphaOpenGL)
            GL.GLBegin(gl_TRIANGLES)
            For Each e As MeshTriangle In pair.Value
                ' Each vertex sends its normal, and its texture coordinate when present, before
                ' GLVertex3d, because OpenGL attaches the current attributes to the next vertex
                ' issued.
                GL.GLNormal3d(e.Normal1.x, e.Normal1.y, e.Normal1.z)
                If e._source.TexCoord1 IsNot Nothing Then
                    GL.GLTexCoord2d(e._source.TexCoord1.x, e._source.TexCoord1.y)
                End If
                GL.GLVertex3d(e.Point1.x, e.Point1.y, e.Point1.z)

                GL.GLNormal3d(e.Normal2.x, e.Normal2.y, e.Normal2.z)
                If e._source.TexCoord2 IsNot Nothing Then
                    GL.GLTexCoord2d(e._source.TexCoord2.x, e._source.TexCoord2.y)
                End If
                GL.GLVertex3d(e.Point2.x, e.Point2.y, e.Point2.z)

                GL.GLNormal3d(e.Normal3.x, e.Normal3.y, e.Normal3.z)
                If e._source.TexCoord3 IsNot Nothing Then
                    GL.GLTexCoord2d(e._source.TexCoord3.x, e._source.TexCoord3.y)
                End If
                GL.GLVertex3d(e.Point3.x, e.Point3.y, e.Point3.z)
            Next
            GL.GLEnd()
            If key.HasTexture Then
                GL.GLDisable(gl_TEXTURE_2D)
            End If
            If key.Transparent Then GL.GLDisable(gl_BLEND)

            ' Draws a blue line from each triangle's centroid along its averaged normal,
            ' lengthened ten times.
            If AppState.DebugMode Then
                For Each e As MeshTriangle In pair.Value
                    Dim centre As Vector3D = (e.Point1 + e.Point2 + e.Point3) / 3
                    Dim normal As Vector3D = (e.Normal1 + e.Normal2 + e.Normal3) / 3 * 10
                    GL.GLColor3d(0, 0, 1)
                    GL.GLBegin(gl_LINES)
                    GL.GLVertex3d(centre.x, centre.y, centre.z)
                    GL.GLVertex3d(centre.x + normal.x, centre.y + normal.y, centre.z + normal.z)
                    GL.GLEnd()
                Next
            End If
        Next

        ' Edges are outlined in red with lighting off, for every material regardless of
        ' transparentPass. Lighting and a white colour are restored afterwards.
        For Each pair As KeyValuePair(Of ColladaSceneLoader.TriangleMaterial, List(Of MeshTriangle)) In _materialTriangles
            If Not drawEdges Then Continue For
            GL.GLDisable(gl_LIGHTING)
            GL.GLColor4d(1, 0, 0, 1)
            GL.GLBegin(gl_LINES)
            For Each e As MeshTriangle In pair.Value
                GL.GLVertex3d(e.Point1.x, e.Point1.y, e.Point1.z)
                GL.GLVertex3d(e.Point2.x, e.Point2.y, e.Point2.z)
                GL.GLVertex3d(e.Point2.x, e.Point2.y, e.Point2.z)
                GL.GLVertex3d(e.Point3.x, e.Point3.y, e.Point3.z)
                GL.GLVertex3d(e.Point3.x, e.Point3.y, e.Point3.z)
                GL.GLVertex3d(e.Point1.x, e.Point1.y, e.Point1.z)
            Next
            GL.GLEnd()
            GL.GLEnable(gl_LIGHTING)
            GL.GLColor4d(1, 1, 1, 1)
        Next
        GL.GLDisable(gl_DEPTH_TEST)
    End Sub

    ''' <summary>
    ''' Pairs a loaded triangle with its current transformed points and normals. The transformed
    ''' fields stay at the origin until AlignToEdge writes them.
    ''' </summary>
    Public Class MeshTriangle
        Public Point1 As Vector3D = New Vector3D(0, 0, 0)
        Public Point2 As Vector3D = New Vector3D(0, 0, 0)
        Public Point3 As Vector3D = New Vector3D(0, 0, 0)
        Public Normal1 As Vector3D = New Vector3D(0, 0, 0)
        Public Normal2 As Vector3D = New Vector3D(0, 0, 0)
        Public Normal3 As Vector3D = New Vector3D(0, 0, 0)
        Public ReadOnly _source As ColladaSceneLoader.Triangle
        Public Sub New(originalIn As ColladaSceneLoader.Triangle)
            _source = originalIn
        End Sub
    End Class
End Class
End Namespace
