' Draws one yellow, black-outlined direction arrow at a given length along a line, using two
' prebuilt OpenGL display lists held by the BendArrowRenderer. Each entry point finds the segment
' at that length and draws nothing unless the segment has state 4. It then derives an opacity from
' the parent's level of that state and wraps the display-list calls in a translate, rotate and
' scale of the modelview matrix. DrawArrow is DrawArrowScaled with a zero offset.
Imports Framework.GenericClasses.Geometry
Imports App.Utilities
Imports DiagramRendering
Imports DiagramNodes
Imports OpenGL

Namespace App.Interaction
Friend Class ArrowRenderer
   Public Shared Sub DrawArrow(ByVal distance As Double, ByVal movementStream As BendingLine, ByVal data As BendArrowRenderer)
      DrawArrowScaled(distance, movementStream, 0.0R, data)
   End Sub

   Public Shared Sub DrawArrowScaled(ByVal distance As Double, ByVal movementStream As BendingLine, ByVal poc As Double, ByVal data As BendArrowRenderer)
      Dim position As NetconLineSegment = movementStream.GetSegmentAtLength(distance)

      If position.HasState(4) Then 'arrow should be drawn
         Dim negLevel As Integer = movementStream.Parent.GetStateLevel(4)

         ' Opacity drops by one eighth per level and never goes below 0.2. Level 2 gives 1 - 2/8 =
         ' 0.75, and level 7 gives 0.125, which is raised to 0.2. The value becomes the fourth
         ' component of both colours.
         Dim dashLength As Double = 1 - (negLevel / 8)
         dashLength = Math.Max(dashLength, 0.2R)

         Dim bodyColor As New Colour(1, 1, 0, dashLength, Colour.ColourSpace.OpenGl)
         Dim outlineColor As New Colour(0, 0, 0, dashLength, Colour.ColourSpace.OpenGl)
         If movementStream.Parent.HasState(1) Then
            bodyColor = bodyColor.BlendWithWhite()
            outlineColor = outlineColor.BlendWithWhite()
         End If

         Dim pos As Vector3D = position.GetOffsetPoint(distance, PositionMode.Exact, poc).Position

         Dim dir As Vector3D = position.VectorDirection()
         Dim perp As Vector3D = position.VectorPerpendicular()

         ' The signed angle from +Y is converted to degrees and turned a further 90, then used to
         ' rotate the display-list geometry about Z so it follows the segment direction.
         Dim angle As Double = dir.SignedAngleX(New Vector3D(0, 1, 0))

         ' Push and pop keep this arrow's translate, rotate and 8 by 4 scale local, so drawing
         ' done afterwards is unaffected.
         GL.GLPushMatrix()
         GL.GLTranslated(pos.x, pos.y, pos.z)
         GL.GLRotated(Vector3D.RadiansToDegrees(angle) + 90, 0, 0, 1)
         GL.GLScaled(8, 4, 1)

         bodyColor.ApplyGlColor()
         data.ArrowBodyDisplayList.Call()

         ' Each display list is preceded by its own ApplyGlColor, because that call sets the
         ' current colour the next list is drawn with.
         outlineColor.ApplyGlColor()
         data.ArrowOutlineDisplayList.Call()

         GL.GLPopMatrix()
      End If
   End Sub

   Public Shared Sub DrawArrowVariant(ByVal distance As Double, ByVal laneStream As BendingLineView, ByVal poc As Double, ByVal data As BendArrowRenderer)
      Dim position As NetconSegment = laneStream.GetSegmentAtPosition(distance)

      If position.HasState(4) Then 'arrow should be drawn
         Dim negLevel As Integer = laneStream.Parent.GetStateLevel(4)

         Dim dashLength As Double = 1 - (negLevel / 8)
         dashLength = Math.Max(dashLength, 0.2R)

         Dim bodyColor As New Colour(1, 1, 0, dashLength, Colour.ColourSpace.OpenGl)
         Dim outlineColor As New Colour(0, 0, 0, dashLength, Colour.ColourSpace.OpenGl)

         ' The view's segment returns position and direction together in one frame; unlike
         ' DrawArrowScaled, these colours are never blended with white.
         Dim positionAndUpVector As LineFrame = position.PointAtOffset(distance, PositionMode.Exact, poc)

         Dim pos As Vector3D = positionAndUpVector.Position
         Dim dir As Vector3D = positionAndUpVector.DirectionVector
         Dim perp As Vector3D = positionAndUpVector.PerpendicularVector
         Dim angle As Double = dir.SignedAngleX(New Vector3D(0, 1, 0))

         GL.GLPushMatrix()
         GL.GLTranslated(pos.x, pos.y, pos.z)
         GL.GLRotated(Vector3D.RadiansToDegrees(angle) + 90, 0, 0, 1)
         GL.GLScaled(8, 4, 1)

         bodyColor.ApplyGlColor()
         data.ArrowBodyDisplayList.Call()

         outlineColor.ApplyGlColor()
         data.ArrowOutlineDisplayList.Call()

         GL.GLPopMatrix()
      End If
   End Sub
End Class
End Namespace
