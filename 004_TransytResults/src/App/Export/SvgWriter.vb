' Writes the same geometry calls as an SVG document to a file. The constructor creates or
' overwrites the file and writes the header and the opening svg tag. Each draw call appends one
' element, and Close writes the closing tag and closes the streams, so Close must follow the last
' draw for the file to be complete. Numbers are formatted with the invariant culture; textures and
' points are ignored.
Imports System.IO
Imports Framework.GenericClasses.Geometry
Imports App.Utilities
Imports App.Textures

Namespace App.Export
Friend Class SvgWriter
	Implements IGeometryDrawer


#Region "Privates"
	Private classfile As FileStream
	Private sw As StreamWriter
	''' <summary>SVG readers take numbers with a decimal point, whatever the user's culture.</summary>
	Private Shared ReadOnly Invariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
#End Region


	Public Sub New(ByVal filename As String)
		MyBase.New()
		classfile = New FileStream(filename, FileMode.Create)

		sw = New StreamWriter(classfile)

		sw.WriteLine("<?xml version='1.0' standalone='no'?>")
		sw.WriteLine("<!DOCTYPE svg PUBLIC '-//W3C//DTD SVG 20001102//EN' 'svg-20001102.dtd'>")
		sw.WriteLine("<svg width='1000' height='1080' viewBox='-150 -150 1520 1580' xmlns:xlink='http://www.w3.org/1999/xlink' version='1.1' xmlns='http://www.w3.org/2000/svg'>")
		sw.WriteLine("<desc>Produced by TRANSYT 13 </desc>")
	End Sub

	Public Sub Close()
		sw.WriteLine("</svg>")
		sw.Close()
		classfile.Close()
	End Sub

#Region "IGeometryDrawer Members"

	Sub DrawEdge(ByVal v1 As Vector3D, ByVal v2 As Vector3D, ByVal c1 As Colour, ByVal c2 As Colour) Implements IGeometryDrawer.DrawEdge

		' An SVG path has only one stroke colour, so the two end colours are averaged half and
		' half.
		Dim c As Color = (c1 / 2 + c2 / 2).GetColor


		sw.WriteLine("<path d='M" & v1.x.ToString(Invariant) & "," & v1.y.ToString(Invariant) & " L" & v2.x.ToString(Invariant) & "," & v2.y.ToString(Invariant) & "' style=' fill:none; stroke:rgb(" & CStr(c.R) & "," & CStr(c.G) & "," & CStr(c.B) & "); stroke-width:0.50;'/>")
	End Sub

	Sub DrawPoint(ByVal v As Vector3D, ByVal c As Colour) Implements IGeometryDrawer.DrawPoint


	End Sub

    Sub DrawLabel(ByVal v1 As Vector3D, ByVal v2 As Vector3D, ByVal c1 As Colour, ByVal txt As String, ByVal textFont As System.Drawing.Font, ByVal justification As Integer) Implements IGeometryDrawer.DrawLabel
        Dim xAxis As New Vector3D(1, 0, 0)
        ' Same angle as the GDI+ label, turned 90 degrees so the text runs across the v1–v2 line.
        Dim angle As Double = -(v2 - v1).AngleTo(xAxis) * 180 / Math.PI
        If (v2 - v1).y > 0 Then
            angle = 360 - angle
        End If
        angle += 90
        Dim length As Double = (v2 - v1).Length()
        ' Font size is the v1–v2 length divided by 1.2, e.g. a length of 12 gives size 10; a zero
        ' or infinite size writes nothing.
        Dim scale As Double = (length / 1.2)

        If scale <> 0 Then
            If Not Double.IsInfinity(scale) Then
                Dim x As Integer = CInt(v1.x)
                ' The baseline is lifted by a quarter of the font size before the rotation about
                ' v1 is applied.
                Dim y As Integer = CInt(v1.y - (scale / 4))
                Dim txtJustification As String = " text-anchor='middle' "
                ' Only 1 gives end anchoring; 0 and every other value centre the text.
                If justification = 1 Then txtJustification = " text-anchor='end' "
                Dim txtBold As String = ""
                ' Marked bold only when the style is exactly Bold, so Bold combined with Italic is
                ' not marked.
                If textFont.Style = FontStyle.Bold Then txtBold = " font-weight='bold' "

                Dim svgtext As String = String.Format(Invariant, "<text x='{0}' y='{1}'  {12} fill='rgb({8},{9},{10})' font-family='{3}' font-size='{4}' transform='rotate({5} {6},{7})' {11}>{2}</text>", x, y, txt, textFont.FontFamily.Name, scale, angle, v1.x, v1.y, CInt(c1.RedGdi), CInt(c1.GreenGdi), CInt(c1.BlueGdi), txtBold, txtJustification)
                sw.WriteLine(svgtext)

            End If
        End If

    End Sub

	Sub DrawFace(ByVal v1 As Vector3D, ByVal v2 As Vector3D, ByVal v3 As Vector3D, ByVal c1 As Colour, ByVal c2 As Colour, ByVal c3 As Colour, ByVal texture As Integer, ByVal cache As TextureCache) Implements IGeometryDrawer.DrawFace


		' Only faces whose three corners share both RGB and alpha are written; any other face
		' produces no output.
		If c1.RedGdi = c2.RedGdi And c1.GreenGdi = c2.GreenGdi And c1.BlueGdi = c2.BlueGdi Then
			If c1.RedGdi = c3.RedGdi And c1.GreenGdi = c3.GreenGdi And c1.BlueGdi = c3.BlueGdi Then
				If c1.AlphaGdi = c2.AlphaGdi And c1.AlphaGdi = c3.AlphaGdi Then
					Dim c As Color = ((c1 / 3 + c2 / 3) + c3 / 3).GetColor

					' Opacity is alpha divided by 255, e.g. 51 gives 0.2.
					sw.WriteLine("<path d='M" & v1.x.ToString(Invariant) & "," & v1.y.ToString(Invariant) & " L" & v2.x.ToString(Invariant) & "," & v2.y.ToString(Invariant) & " L" & v3.x.ToString(Invariant) & "," & v3.y.ToString(Invariant) & " z'  fill='rgb(" & CStr(c.R) & "," & CStr(c.G) & "," & CStr(c.B) & ")' fill-opacity='" & (c.A / 255).ToString(Invariant) & "'  stroke='none'  />")

				End If
			End If
		End If
	End Sub

#End Region


End Class
End Namespace
