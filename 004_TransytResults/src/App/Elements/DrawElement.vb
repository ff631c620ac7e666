' Base for drawable primitives that are read from a numeric buffer, given a depth, mirrored
' vertically and drawn through an IGeometryDrawer; subclasses set _depth in ComputeDepth so that
' instances can be ordered.
Imports App.Export
Imports App.Textures
Imports InteractionEvents

Namespace App.Elements
Friend MustInherit Class DrawElement
	Implements IComparable


#Region "Fields"
	Public _depth As Double = 0
#End Region


#Region "Methods"
	Protected Sub New()

	End Sub


	''' <summary>
	''' Never returns 0: a larger _depth orders first, and equal depths give -1.
	''' </summary>
	Private Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
		If (CType(obj, DrawElement)._depth > Me._depth) Then
			Return 1
		End If
		Return -1
	End Function

#End Region

	Public MustOverride Sub Draw(ByVal graphics As IGeometryDrawer, ByVal manager As OpenGLFont.FontManager, ByVal cache As TextureCache)
	Public MustOverride Sub FlipY(ByVal y As Double)
	Public MustOverride Sub ComputeDepth()
	Public MustOverride Sub Read(ByVal buffer As IAudioBuffer, ByVal texture As Integer)

End Class
End Namespace
