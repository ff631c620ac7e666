' Holds one coloured line segment decoded from the shared buffer, keeps its depth as the mean z of
' its two ends, and draws it as a single edge. The constructor runs Read, which advances the
' buffer's position past the record and then calls ComputeDepth, so the depth always matches the
' loaded coordinates.
Imports Framework.GenericClasses.Geometry
Imports App.Export
Imports App.Utilities
Imports App.Textures
Imports InteractionEvents

Namespace App.Elements
Friend Class LineElement
	Inherits DrawElement

#Region "Constructori"

	Public Sub New(ByVal buffer As IAudioBuffer, ByVal texture As Integer)
		Me.Read(buffer, texture)
	End Sub
#End Region

#Region "Draw methods"

	Public Overrides Sub ComputeDepth()
		' Mean of the two end depths, e.g. z values 2 and 6 give a depth of 4.
		Me._depth = (_start.z + _end.z) / 2
	End Sub

	Public Overrides Sub FlipY(ByVal y As Double)
		' Mirrors about y/2: with y = 100, a start y of 30 becomes 70 and an end y of 70 becomes
		' 30.
		_start.y = y - _start.y
		_end.y = y - _end.y
	End Sub

	Public Overrides Sub Draw(ByVal graphics As IGeometryDrawer, ByVal manager As OpenGLFont.FontManager, ByVal cache As TextureCache)
		graphics.DrawEdge(_start, _end, _startColour, _endColour)
	End Sub
#End Region

#Region "Privates"

	Private _start As Vector3D
	Private _end As Vector3D
	Private _startColour As Colour
	Private _endColour As Colour

#End Region

#Region "Implement DrawElement Members"

	Public Overrides Sub Read(ByVal buffer As IAudioBuffer, ByVal texture As Integer)
		' Each endpoint takes 11 buffer values: x, y, z, four colour components, then four values
		' that are skipped. A line therefore consumes 22 values in all.
		_start = New Vector3D(buffer.Buffer(buffer.BufferPosition + 0), buffer.Buffer(buffer.BufferPosition + 1), buffer.Buffer(buffer.BufferPosition + 2))

		buffer.BufferPosition = buffer.BufferPosition + 3
		_startColour = New Colour(buffer.Buffer(buffer.BufferPosition + 0), buffer.Buffer(buffer.BufferPosition + 1), buffer.Buffer(buffer.BufferPosition + 2), buffer.Buffer(buffer.BufferPosition + 3), Colour.ColourSpace.OpenGl)

		buffer.BufferPosition = buffer.BufferPosition + 4

		buffer.BufferPosition = buffer.BufferPosition + 4

		_end = New Vector3D(buffer.Buffer(buffer.BufferPosition + 0), buffer.Buffer(buffer.BufferPosition + 1), buffer.Buffer(buffer.BufferPosition + 2))

		buffer.BufferPosition = buffer.BufferPosition + 3
		_endColour = New Colour(buffer.Buffer(buffer.BufferPosition + 0), buffer.Buffer(buffer.BufferPosition + 1), buffer.Buffer(buffer.BufferPosition + 2), buffer.Buffer(buffer.BufferPosition + 3), Colour.ColourSpace.OpenGl)

		buffer.BufferPosition = buffer.BufferPosition + 4

		buffer.BufferPosition = buffer.BufferPosition + 4

		Me.ComputeDepth()
	End Sub
#End Region
End Class
End Namespace
