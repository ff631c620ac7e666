' Reads a COLLADA XML file and flattens its first visual scene into a list of triangles in scene
' space, each carrying a material. LoadTriangles builds three lookups in a fixed order: image id
' to file path, effect id to TriangleMaterial, then material id to TriangleMaterial. Each lookup
' depends on the one before it, so the order cannot change. It then hands each top-level scene
' node to getPolygonsAtNode, which recurses through child nodes, node instances and geometry
' instances while multiplying node matrices together. Every emitted triangle has its winding
' swapped when needed so that it agrees with its averaged vertex normals. Triangle and
' TriangleMaterial are read-only records for the results.
Option Explicit On

Imports Framework.GenericClasses.Geometry
Imports App.Serialization
Imports System.Xml
Imports App.Graphics
Imports App.Utilities

Namespace DiagramRendering
    Class ColladaSceneLoader

        ''' <summary>
        ''' Returns every triangle of the first visual scene. A missing id in any lookup raises
        ''' KeyNotFoundException, and a duplicate id raises ArgumentException.
        ''' </summary>
        Public Shared Function LoadTriangles(fileInfo As System.IO.FileInfo) As ICollection(Of Triangle)

            Dim openGLDoc As New XmlDocument()
            ' Clears the resolver so that loading does not fetch external resources such as a
            ' referenced DTD.
            openGLDoc.XmlResolver = Nothing
            openGLDoc.Load(fileInfo.FullName)

            Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(openGLDoc.NameTable)
            ' All XPath queries below use the ns1 prefix, because COLLADA elements live in this
            ' namespace and unprefixed XPath would match nothing.
            nsmgr.AddNamespace("ns1", "http://www.collada.org/2005/11/COLLADASchema")

            Dim imageFilenames As Dictionary(Of String, String) = New Dictionary(Of String, String)

            For Each imageNode As XmlNode In openGLDoc.SelectNodes("ns1:COLLADA/ns1:library_images/ns1:image", nsmgr)
                Dim imageId As String = imageNode.Attributes.ItemOf("id").InnerText
                ' The image path is the COLLADA file's directory joined by a backslash to the
                ' init_from text, so images are expected to sit beside or below the scene file.
                Dim filename As String = fileInfo.Directory.FullName + "\" + imageNode.SelectSingleNode("ns1:init_from", nsmgr).InnerText

                imageFilenames.Add(imageId, filename)
            Next

            ' Maps each effect id to the TriangleMaterial built from it. Materials later reuse the
            ' same instances, so many triangles can share one TriangleMaterial object.
            Dim effectNameToTransparent As Dictionary(Of String, TriangleMaterial) = New Dictionary(Of String, TriangleMaterial)

            For Each effectnode As XmlNode In openGLDoc.SelectNodes("ns1:COLLADA/ns1:library_effects/ns1:effect", nsmgr)
                Dim id As String = effectnode.Attributes.ItemOf("id").InnerText
                ' This init_from lookup does not depend on the shading model, so it is done once
                ' per effect. Its text is treated as an image id and looked up in imageFilenames.
                Dim node As XmlNode = effectnode.SelectSingleNode("ns1:profile_COMMON/ns1:newparam/ns1:surface/ns1:init_from", nsmgr)

                Dim hasTexture As Boolean = False
                Dim textureFileName As String = ""

                ' Effects that specify no diffuse colour stay opaque white.
                Dim effectColour As Colour = New Colour(1, 1, 1, 1, Colour.ColourSpace.OpenGl)
                Dim transparent As Boolean = False

                Dim permittedSurfaceTypes As List(Of String) = New List(Of String)
                permittedSurfaceTypes.Add("phong")
                permittedSurfaceTypes.Add("lambert")

                ' Both models are checked in turn. If an effect had both, the lambert block runs
                ' last and its texture and colour overwrite the phong values, while transparent
                ' stays True once either sets it.
                For Each surfaceType As String In permittedSurfaceTypes

                    Dim surfaceNode As XmlNode = effectnode.SelectSingleNode("ns1:profile_COMMON/ns1:technique/ns1:" + surfaceType, nsmgr)

                    If (surfaceNode Is Nothing = False) Then
                        'textures have one of two patterns: 1) <init_from> element contains the diffuse filename directly
                        '                                   2) <init_from> points to the surfaceimage id, and a <texture> element contains the diffuse map id

                        'it is ambiguous which approach is taken -> I have seen files take the first approach though, and 3DStudio Max takes the second approach...

                        Dim fileNameNode As XmlNode = node  'try first approach

                        If (fileNameNode Is Nothing = False) Then   'first approach

                            Dim imageId As String = fileNameNode.InnerText
                            ' Throws if the referenced id has no library_images entry. The %20
                            ' replacement turns URL-encoded spaces back into spaces in the path.
                            textureFileName = imageFilenames.Item(imageId)
                            textureFileName = textureFileName.Replace("%20", " ")
                            hasTexture = True

                        Else

                            Dim textureNode As XmlNode = surfaceNode.SelectSingleNode("ns1:diffuse/ns1:texture", nsmgr)   'second approach
                            If (textureNode Is Nothing = False) Then
                                ' In this pattern the texture attribute on diffuse/texture holds
                                ' the image id itself.
                                Dim imageId As String = textureNode.Attributes.ItemOf("texture").InnerText
                                textureFileName = imageFilenames.Item(imageId)
                                textureFileName = textureFileName.Replace("%20", " ")
                                hasTexture = True
                            End If
                        End If

                        Dim colourNode As XmlNode = surfaceNode.SelectSingleNode("ns1:diffuse/ns1:color", nsmgr)
                        If (colourNode Is Nothing = False) Then
                            ' Expects four space-separated values, read as red, green, blue and
                            ' alpha. For example "0.8 0.2 0.2 1" gives an opaque red in OpenGL
                            ' colour space.
                            Dim colourComponents() As String = colourNode.InnerText.Split(" "c)
                            effectColour = New Colour(UtilXmlIO.ParseDouble(colourComponents(0)), UtilXmlIO.ParseDouble(colourComponents(1)), UtilXmlIO.ParseDouble(colourComponents(2)), UtilXmlIO.ParseDouble(colourComponents(3)), Colour.ColourSpace.OpenGl)
                        End If

                        Dim transparentNode As XmlNode = surfaceNode.SelectSingleNode("ns1:transparent", nsmgr)
                        If (transparentNode Is Nothing = False) Then
                            ' Only the presence of a transparent element counts; its colour and
                            ' any transparency amount are not read.
                            transparent = True
                        End If

                    End If

                Next

                ' Effects with neither phong nor lambert still get an entry, with default white
                ' and no texture.
                effectNameToTransparent.Add(id, New TriangleMaterial(effectColour, hasTexture, textureFileName, transparent))
            Next

            Dim materialIdToTransparent As Dictionary(Of String, TriangleMaterial) = New Dictionary(Of String, TriangleMaterial)

            For Each materialNode As XmlNode In openGLDoc.SelectNodes("ns1:COLLADA/ns1:library_materials/ns1:material", nsmgr)
                Dim materialId As String = materialNode.Attributes.ItemOf("id").InnerText
                ' instance_effect url is a fragment reference such as "#effect-1". Stripping every
                ' "#" leaves the effect id used as the key.
                Dim effectId As String = materialNode.SelectSingleNode("ns1:instance_effect", nsmgr).Attributes.ItemOf("url").InnerText.Replace("#", "")
                materialIdToTransparent.Add(materialId, effectNameToTransparent.Item(effectId))
            Next

            'COLLADA has potentially a number of scenes, but visual_scene is where the geometry is
            'just get the first visual_scene for now

            Dim visualSceneNode As XmlNode = openGLDoc.SelectSingleNode("ns1:COLLADA/ns1:library_visual_scenes/ns1:visual_scene", nsmgr)

            Dim result As List(Of Triangle) = New List(Of Triangle)

            ' Each top-level node starts from a newly constructed Matrix4, and matrices then
            ' accumulate downward through the recursion.
            For Each childOfVisualScene As XmlNode In visualSceneNode.SelectNodes("ns1:node", nsmgr)
                result.AddRange(ColladaSceneLoader.getPolygonsAtNode(openGLDoc, childOfVisualScene, New Matrix4(), nsmgr, materialIdToTransparent))
            Next

            Return result

        End Function

        ''' <summary>
        ''' Trims the string, then keeps replacing double spaces with single ones until a pass
        ''' changes nothing. For example, "1   2" (three spaces) becomes "1  2" on the first pass
        ''' and "1 2" on the second. The third pass changes nothing and ends the loop. Only inner
        ''' spaces are collapsed, not tabs or line breaks, so the Split(" "c) calls that follow
        ''' yield one token per number.
        ''' </summary>
        Private Shared Function middleTwoSpaces(s As String) As String
            Dim originalLength As Integer = s.Length
            s = s.Trim()
            Do
                originalLength = s.Length
                s = s.Replace("  ", " ")
            Loop While (originalLength <> s.Length)
            Return s
        End Function


        ''' <summary>
        ''' Collects the triangles under one scene node. It first folds the node's own matrix into
        ''' currentTransform, then recurses into child nodes and library node instances, and finally
        ''' converts each instance_geometry under the node into transformed triangles. Because
        ''' currentTransform is passed ByVal, reassigning it here affects only this call and its
        ''' descendants.
        ''' </summary>
        Private Shared Function getPolygonsAtNode(xmlDocument As XmlDocument, node As XmlNode, currentTransform As Matrix4, nsmgr As XmlNamespaceManager, materialIdToTransparent As Dictionary(Of String, TriangleMaterial)) As ICollection(Of Triangle)

            Dim result As List(Of Triangle) = New List(Of Triangle)

            Dim matrixtag As XmlNode = node.SelectSingleNode("ns1:matrix", nsmgr)

            If (matrixtag Is Nothing = False) Then

                Dim components() As String = ColladaSceneLoader.middleTwoSpaces(matrixtag.InnerText).Split(" "c)

                ' COLLADA writes the 16 matrix values row by row. The constructor receives them in
                ' transposed order, taking elements 0, 4, 8 and 12 as its first four arguments.
                Dim matrix As Matrix4 = New Matrix4( _
                                                    UtilXmlIO.ParseDouble(components(0)), UtilXmlIO.ParseDouble(components(4)), UtilXmlIO.ParseDouble(components(8)), UtilXmlIO.ParseDouble(components(12)), _
                                                    UtilXmlIO.ParseDouble(components(1)), UtilXmlIO.ParseDouble(components(5)), UtilXmlIO.ParseDouble(components(9)), UtilXmlIO.ParseDouble(components(13)), _
                                                    UtilXmlIO.ParseDouble(components(2)), UtilXmlIO.ParseDouble(components(6)), UtilXmlIO.ParseDouble(components(10)), UtilXmlIO.ParseDouble(components(14)), _
                                                    UtilXmlIO.ParseDouble(components(3)), UtilXmlIO.ParseDouble(components(7)), UtilXmlIO.ParseDouble(components(11)), UtilXmlIO.ParseDouble(components(15)) _
                                                )
                ' The parent transform is on the left and the node's local matrix on the right.
                ' Matrix products are not commutative, so swapping the operands would apply
                ' transforms in the wrong order.
                currentTransform = currentTransform * matrix

            End If

            For Each childNode As XmlNode In node.SelectNodes("ns1:node", nsmgr)
                result.AddRange(getPolygonsAtNode(xmlDocument, childNode, New Matrix4(currentTransform), nsmgr, materialIdToTransparent))
            Next

            For Each instance_nodeNode As XmlNode In node.SelectNodes("ns1:instance_node", nsmgr)
                Dim id As String = instance_nodeNode.Attributes.ItemOf("url").InnerText.Replace("#", "")
                ' An instance_node refers by url to a node in library_nodes, which is processed as
                ' if it were a child with the current transform.
                Dim target As XmlNode = xmlDocument.SelectSingleNode(String.Format("ns1:COLLADA/ns1:library_nodes/ns1:node[@id='{0}']", id), nsmgr)
                result.AddRange(getPolygonsAtNode(xmlDocument, target, New Matrix4(currentTransform), nsmgr, materialIdToTransparent))
            Next

            For Each node_instance_geometry As XmlNode In node.SelectNodes("ns1:instance_geometry", nsmgr)

                Dim symbolToMaterial As Dictionary(Of String, TriangleMaterial) = New Dictionary(Of String, TriangleMaterial)
                ' bind_material maps the symbol names used inside the geometry to material ids,
                ' and those ids resolve to TriangleMaterial through materialIdToTransparent.
                For Each componentId As XmlNode In node_instance_geometry.SelectNodes("ns1:bind_material/ns1:technique_common/ns1:instance_material", nsmgr)
                    Dim symbol As String = componentId.Attributes.ItemOf("symbol").InnerText
                    Dim targetId As String = componentId.Attributes.ItemOf("target").InnerText.Replace("#", "")
                    symbolToMaterial.Add(symbol, materialIdToTransparent.Item(targetId))
                Next

                Dim geometryId As String = node_instance_geometry.Attributes.ItemOf("url").InnerText.Replace("#", "")

                Dim geometryNode As XmlNode = xmlDocument.SelectSingleNode(String.Format("ns1:COLLADA/ns1:library_geometries/ns1:geometry[@id='{0}']", geometryId), nsmgr)

                ' Keyed by source id, then by element index. Each inner dictionary holds the
                ' positions, normals or texture coordinates of one source, indexed as the p list
                ' refers to them.
                Dim idToVertices As Dictionary(Of String, Dictionary(Of Integer, Vector3D)) = New Dictionary(Of String, Dictionary(Of Integer, Vector3D))

                For Each sourceTagInMesh As XmlNode In geometryNode.SelectNodes("ns1:mesh/ns1:source", nsmgr)

                    Dim sourceId As String = sourceTagInMesh.Attributes.ItemOf("id").InnerText

                    idToVertices.Add(sourceId, New Dictionary(Of Integer, Vector3D))

                    Dim vertexValues() As String = ColladaSceneLoader.middleTwoSpaces(sourceTagInMesh.SelectSingleNode("ns1:float_array", nsmgr).InnerText()).Split(" "c)

                    ' The stride is the count of floats per element, so j walks the float_array
                    ' one element at a time while i counts elements.
                    Dim stride As Integer = CInt(sourceTagInMesh.SelectSingleNode("ns1:technique_common/ns1:accessor", nsmgr).Attributes.ItemOf("stride").InnerText)

                    Dim i As Integer = 0

                    ' For example, float_array "0 0 0 1 0 0" with stride 3 yields {0: (0,0,0), 1:
                    ' (1,0,0)}.
                    For j As Integer = 0 To vertexValues.Count - 1 Step stride
                        Select Case stride
                            Case 3
                                Dim x As Double = UtilXmlIO.ParseDouble(vertexValues(j + 0))
                                Dim y As Double = UtilXmlIO.ParseDouble(vertexValues(j + 1))
                                Dim z As Double = UtilXmlIO.ParseDouble(vertexValues(j + 2))
                                Dim vertex As Vector3D = New Vector3D(x, y, z)

                                idToVertices.Item(sourceId).Add(i, vertex)
                            ' Two-component texture coordinates are stored with z set to 0 so that
                            ' they fit the same Vector3D dictionary.
                            Case 2
                                Dim s As Double = UtilXmlIO.ParseDouble(vertexValues(j + 0))
                                Dim t As Double = UtilXmlIO.ParseDouble(vertexValues(j + 1))
                                Dim coords As Vector3D = New Vector3D(s, t, 0)

                                idToVertices.Item(sourceId).Add(i, coords)
                        End Select

                        i = i + 1
                    Next

                Next

                ' Maps each vertices element id to its inputs, from semantic to source id, such as
                ' "POSITION" to a positions source. A VERTEX input in triangles points here rather
                ' than directly at a float source.
                Dim verticesSources As Dictionary(Of String, Dictionary(Of String, String)) = New Dictionary(Of String, Dictionary(Of String, String))

                For Each verticesTagInMesh As XmlNode In geometryNode.SelectNodes("ns1:mesh/ns1:vertices", nsmgr)

                    Dim verticesId As String = verticesTagInMesh.Attributes.ItemOf("id").InnerText

                    verticesSources.Add(verticesId, New Dictionary(Of String, String))

                    For Each inputNode As XmlNode In verticesTagInMesh.SelectNodes("ns1:input", nsmgr)
                        verticesSources.Item(verticesId).Add(inputNode.Attributes.ItemOf("semantic").InnerText, inputNode.Attributes.ItemOf("source").InnerText.Trim("#"c))
                    Next

                Next

                For Each trianglesInMesh As XmlNode In geometryNode.SelectNodes("ns1:mesh/ns1:triangles", nsmgr)

                    Dim vertexCoords As Dictionary(Of Integer, Vector3D) = Nothing
                    Dim normalCoords As Dictionary(Of Integer, Vector3D) = Nothing
                    Dim texCoords As Dictionary(Of Integer, Vector3D) = Nothing

                    Dim vertCoordsOffset As Integer = 0
                    Dim texCoordsOffset As Integer = 0
                    Dim normCoordsOffset As Integer = 0

                    Dim materialId As String = trianglesInMesh.Attributes.ItemOf("material").InnerText

                    Dim material As TriangleMaterial = Nothing
                    ' A triangles material attribute is normally a symbol bound through
                    ' bind_material. If it is not, it is used directly as a material id, which
                    ' throws when neither lookup knows it.
                    If symbolToMaterial.ContainsKey(materialId) Then
                        material = symbolToMaterial.Item(materialId)
                    Else
                        material = materialIdToTransparent.Item(materialId)
                    End If

                    For Each input As XmlNode In trianglesInMesh.SelectNodes("ns1:input", nsmgr)
                        Dim id As String = input.Attributes.ItemOf("source").InnerText.Trim("#"c)
                        Dim semantic As String = input.Attributes.ItemOf("semantic").InnerText
                        Select Case semantic
                            Case "VERTEX"
                                ' VERTEX is resolved through the vertices element to its POSITION
                                ' source. Any NORMAL listed there shares the VERTEX offset because
                                ' it is indexed by the same p entries.
                                Dim vertCoordsId As String = verticesSources.Item(id).Item("POSITION")
                                vertexCoords = idToVertices.Item(vertCoordsId)
                                vertCoordsOffset = CInt(input.Attributes.ItemOf("offset").InnerText)
                                If verticesSources.Item(id).ContainsKey("NORMAL") Then
                                    Dim normCoordsId As String = verticesSources.Item(id).Item("NORMAL")
                                    normalCoords = idToVertices.Item(normCoordsId)
                                    normCoordsOffset = vertCoordsOffset
                                End If
                            Case "NORMAL"
                                normalCoords = idToVertices.Item(id.Trim("#"c))
                                normCoordsOffset = CInt(input.Attributes.ItemOf("offset").InnerText)
                            Case "TEXCOORD"
                                texCoords = idToVertices.Item(id.Trim("#"c))
                                texCoordsOffset = CInt(input.Attributes.ItemOf("offset").InnerText)
                        End Select
                    Next

                    Dim vertexNumbers() As String = ColladaSceneLoader.middleTwoSpaces(trianglesInMesh.SelectSingleNode("ns1:p", nsmgr).InnerText()).Split(" "c)
                    ' Each vertex occupies highest offset + 1 consecutive entries of p. For
                    ' example, VERTEX at 0, NORMAL at 1 and TEXCOORD at 2 give 3 entries per
                    ' vertex and 9 per triangle. With a single VERTEX input it is 1 and 3.
                    Dim numberOfVerticesBetweenVertexIndices As Integer = Math.Max(vertCoordsOffset, Math.Max(normCoordsOffset, texCoordsOffset)) + 1

                    Dim hasNormals As Boolean = False
                    If normalCoords IsNot Nothing Then
                        hasNormals = True
                    End If

                    Dim hasTextures As Boolean = False
                    If texCoords IsNot Nothing Then
                        hasTextures = True
                    End If

                    ' k moves to the start of each triangle in p. Any leftover entries short of a
                    ' full triangle would be indexed past the array end.
                    For k As Integer = 0 To vertexNumbers.Count - 1 Step 3 * numberOfVerticesBetweenVertexIndices

                        Dim vertex1 As Vector3D = New Vector3D(0, 0, 0)
                        Dim vertex2 As Vector3D = New Vector3D(0, 0, 0)
                        Dim vertex3 As Vector3D = New Vector3D(0, 0, 0)

                        Dim normal1 As Vector3D = New Vector3D(0, 0, 0)
                        Dim normal2 As Vector3D = New Vector3D(0, 0, 0)
                        Dim normal3 As Vector3D = New Vector3D(0, 0, 0)

                        Dim texcoord1 As Vector3D = New Vector3D(0, 0, 0)
                        Dim texcoord2 As Vector3D = New Vector3D(0, 0, 0)
                        Dim texcoord3 As Vector3D = New Vector3D(0, 0, 0)

                        ' offsetInElement steps through the three vertices of the triangle. In the
                        ' 3-per-vertex example it takes 0, 3 and 6, so the second vertex's normal
                        ' index is p(k + 3 + 1).
                        Dim offsetInElement As Integer = 0

                        ' Positions are multiplied by the accumulated node transform. Normals go
                        ' through Matrix4.TransformDirection instead, and texture coordinates are
                        ' not transformed.
                        vertex1 = vertexCoords.Item(CInt(vertexNumbers(k + 0 + vertCoordsOffset))) * currentTransform
                        If hasNormals = True Then
                            normal1 = Matrix4.TransformDirection(normalCoords.Item(CInt(vertexNumbers(k + offsetInElement + normCoordsOffset))), currentTransform)
                        End If
                        If hasTextures = True Then
                            texcoord1 = texCoords.Item(CInt(vertexNumbers(k + offsetInElement + texCoordsOffset)))
                        End If

                        offsetInElement += numberOfVerticesBetweenVertexIndices
                        vertex2 = vertexCoords.Item(CInt(vertexNumbers(k + offsetInElement + vertCoordsOffset))) * currentTransform
                        If hasNormals = True Then
                            normal2 = Matrix4.TransformDirection(normalCoords.Item(CInt(vertexNumbers(k + offsetInElement + normCoordsOffset))), currentTransform)
                        End If
                        If hasTextures = True Then
                            texcoord2 = texCoords.Item(CInt(vertexNumbers(k + offsetInElement + texCoordsOffset)))
                        End If

                        offsetInElement += numberOfVerticesBetweenVertexIndices
                        vertex3 = vertexCoords.Item(CInt(vertexNumbers(k + offsetInElement + vertCoordsOffset))) * currentTransform
                        If hasNormals = True Then
                            normal3 = Matrix4.TransformDirection(normalCoords.Item(CInt(vertexNumbers(k + offsetInElement + normCoordsOffset))), currentTransform)
                        End If
                        If hasTextures = True Then
                            texcoord3 = texCoords.Item(CInt(vertexNumbers(k + offsetInElement + texCoordsOffset)))
                        End If

                        offsetInElement += numberOfVerticesBetweenVertexIndices


                        ' When the mesh has no normals, these are still the zero vectors set
                        ' above, and the averaged normal below is built from them.
                        normal1 = normal1.Normalized()
                        normal2 = normal2.Normalized()
                        normal3 = normal3.Normalized()

                        Dim edge1 As Vector3D = vertex2 - vertex1
                        Dim edge2 As Vector3D = vertex3 - vertex1
                        ' The cross product of the two edges gives the face normal implied by the
                        ' vertex order, using the right-hand rule.
                        Dim crossProduct As Vector3D = New Vector3D(edge1.y * edge2.z - edge1.z * edge2.y, edge1.z * edge2.x - edge1.x * edge2.z, edge1.x * edge2.y - edge1.y * edge2.x)

                        crossProduct = crossProduct.Normalized()

                        Dim currentNormal As Vector3D = (normal1 + normal2 + normal3) / 3

                        ' If both the averaged normal and the face normal were unit length, a sum
                        ' longer than 1 would mean they lie less than 120 degrees apart. Identical
                        ' directions give length 2, and opposite ones give 0.
                        If (currentNormal + crossProduct).Length() > 1 Then 'i.e. the ordering agrees with the normals
                            Dim newTriangle As Triangle = New Triangle(vertex1, vertex2, vertex3, normal1, normal2, normal3, texcoord1, texcoord2, texcoord3, material)
                            result.Add(newTriangle)
                        Else 'need to flip the vertices over
                            ' Swapping the second and third vertex, together with their normals
                            ' and texture coordinates, reverses the winding while keeping each
                            ' vertex's attributes together.
                            Dim newTriangle As Triangle = New Triangle(vertex1, vertex3, vertex2, normal1, normal3, normal2, texcoord1, texcoord3, texcoord2, material)
                            result.Add(newTriangle)
                        End If

                    Next

                Next

            Next

            Return result

        End Function

        ''' <summary>
        ''' One output triangle holding scene-space positions, normalised vertex normals and texture
        ''' coordinates with z set to 0. Its fields can only be set by the constructor.
        ''' </summary>
        Public Class Triangle
            Public ReadOnly Vertex1 As Vector3D = Nothing
            Public ReadOnly Vertex2 As Vector3D = Nothing
            Public ReadOnly Vertex3 As Vector3D = Nothing
            Public ReadOnly Normal1 As Vector3D = Nothing
            Public ReadOnly Normal2 As Vector3D = Nothing
            Public ReadOnly Normal3 As Vector3D = Nothing
            Public ReadOnly TexCoord1 As Vector3D = Nothing
            Public ReadOnly TexCoord2 As Vector3D = Nothing
            Public ReadOnly TexCoord3 As Vector3D = Nothing
            ''' <summary>
            ''' Shared by reference among every triangle whose geometry binds the same material.
            ''' </summary>
            Public ReadOnly Material As TriangleMaterial

            Public Sub New(vertex1In As Vector3D, vertex2In As Vector3D, vertex3In As Vector3D, normal1In As Vector3D, normal2In As Vector3D, normal3In As Vector3D, texcoord1In As Vector3D, texcoord2In As Vector3D, texcoord3In As Vector3D, materialIn As TriangleMaterial)
                Vertex1 = vertex1In
                Vertex2 = vertex2In
                Vertex3 = vertex3In
                Normal1 = normal1In
                Normal2 = normal2In
                Normal3 = normal3In
                TexCoord1 = texcoord1In
                TexCoord2 = texcoord2In
                TexCoord3 = texcoord3In
                Material = materialIn
            End Sub
        End Class

        ''' <summary>
        ''' Surface data read from a COLLADA effect. TextureFileName holds the resolved image path
        ''' when HasTexture is True and is empty otherwise. The only constructor overwrites all four
        ''' field initial values.
        ''' </summary>
        Public Class TriangleMaterial
            Public ReadOnly Colour As Colour = New Colour(1, 1, 1)
            Public ReadOnly HasTexture As Boolean = False
            Public ReadOnly TextureFileName As String
            Public ReadOnly Transparent As Boolean = False

            Public Sub New(colourIn As Colour, hasTextureIn As Boolean, textureFileNameIn As String, transparentIn As Boolean)
                Colour = colourIn
                HasTexture = hasTextureIn
                TextureFileName = textureFileNameIn
                Transparent = transparentIn
            End Sub
        End Class

    End Class
End Namespace
