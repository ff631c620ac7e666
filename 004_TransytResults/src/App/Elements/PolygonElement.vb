' Holds a coloured, optionally textured polygon read from the shared buffer, and draws it as one
' or two triangles. Read fills parallel vertex and colour lists, where the same index in each
' belongs to one corner, and then calls ComputeDepth. Draw and ComputeDepth rely on these lists,
' so Read must have run first, which the constructor ensures.
Imports App.Export
Imports App.Utilities
Imports App.Textures
Imports App.Graphics
Imports InteractionEvents

Namespace App.Elements
Friend Class PolygonElement
	Inherits DrawElement

#Region "Constructor"
	Public Sub New(ByVal buffer As IAudioBuffer, ByVal texture As Integer)
		MyBase.New()
		Me.Read(buffer, texture)
	End Sub
#End Region

#Region "Draw methods"

	''' <summary>
	''' Depth is the mean vertex z, plus 0.1 when a texture id is set; e.g. z values 1, 2 and 3 with
	''' a texture give 2.1. With no vertices the division is 0/0 and the depth becomes NaN.
	''' </summary>
	Public Overrides Sub ComputeDepth()
		Me._depth = 0
		For Each vertex As TexturedVector In _vertices
			Me._depth += vertex.z
		Next
		Me._depth /= _vertices.Count
		If _texture <> 0 Then
			Me._depth += 0.1
		End If
	End Sub

	Public Overrides Sub FlipY(ByVal y As Double)
		For Each vertex As TexturedVector In _vertices
			vertex.y = y - vertex.y
		Next
	End Sub

	Public Overrides Sub Draw(ByVal graphics As IGeometryDrawer, ByVal manager As OpenGLFont.FontManager, ByVal cache As TextureCache)
		' Three corners give one triangle; four are split along the 0–2 diagonal into (0,1,2) and
		' (2,3,0); any other count draws nothing.
		If _vertices.Count = 3 Then
			graphics.DrawFace(_vertices(0), _vertices(1), _vertices(2), _colours(0), _colours(1), _colours(2), _texture, cache)
		ElseIf _vertices.Count = 4 Then
			graphics.DrawFace(_vertices(0), _vertices(1), _vertices(2), _colours(0), _colours(1), _colours(2), _texture, cache)
			graphics.DrawFace(_vertices(2), _vertices(3), _vertices(0), _colours(2), _colours(3), _colours(0), _texture, cache)
		End If
	End Sub
#End Region

#Region "Privates"

    Private _vertices As List(Of TexturedVector)
    Private _colours As List(Of Colour)
    Private _texture As Integer

#End Region

#Region "Parse Buffer"
	Public Overrides Sub Read(ByVal buffer As IAudioBuffer, ByVal texture As Integer)
		_texture = texture

		' Record layout: a vertex count, then for each vertex x, y, z, four colour components and
		' U, V, S, T, i.e. 11 values per vertex after the count.
		Dim num As Integer = CInt(buffer.Buffer(buffer.BufferPosition))
		buffer.BufferPosition = buffer.BufferPosition + 1
		_vertices = New List(Of TexturedVector)
		_colours = New List(Of Colour)

		For i As Integer = 0 To num - 1
			Dim vertex As New TexturedVector(buffer.Buffer(buffer.BufferPosition + 0), buffer.Buffer(buffer.BufferPosition + 1), buffer.Buffer(buffer.BufferPosition + 2))
			buffer.BufferPosition = buffer.BufferPosition + 3
			Dim c As New Colour(buffer.Buffer(buffer.BufferPosition + 0), buffer.Buffer(buffer.BufferPosition + 1), buffer.Buffer(buffer.BufferPosition + 2), buffer.Buffer(buffer.BufferPosition + 3), Colour.ColourSpace.OpenGl)
			buffer.BufferPosition = buffer.BufferPosition + 4


			vertex.U = buffer.Buffer(buffer.BufferPosition + 0)
			vertex.V = buffer.Buffer(buffer.BufferPosition + 1)

			vertex.S = buffer.Buffer(buffer.BufferPosition + 2)
			vertex.T = buffer.Buffer(buffer.BufferPosition + 3)
			buffer.BufferPosition = buffer.BufferPosition + 4

			_vertices.Add(vertex)
			_colours.Add(c)
		Next
		Me.ComputeDepth()
	End Sub
#End Region
End Class
End Namespace
