' Draws a gauge beside a diagram segment with OpenGL. Each DrawGauge overload flips the fractions
' when reverse is set, finds the line frames at the start and end fractions, and passes them to
' DrawQuad with the segment's perpendicular and whether the segment holds state 1. DrawQuad fills
' a four-cornered band between the two frames, then outlines it in black.
Imports Framework.GenericClasses.Geometry
Imports App.Utilities
Imports DiagramRendering
Imports DiagramNodes

Namespace TRANSYTNetcon.Netcon.ViewDataNS
    ''' <summary>
    ''' Draws a gauge bar beside a segment of the diagram: a filled quad with a black outline
    ''' running from startFraction to endFraction of the segment. The offsets and widths are across
    ''' the segment, in tenths of a drawing unit.
    ''' </summary>
    Friend NotInheritable Class GaugeRenderer

        ''' <summary>
        ''' Only shared members are used; the private constructor stops instances being made.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared Sub DrawGauge(ByVal segment As NetconLineSegment, ByVal colour As Colour, ByVal startOffset As Double, ByVal endOffset As Double, ByVal startWidth As Double, ByVal endWidth As Double, ByVal startFraction As Double, ByVal endFraction As Double, ByVal reverse As Boolean)
            If reverse Then
                ' For example, fractions 0.2 and 0.5 become 0.5 and 0.8, so the same stretch is
                ' measured from the other end.
                ReverseFractions(startFraction, endFraction)
            End If
            Dim startFrame As LineFrame = segment.LineSegment.GetPositionAt(startFraction, PositionMode.ExtendStart)
            Dim endFrame As LineFrame = segment.LineSegment.GetPositionAt(endFraction, PositionMode.ExtendEnd)
            ' State 1 on the segment makes DrawQuad blend both the fill and the outline with
            ' white.
            DrawQuad(segment.HasState(1, Nothing), segment.VectorPerpendicular, startFrame, endFrame, colour, startOffset, endOffset, startWidth, endWidth)
        End Sub

        Public Shared Sub DrawGauge(ByVal segment As NetconSegment, ByVal colour As Colour, ByVal startOffset As Double, ByVal endOffset As Double, ByVal startWidth As Double, ByVal endWidth As Double, ByVal startFraction As Double, ByVal endFraction As Double, ByVal reverse As Boolean)
            If reverse Then
                ReverseFractions(startFraction, endFraction)
            End If
            Dim startFrame As LineFrame = segment.LineSegment.GetPointAt(startFraction, PositionMode.ExtendStart)
            Dim endFrame As LineFrame = segment.LineSegment.GetPointAt(endFraction, PositionMode.ExtendEnd)
            ' This overload differs from the one above only in the segment type and in finding its
            ' frames with GetPointAt.
            DrawQuad(segment.HasState(1, Nothing), segment.VectorPerpendicular, startFrame, endFrame, colour, startOffset, endOffset, startWidth, endWidth)
        End Sub

        ''' <summary>
        ''' Reversal measures the fractions from the far end: [a, b] becomes [1 - b, 1 - a].
        ''' </summary>
        Private Shared Sub ReverseFractions(ByRef startFraction As Double, ByRef endFraction As Double)
            ' The old end is kept first, so both new values come from the original pair rather
            ' than from a half-changed one.
            Dim temp As Double = endFraction
            endFraction = 1 - startFraction
            startFraction = 1 - temp
        End Sub

        ''' <summary>
        ''' Nothing is drawn when either frame cannot be found. A highlighted segment blends both
        ''' colours towards white.
        ''' </summary>
        Private Shared Sub DrawQuad(ByVal highlighted As Boolean, ByVal perpendicular As Vector3D, ByVal startFrame As LineFrame, ByVal endFrame As LineFrame, ByVal colour As Colour, ByVal startOffset As Double, ByVal endOffset As Double, ByVal startWidth As Double, ByVal endWidth As Double)
            If startFrame Is Nothing OrElse endFrame Is Nothing Then
                Return
            End If

            Dim borderColour As New Colour(0, 0, 0, 1, Colour.ColourSpace.OpenGl)
            If highlighted Then
                colour = colour.BlendWithWhite()
                borderColour = borderColour.BlendWithWhite()
            End If

            ' Corners 1 and 2 lie across the start frame at the offset and at offset plus width;
            ' for example, startOffset 10 and startWidth 20 put them 1 and 3 units out.
            Dim corner1 As Vector3D = startFrame.Position + perpendicular * (startOffset * 0.1)
            Dim corner2 As Vector3D = corner1 + perpendicular * (startWidth * 0.1)
            ' Corners 4 and 3 mirror 1 and 2 at the end frame, so the order 1, 2, 3, 4 runs round
            ' the band without crossing itself.
            Dim corner4 As Vector3D = endFrame.Position + perpendicular * (endOffset * 0.1)
            Dim corner3 As Vector3D = corner4 + perpendicular * (endWidth * 0.1)

            ' The fill is drawn before the outline, so the outline lies on top of it.
            colour.ApplyGlColor()
            OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
            OpenGL.GL.GLNormal3d(0, 0, 1)
            OpenGL.GL.GLVertex3d(corner1.x, corner1.y, corner1.z)
            OpenGL.GL.GLVertex3d(corner2.x, corner2.y, corner2.z)
            OpenGL.GL.GLVertex3d(corner3.x, corner3.y, corner3.z)
            OpenGL.GL.GLVertex3d(corner4.x, corner4.y, corner4.z)
            OpenGL.GL.GLEnd()

            ' The border is drawn with alpha 1, so it shows fully even when the fill colour
            ' carries a lower alpha.
            borderColour.ApplyGlColorWithAlpha(1)
            OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
            OpenGL.GL.GLNormal3d(0, 0, 1)
            OpenGL.GL.GLVertex3d(corner1.x, corner1.y, corner1.z)
            OpenGL.GL.GLVertex3d(corner2.x, corner2.y, corner2.z)
            OpenGL.GL.GLVertex3d(corner3.x, corner3.y, corner3.z)
            OpenGL.GL.GLVertex3d(corner4.x, corner4.y, corner4.z)
            OpenGL.GL.GLEnd()
        End Sub

    End Class
End Namespace
