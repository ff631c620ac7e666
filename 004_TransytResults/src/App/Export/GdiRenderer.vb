' Renders element geometry onto a GDI+ Graphics surface, which the constructor clears to white.
' Edges become thin lines. Single-colour triangles are filled with a path gradient brush or, when
' a texture id is given, replaced by a bitmap that the nested TextureTriangle resamples and that
' is clipped to the triangle. Labels are drawn under a temporary rotate-and-scale transform, and
' points are ignored.
Imports System.Drawing.Drawing2D
Imports Framework.GenericClasses.Geometry
Imports App.Utilities
Imports App.Textures
Imports App.Graphics

Namespace App.Export
Friend Class GdiRenderer
	Implements IGeometryDrawer


#Region "Privates"
	Private targetGraphics As System.Drawing.Graphics
#End Region


	Public Sub New(ByVal g As System.Drawing.Graphics)
		targetGraphics = g
		g.Clear(Color.White)
	End Sub

	Public Sub Flush()
	End Sub

#Region "IGeometryDrawer Members"

	Sub DrawEdge(ByVal v1 As Vector3D, ByVal v2 As Vector3D, ByVal c1 As Colour, ByVal c2 As Colour) Implements IGeometryDrawer.DrawEdge

		' Only the start colour is used; a pen width of 0 draws the thinnest line the device
		' allows.
		Dim p As New System.Drawing.Pen(c1.GetColor, 0)

		targetGraphics.DrawLine(p, v1.getPoint, v2.getPoint)
		p.Dispose()
		p = Nothing

	End Sub

	Sub DrawPoint(ByVal v As Vector3D, ByVal c As Colour) Implements IGeometryDrawer.DrawPoint


	End Sub

	Sub DrawFace(ByVal v1 As Vector3D, ByVal v2 As Vector3D, ByVal v3 As Vector3D, ByVal c1 As Colour, ByVal c2 As Colour, ByVal c3 As Colour, ByVal texture As Integer, ByVal cache As TextureCache) Implements IGeometryDrawer.DrawFace

		' A face is drawn only when all three corners share the same RGB (alpha may differ);
		' triangles with mixed colours are skipped.
		If c1.RedGdi = c2.RedGdi And c1.GreenGdi = c2.GreenGdi And c1.BlueGdi = c2.BlueGdi Then
			If c1.RedGdi = c3.RedGdi And c1.GreenGdi = c3.GreenGdi And c1.BlueGdi = c3.BlueGdi Then
				Dim CurrentShape(2) As Point
				CurrentShape(0) = v1.getIPoint
				CurrentShape(1) = v2.getIPoint
				CurrentShape(2) = v3.getIPoint

				' Skips triangles whose integer corners all share one X or all share one Y, e.g.
				' (5,1), (5,8), (5,3), since they enclose no area.
				If (CurrentShape(0).X = CurrentShape(1).X And CurrentShape(1).X = CurrentShape(2).X) Or (CurrentShape(0).Y = CurrentShape(1).Y And CurrentShape(1).Y = CurrentShape(2).Y) Then Exit Sub

				Dim gradientBrush As New PathGradientBrush(CurrentShape)
				' The gradient centre is the centroid, coloured with the mean of the three
				' colours; because the RGB values are equal, only the alpha can vary across the
				' fill.
				gradientBrush.CenterPoint = ((v1 + v2 + v3) / 3).getPoint

				gradientBrush.CenterColor = ((c1 / 3 + c2 / 3) + c3 / 3).GetColor
				gradientBrush.SurroundColors = New Color() {c1.GetColor, c2.GetColor, c3.GetColor}
				gradientBrush.FocusScales = New Point(1, 1)
				gradientBrush.WrapMode = WrapMode.Clamp

				If texture > 0 Then
					Dim v(2) As TexturedVector
					v(0) = CType(v1, TexturedVector)
					v(1) = CType(v2, TexturedVector)
					v(2) = CType(v3, TexturedVector)
					' Texture opacity is the mean corner alpha, e.g. 255, 255 and 0 give 170.
					Dim alpha As Integer = CInt((c1.AlphaGdi + c2.AlphaGdi + c3.AlphaGdi) / 3)
					Dim Bmp As Bitmap = cache.FindByUniqueId(texture).bitmap

					' Any failure while building or drawing the textured image is swallowed, so
					' that face is simply left undrawn.
					Try
						Dim rect As Rectangle
						Dim img As Image = CreateTexturedImage(Bmp, v, rect, alpha)

						targetGraphics.DrawImage(img, rect)
						img.Dispose()
					Catch

					End Try
				Else
					targetGraphics.FillPolygon(gradientBrush, CurrentShape)
				End If

				Dim p As New System.Drawing.Pen(c1.GetColor, 0)

				p.Dispose()
				gradientBrush.Dispose()
				gradientBrush = Nothing
			End If
		End If
	End Sub

	''' <summary>
	''' Returns the texture mapped onto the triangle, inside a bitmap the size of the triangle's
	''' bounding box, and sets bounds to where that bitmap belongs on the target; the caller
	''' disposes the returned image.
	''' </summary>
	Private Function CreateTexturedImage(ByVal texture As Bitmap, ByVal vertices() As TexturedVector, ByRef bounds As Rectangle, ByVal alpha As Integer) As Image

		Dim triangle As New TextureTriangle(texture, vertices)

		bounds = triangle.GetBounds()

		' The resampled texture is sized by the two edge lengths, so one texture pixel covers
		' roughly one target pixel along each edge.
		Dim edgeSize As New Size(CInt(triangle.Edge1.Length()), CInt(triangle.Edge2.Length()))
		Dim textureRot As Bitmap = triangle.RenderTexture(edgeSize, alpha)

		'Draw the rotated texture into a second bitmap, clipped to the triangle
		Dim bmpMask As New Bitmap(bounds.Width, bounds.Height, Imaging.PixelFormat.Format32bppPArgb)
		Dim maskGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmpMask)
		Dim points(2) As PointF

		points(0) = (vertices(0) - triangle.GetMin()).getPoint
		points(1) = (vertices(1) - triangle.GetMin()).getPoint
		points(2) = (vertices(2) - triangle.GetMin()).getPoint


		Dim trianglePath As New GraphicsPath
		trianglePath.AddLines(points)

		Dim clipRegion As New Region
		' A new Region is unbounded, so intersecting it with the path leaves exactly the triangle
		' as the clip.
		clipRegion.Intersect(trianglePath)

		maskGraphics.Clip = clipRegion

		' With three points, DrawImage puts the image's top-left corner at points(0), its
		' top-right at points(1) and its bottom-left at points(2), so the bitmap's x axis follows
		' edge 1 and its y axis follows edge 2.
		maskGraphics.DrawImage(textureRot, points)

		maskGraphics.Dispose()
		textureRot.Dispose()

		Return bmpMask
	End Function

	Public Sub DrawLabel(ByVal v1 As Vector3D, ByVal v2 As Vector3D, ByVal c1 As Colour, ByVal txt As String, ByVal textFont As System.Drawing.Font, ByVal justification As Integer) Implements IGeometryDrawer.DrawLabel

		Static i As Integer = 0
		i += 1

		Dim xAxis As New Vector3D(1, 0, 0)


		' Angle between the label line and the x axis in degrees, adjusted by the sign of the y
		' difference so that upward and downward lines get different angles.
		Dim angle As Double = -(v2 - v1).AngleTo(xAxis) * 180 / Math.PI


		If (v2 - v1).y > 0 Then angle = 360 - angle

		Dim length As Double = (v2 - v1).Length()
		Dim Height As Double = targetGraphics.MeasureString(txt, textFont, 9999999, StringFormat.GenericTypographic).Height
		' The text is scaled so that its measured height equals the v1–v2 distance, then rotated
		' 90 degrees from that line. A zero or infinite ratio draws nothing.
		Dim scale As Double = (length / Height)

		If scale <> 0 Then
			If Not Double.IsInfinity(scale) Then
				Dim gs As GraphicsState = targetGraphics.Save()
				targetGraphics.TranslateTransform(CSng(v1.x), CSng(v1.y))

				targetGraphics.RotateTransform(CSng(angle + 90))
				targetGraphics.ScaleTransform(CSng(scale), CSng(scale))
				targetGraphics.TranslateTransform(0, -textFont.Height)

				Dim s As Single = targetGraphics.MeasureString(txt, textFont, 999999, StringFormat.GenericTypographic).Width
				' Justification 0 centres the text on v1 and 1 ends it at v1; any other value
				' starts the text at v1.
				If justification = 0 Then
					targetGraphics.TranslateTransform(-s / 2, 0)
				ElseIf justification = 1 Then
					targetGraphics.TranslateTransform(-s, 0)

				End If

				Dim textBrush As New SolidBrush(c1.GetColor)
				targetGraphics.DrawString(txt, textFont, textBrush, 0, 0, StringFormat.GenericTypographic)

				textBrush.Dispose()
				textBrush = Nothing

				targetGraphics.Restore(gs)
			End If
		End If

	End Sub

#End Region



#Region "Private classes"

	''' <summary>
	''' Maps texture UVs onto a triangle with textured corners. Edges are measured from corner 0,
	''' and a position (s, t) stands for corner0 + s·edge1 + t·edge2.
	''' </summary>
	Private Class TextureTriangle
		Public Sub New(ByVal bmp As Bitmap, ByVal points() As TexturedVector)
			SetBitmap(bmp)
			_edge1 = points(1) - points(0)
			_edge2 = points(2) - points(0)
			_vertices = points
		End Sub

		Private _bitmap As Bitmap
		Private Sub SetBitmap(ByVal newBitmap As Bitmap)
			_bitmap = newBitmap
		End Sub

		Private _vertices() As TexturedVector
		Private _edge1 As TexturedVector
		Private _edge2 As TexturedVector

		Function SampleColor(ByVal position As Vector3D) As Color

			Dim bitmapSize As Size = Me._bitmap.Size
			Dim result As Color

			' Computes the UV at the parametric point, then flips V because bitmap rows run
			' downward. E.g. corner UV (0,0), edge UVs (1,0) and (0,1) and position (0.5, 0.25) on
			' a 200×100 bitmap read pixel (100, 75).
			Dim offset1 As Vector3D = _edge1.UV * position.x
			Dim offset2 As Vector3D = _edge2.UV * position.y
			Dim Vec2D As Vector3D = _vertices(0).UV + offset1 + offset2
			Dim Vec2DInv As New Vector3D(Vec2D.x, (1 - Vec2D.y))
			Dim PointOnBitmap As New Point(CInt(Vec2DInv.x * _bitmap.Width), CInt(Vec2DInv.y * _bitmap.Height))
			' UVs outside the unit square give Transparent instead of throwing.
			If PointOnBitmap.X < Me._bitmap.Width And PointOnBitmap.X >= 0 And PointOnBitmap.Y < Me._bitmap.Height And PointOnBitmap.Y >= 0 Then
				result = Me._bitmap.GetPixel(PointOnBitmap.X, PointOnBitmap.Y)
			Else
				result = Color.Transparent
			End If

			Return result

		End Function

		Function RenderTexture(ByVal textureSize As Size, ByVal alpha As Integer) As Bitmap
			Dim bmp As New Bitmap(textureSize.Width, textureSize.Height, Imaging.PixelFormat.Format32bppPArgb)
			Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
			Dim d As New Vector3D(1 / textureSize.Width, 1 / textureSize.Height)
			Dim i As Double
			' Walks the unit triangle s + t < 1 one output pixel at a time; because t only grows,
			' the inner loop stops at the first point past the hypotenuse.
			For i = 0 To 1 Step d.x
				For j As Double = 0 To 1 Step d.y
					If Not (i + j < 1) Then Exit For

					Dim scaled As New Vector3D(i * textureSize.Width, j * textureSize.Height)


					Dim p As Point = scaled.getIPoint
					If p.X < bmp.Width And p.Y < bmp.Height Then
						Dim texel As Color = SampleColor(New Vector3D(i, j))

						' Fully transparent texels are left unset; all others take the face's
						' averaged alpha in place of their own.
						If Not texel = Color.Transparent And Not texel.A = 0 Then
							bmp.SetPixel(p.X, p.Y, Color.FromArgb(alpha, texel))
						End If
					End If
				Next
			Next
			g.Dispose()
			Return bmp
		End Function

		Public ReadOnly Property Edge1() As TexturedVector
			Get
				Return _edge1
			End Get
		End Property

		Public ReadOnly Property Edge2() As TexturedVector
			Get
				Return _edge2
			End Get
		End Property

		Public Function GetMin() As Vector3D
			Dim minX As Double = _vertices(0).x
			Dim minY As Double = _vertices(0).y

			If _vertices(1).x < minX Then
				minX = _vertices(1).x
			End If
			If _vertices(1).y < minY Then
				minY = _vertices(1).y
			End If

			If _vertices(2).x < minX Then
				minX = _vertices(2).x
			End If
			If _vertices(2).y < minY Then
				minY = _vertices(2).y
			End If
			Return New Vector3D(minX, minY)
		End Function

		Public Function GetMax() As Vector3D
			Dim maxX As Double = _vertices(0).x
			Dim maxY As Double = _vertices(0).y

			If _vertices(1).x > maxX Then
				maxX = _vertices(1).x
			End If
			If _vertices(1).y > maxY Then
				maxY = _vertices(1).y
			End If

			If _vertices(2).x > maxX Then
				maxX = _vertices(2).x
			End If
			If _vertices(2).y > maxY Then
				maxY = _vertices(2).y
			End If
			Return New Vector3D(maxX, maxY)
		End Function

		Function GetBounds() As Rectangle
			GetMin()
			Dim bounds As New Rectangle

			bounds.Location = Me.GetMin().getIPoint
			bounds.Size = New Size((Me.GetMax() - Me.GetMin()).getIPoint)
			Return bounds
		End Function

	End Class
#End Region

End Class
End Namespace
