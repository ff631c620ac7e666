Imports Framework.GenericClasses.Geometry
Imports App.Utilities
Imports DiagramRendering
Imports OpenGL

Namespace App.Views
    ''' <summary>
    ''' Draws the square symbols of the diagram's point items (OD matrices and their locations,
    ''' controller streams, priority junctions): a filled square with an outline and a short label.
    ''' </summary>
    Friend NotInheritable Class NodeSymbolRenderer

        Private Sub New()
        End Sub

        Public Shared Sub DrawSquare(ByVal centre As Vector3D, ByVal halfSize As Double, ByVal fillColour As Colour, ByVal outlineColour As Colour)
            Dim corner1 As New Vector3D(centre.x - halfSize, centre.y - halfSize, centre.z)
            Dim corner2 As New Vector3D(centre.x + halfSize, centre.y - halfSize, centre.z)
            Dim corner3 As New Vector3D(centre.x + halfSize, centre.y + halfSize, centre.z)
            Dim corner4 As New Vector3D(centre.x - halfSize, centre.y + halfSize, centre.z)
            fillColour.ApplyGlColorWithAlpha(1)
            Rendering.GeometryRenderer.DrawQuad(corner1, corner2, corner3, corner4)
            outlineColour.ApplyGlColorWithAlpha(1)
            Rendering.GeometryRenderer.DrawLineLoop(corner1, corner2, corner3, corner4)
        End Sub

        ''' <summary>
        ''' Prints text centred on position, scaled so its height is about size.
        ''' </summary>
        Public Shared Sub DrawLabel(ByVal view As NetconDataBase, ByVal position As Vector3D, ByVal text As String, ByVal size As Double, ByVal colour As Colour)
            If String.IsNullOrEmpty(text) Then
                Return
            End If
            Dim font As OpenGLFont.FontGeneric = view.OpenGLView.FontBold
            Dim height As Double = font.ExtentY(text)
            If height <= 0 Then
                height = 1
            End If
            Dim scale As Double = size / height
            colour.ApplyGlColorWithAlpha(1)
            GL.GLPushMatrix()
            GL.GLTranslated(position.x, position.y, position.z)
            GL.GLScaled(scale, scale, 1)
            font.Print(text, 0, 0, True)
            GL.GLPopMatrix()
        End Sub

        ''' <summary>
        ''' The move of a point item dragged from startInput to endInput, or none when it was not
        ''' hit-selected and not forced.
        ''' </summary>
        Public Shared Function GetPointMove(ByVal item As DiagramElement, ByVal position As Positioning.PositionVector, ByVal forceMove As Boolean, ByVal startInput As ArrowStyling.PickInput, ByVal endInput As ArrowStyling.PickInput) As List(Of App.Interaction.MoveRequest)
            Dim moves As New List(Of App.Interaction.MoveRequest)
            If item.HitSelected OrElse forceMove Then
                Dim offset As Vector3D = endInput.IntersectPoint - startInput.IntersectPoint
                moves.Add(New App.Interaction.MoveRequest(position, item, offset, App.Interaction.Grade.Medium))
            End If
            Return moves
        End Function

    End Class
End Namespace
