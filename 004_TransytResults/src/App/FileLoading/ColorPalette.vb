Imports System.Drawing

Namespace App.FileLoading
''' <summary>
''' The colours and text drawing shared by the data screens, grids, reports and diagrams.
''' </summary>
Friend Class ColorPalette

    ''' <summary>
    ''' Background of a result field whose results are up to date.
    ''' </summary>
    Public Shared ReadOnly UpToDateResultColor As Color = Color.FromArgb(225, 245, 225)

    ''' <summary>
    ''' Background of a result field whose results are out of date.
    ''' </summary>
    Public Shared ReadOnly OutOfDateResultColor As Color = Color.FromArgb(250, 225, 225)

    Public Shared Function GetReadOnlyBackColour() As Color
        Return SystemColors.Control
    End Function

    ''' <summary>
    ''' The colour that marks an output (result) field.
    ''' </summary>
    Public Shared Function GetOutputColor() As Color
        Return UpToDateResultColor
    End Function

    Public Shared Function MeasureText(ByVal text As String, ByVal font As Font) As SizeF
        Using bitmap As New Bitmap(1, 1)
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)
                Return MeasureText(text, font, g)
            End Using
        End Using
    End Function

    Public Shared Function MeasureText(ByVal text As String, ByVal font As Font, ByVal g As System.Drawing.Graphics) As SizeF
        Return g.MeasureString(text, font)
    End Function

    ''' <summary>
    ''' fraction 0 gives the first colour, 1 the second.
    ''' </summary>
    Public Shared Function BlendColors(ByVal first As Color, ByVal second As Color, ByVal fraction As Double) As Color
        Dim mix = Function(a As Integer, b As Integer) CInt(Math.Round(a + (b - a) * fraction))
        Return Color.FromArgb(mix(first.A, second.A), mix(first.R, second.R), mix(first.G, second.G), mix(first.B, second.B))
    End Function

    ''' <summary>
    ''' Draws the text centred between left and right, with its top at y.
    ''' </summary>
    Public Shared Sub DrawLabel(ByVal g As System.Drawing.Graphics, ByVal text As String, ByVal font As Font, ByVal brush As Brush, ByVal left As Integer, ByVal right As Integer, ByVal y As Integer)
        Dim size As SizeF = g.MeasureString(text, font)
        g.DrawString(text, font, brush, CSng((left + right) / 2.0 - size.Width / 2.0), y)
    End Sub

    ''' <summary>
    ''' Black text on light backgrounds, white on dark ones.
    ''' </summary>
    Public Shared Function GetTextColour(ByVal background As App.Utilities.Colour) As App.Utilities.Colour
        Dim c As Color = background.GetColor
        Dim luminance As Double = 0.299 * c.R + 0.587 * c.G + 0.114 * c.B
        If luminance > 128 Then Return New App.Utilities.Colour(Color.Black)
        Return New App.Utilities.Colour(Color.White)
    End Function

End Class
End Namespace
