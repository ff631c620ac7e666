' Draws the ground plane behind the diagram: a large pale quad for the perspective camera and, for
' the flythrough camera with the grid option on, a line grid with darker major lines.
' UpdateExtents runs at construction and on each ComputeLayout. It projects the screen corners
' onto the z = 0 plane, widens the stored extents when the view outgrows them and rescales the
' spacing in factors of ten to keep the line count in range. It raises the grid's rebuild event
' whenever anything changed. DrawDisplayList2D only reads the cached extents and spacing that
' UpdateExtents leaves behind.
Imports App.Utilities
Imports App.Geometry
Imports App.FileLoading
Imports Flythrough
Imports DiagramNodes
Imports Framework.GenericClasses.Geometry

Namespace DiagramRendering
    Public Class GridOverlay
        Inherits ViewObjectBase

        Private _parentWorld As WorldOverlay
        Private _netconData As NetconDataBase
        ''' <summary>
        ''' Current line spacing; it starts at the grid settings' spacing, changes only by factors
        ''' of ten and never drops below that base.
        ''' </summary>
        Private _spacing As Double
        ''' <summary>
        ''' Grid bounds on the z = 0 plane, snapped to multiples of _spacing; both start at the
        ''' origin, so any view reaching past it on either side triggers a refresh.
        ''' </summary>
        Private _minExtent As New Vector3D(0, 0, 0)
        Private _maxExtent As New Vector3D(0, 0, 0)

        Public Overrides ReadOnly Property Parent As DiagramElement
            Get
                Return _parentWorld
            End Get
        End Property

        Public ReadOnly Property ParentWorld As WorldOverlay
            Get
                Return _parentWorld
            End Get
        End Property

        Protected Overrides ReadOnly Property NetconData As NetconDataBase
            Get
                Return _netconData
            End Get
        End Property

        Public ReadOnly Property DoGrid As GridSettings
            Get
                Return _diagramObject
            End Get
        End Property

        Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal parentIn As WorldOverlay, ByVal gridIn As GridSettings)
            MyBase.New(netconDataIn, gridIn)

            _parentWorld = parentIn
            _netconData = netconDataIn

            _spacing = DoGrid.Spacing

            UpdateExtents()

        End Sub

        Protected Overrides Sub ClearReferences()

            MyBase.ClearReferences()

            _parentWorld = Nothing
            _netconData = Nothing

        End Sub

        Protected Overrides ReadOnly Property HasDisplayList2D As Boolean
            Get
                Return True
            End Get
        End Property
        Protected Overrides ReadOnly Property HasDisplayList3D As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Sub UpdateCollisionBounds()
        End Sub

        Protected Overrides Sub DrawOverlay()
        End Sub

        Protected Overrides Sub DrawDisplayList3D()
        End Sub

        Protected Overrides Sub DrawOverlay3D()
        End Sub

        Protected Overrides Sub DrawDisplayList2D()

            ' The fill quad spans ±100000 units at z = 0, so this backdrop does not depend on the
            ' cached extents.
            If TypeOf (NetconData.Camera) Is PerspectiveCamera Then

                ' Fill back face
                OpenGL.GL.GLColor3f(0.9, 1, 0.9)
                OpenGL.GL.GLNormal3d(0, 0, 1)
                OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
                OpenGL.GL.GLVertex3d(-100000, -100000, 0)
                OpenGL.GL.GLVertex3d(100000, -100000, 0)
                OpenGL.GL.GLVertex3d(100000, 100000, 0)
                OpenGL.GL.GLVertex3d(-100000, 100000, 0)
                OpenGL.GL.GLEnd()

            End If

            If TypeOf (NetconData.Camera) Is FlythroughCamera Then
                If NetconData.GraphicsOptions.GridSetting.Value = True Then
                    ' Lines per axis: with extents -30 to 50 and spacing 1, lineCountX is 80 and
                    ' the loop draws 81 lines.
                    Dim lineCountX As Integer = CInt((_maxExtent.x - _minExtent.x) / _spacing)
                    Dim lineCountY As Integer = CInt((_maxExtent.y - _minExtent.y) / _spacing)
                    ' Index of the line at the origin: lineCountX - maxX/spacing equals
                    ' -minX/spacing, which is 30 in the example above, the line at x = 0.
                    Dim minXmult10 As Integer = CInt(lineCountX - _maxExtent.x / _spacing)
                    Dim minYmult10 As Integer = CInt(lineCountY - _maxExtent.y / _spacing)

                    OpenGL.GL.GLLineWidth(1)

                    OpenGL.GL.GLBegin(OpenGL.GL.gl_LINES)

                    Dim foreground As Colour = NetconData.GraphicsOptions.ViewerSettings.ForegroundColour.Value
                    Dim background As Colour = NetconData.GraphicsOptions.ViewerSettings.BackgroundColour.Value
                    ' Major and minor colours mix the viewer's foreground and background at
                    ' factors 0.5 and 0.8, so the grid follows the viewer colour scheme.
                    Dim darkGrid As New Colour(ColorPalette.BlendColors(foreground.GetColor, background.GetColor, 0.5))
                    Dim lightGrid As New Colour(ColorPalette.BlendColors(foreground.GetColor, background.GetColor, 0.8))

                    For i As Integer = 0 To lineCountX Step 1
                        ' A line is major only when its offset from the origin line is a whole
                        ' multiple of 10, because only then does the Double quotient equal its
                        ' rounded value. In the example, indices 0, 10 and 30 are dark and 15 is
                        ' light.
                        If CInt((i - minXmult10) / 10) = (i - minXmult10) / 10 Then
                            darkGrid.ApplyGlColor()
                        Else
                            lightGrid.ApplyGlColor()
                        End If
                        Dim xv As Double = _minExtent.x + i * _spacing
                        OpenGL.GL.GLVertex3d(xv, _minExtent.y, 0)
                        OpenGL.GL.GLVertex3d(xv, _maxExtent.y, 0)
                    Next

                    For i As Integer = 0 To lineCountY Step 1
                        If CInt((i - minYmult10) / 10) = (i - minYmult10) / 10 Then
                            darkGrid.ApplyGlColor()
                        Else
                            lightGrid.ApplyGlColor()
                        End If
                        Dim yv As Double = _minExtent.y + i * _spacing
                        OpenGL.GL.GLVertex3d(_minExtent.x, yv, 0)
                        OpenGL.GL.GLVertex3d(_maxExtent.x, yv, 0)
                    Next
                    OpenGL.GL.GLEnd()

                    ' Restores the camera's normal line width after the one-pixel grid lines,
                    ' because later drawing shares this GL state.
                    OpenGL.GL.GLLineWidth(NetconData.Camera.NormalLineWidth)
                End If
            End If
        End Sub

        Private Sub UpdateExtents()
            Dim surfaceWidth As Integer = NetconData.OpenGLView.OpenGLSurface.Width
            Dim surfaceHeight As Integer = NetconData.OpenGLView.OpenGLSurface.Height

            ' Pick rays through the four surface corners, dropped onto the z plane, give the
            ' visible ground area; the min and max over all four cover it whatever the view
            ' orientation.
            Dim cornerA As Vector3D = IntersectionTests.ProjectToZPlane(IntersectionTests.GetPickRay(New Vector3D(0, 0, 0)))
            Dim cornerB As Vector3D = IntersectionTests.ProjectToZPlane(IntersectionTests.GetPickRay(New Vector3D(surfaceWidth, surfaceHeight, 0)))
            Dim cornerC As Vector3D = IntersectionTests.ProjectToZPlane(IntersectionTests.GetPickRay(New Vector3D(surfaceWidth, 0, 0)))
            Dim cornerD As Vector3D = IntersectionTests.ProjectToZPlane(IntersectionTests.GetPickRay(New Vector3D(0, surfaceHeight, 0)))

            Dim minX As Double = Math.Min(Math.Min(cornerA.x, cornerB.x), Math.Min(cornerC.x, cornerD.x))
            Dim minY As Double = Math.Min(Math.Min(cornerA.y, cornerB.y), Math.Min(cornerC.y, cornerD.y))
            Dim minZ As Double = Math.Min(Math.Min(cornerA.z, cornerB.z), Math.Min(cornerC.z, cornerD.z))
            Dim maxX As Double = Math.Max(Math.Max(cornerA.x, cornerB.x), Math.Max(cornerC.x, cornerD.x))
            Dim maxY As Double = Math.Max(Math.Max(cornerA.y, cornerB.y), Math.Max(cornerC.y, cornerD.y))
            Dim maxZ As Double = Math.Max(Math.Max(cornerA.z, cornerB.z), Math.Max(cornerC.z, cornerD.z))

            Dim minCorner As New Vector3D(minX, minY, minZ)
            Dim maxCorner As New Vector3D(maxX, maxY, maxZ)

            Dim refresh As Boolean = False

            ' Extents only grow here; a smaller view keeps the old, larger extents unless a
            ' spacing change also forces a refresh.
            If minCorner.x < _minExtent.x Or minCorner.y < _minExtent.y Or minCorner.z < _minExtent.z Then
                refresh = True
            End If

            If maxCorner.x > _maxExtent.x Or maxCorner.y > _maxExtent.y Or maxCorner.z > _maxExtent.z Then
                refresh = True
            End If

            Dim countX As Double = (maxCorner.x - minCorner.x) / _spacing
            Dim countY As Double = (maxCorner.y - minCorner.y) / _spacing

            ' Spacing changes by one factor of ten per call, judged on the old spacing. A view
            ' 2000 wide at spacing 10 counts 200, so the spacing becomes 100, about 20 lines. If
            ' one axis is above 150 and the other below 8, both rules run and cancel out.
            If countX > 150 Or countY > 150 Then
                _spacing *= 10
                refresh = True
            End If

            If (countX < 8 Or countY < 8) And _spacing > DoGrid.Spacing Then
                _spacing /= 10
                refresh = True
            End If

            If refresh Then

                ' CInt rounds to the nearest value (half to even) rather than down, so one extra
                ' spacing on each side keeps the view covered: spacing 1 and x from -12.4 to 37.6
                ' snap to -13 and 39.
                minCorner.x = (CInt(minCorner.x / _spacing) - 1) * _spacing
                minCorner.y = (CInt(minCorner.y / _spacing) - 1) * _spacing
                minCorner.z = 0
                maxCorner.x = (CInt(maxCorner.x / _spacing) + 1) * _spacing
                maxCorner.y = (CInt(maxCorner.y / _spacing) + 1) * _spacing
                maxCorner.z = 0

                _minExtent = minCorner
                _maxExtent = maxCorner
                ' Listeners hear about the grid only when the extents or spacing actually changed.
                DoGrid.RaiseRebuildEvent()
            End If

        End Sub


        Protected Overrides Sub ComputeLayout()
            UpdateExtents()
        End Sub

    End Class
End Namespace
