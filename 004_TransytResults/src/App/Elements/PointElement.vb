' Builds a drawable point from a shared buffer and draws it. Reading advances the buffer's cursor,
' so the next element reads from the slot where this record ends.
Imports Framework.GenericClasses.Geometry
Imports App.Export
Imports App.Utilities
Imports App.Textures
Imports InteractionEvents

Namespace App.Elements
''' <summary>
''' Record: 3 position + 4 colour = 7 slots. The texture argument is ignored.
''' </summary>
Friend Class PointElement
	Inherits DrawElement

#Region "Privates"

	Private _position As Vector3D
	Private _colour As Colour

#End Region


	''' <summary>
	''' Reads at once, so the buffer's cursor must already sit on this record's first slot.
	''' </summary>
	Public Sub New(ByVal buffer As IAudioBuffer, ByVal texture As Integer)
		MyBase.New()
		Me.Read(buffer, texture)


	End Sub

	Public Overrides Sub ComputeDepth()
		' The depth is the point's own z.
		Me._depth = (_position.z)

	End Sub

	Public Overrides Sub FlipY(ByVal y As Double)
		' Mirrors about y/2; z, and so the depth, is unchanged.
		_position.y = y - _position.y
	End Sub

	Public Overrides Sub Draw(ByVal graphics As IGeometryDrawer, ByVal manager As OpenGLFont.FontManager, ByVal cache As TextureCache)
		graphics.DrawPoint(_position, _colour)
	End Sub

#Region "Implement DrawElement Members"

	Public Overrides Sub Read(ByVal buffer As IAudioBuffer, ByVal texture As Integer)
		' For example, with the cursor at 10, the position comes from slots 10–12 and the colour
		' from 13–16, and the cursor ends at 17.
		_position = New Vector3D(buffer.Buffer(buffer.BufferPosition + 0), buffer.Buffer(buffer.BufferPosition + 1), buffer.Buffer(buffer.BufferPosition + 2))
		buffer.BufferPosition = buffer.BufferPosition + 3


		_colour = New Colour(buffer.Buffer(buffer.BufferPosition + 0), buffer.Buffer(buffer.BufferPosition + 1), buffer.Buffer(buffer.BufferPosition + 2), buffer.Buffer(buffer.BufferPosition + 3), Colour.ColourSpace.OpenGl)

		buffer.BufferPosition = buffer.BufferPosition + 4


		' Run after every read, so the depth matches the z just read.
		Me.ComputeDepth()
	End Sub
#End Region
End Class
End Namespace
